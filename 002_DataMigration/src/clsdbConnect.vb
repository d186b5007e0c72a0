' Wraps one SqlConnection to a SQL Server database for the data migration. The constructor picks
' the server and database and opens the connection, and every query method calls OpenConnection
' first, so the connection comes back after CloseConnection or a broken state. The lookup methods
' turn a name or code into its numeric ID with a parameterized SELECT and give 0 when nothing
' matches. GetMaxID and the three-argument GetBatchID give the next free number as MAX plus one.
' Errors are shown in a message box and become a fallback value (0, False, True or an empty table)
' instead of an exception.
Imports System.Data.SqlClient
Public Class clsdbConnect

    ''' <summary>
    ''' The single connection shared by all methods of an instance; it stays open between calls
    ''' until CloseConnection.
    ''' </summary>
    Dim cn As SqlConnection
    ''' <summary>
    ''' Default server when ServerName is empty: the named instance TSSERVER on the machine running
    ''' the program.
    ''' </summary>
    Dim DataSource As String = My.Computer.Name + "\TSSERVER"
    Dim dbName As String = "TPGDEMO"

    Public Sub New()

        ' An empty name leaves the default in the field; only a non-empty value replaces it.
        ' ServerName is handled the same way below.
        If DatabaseName = "" Then
        Else
            dbName = DatabaseName
        End If

        If ServerName = "" Then
        Else

            DataSource = ServerName
        End If

        ' Uses a SQL Server login (Integrated Security=False), a 15-second connect timeout, no
        ' encryption and 4096-byte packets.
        cn = New SqlConnection("Data Source=" & DataSource & ";Initial Catalog=" & dbName & ";User ID=" & UserID & ";Password=" & Password & ";Integrated Security=False;Connect Timeout=15;Encrypt=False;Packet Size=4096")

        ' A failed open only shows a message and leaves the object usable; the next query method
        ' tries to open again.
        OpenConnection()
    End Sub
    Sub OpenConnection()
        Try
            If cn.State = ConnectionState.Closed Or cn.State = ConnectionState.Broken Then
                cn.Open()
                ' Lets the form process pending window messages after the blocking Open call.
                My.Application.DoEvents()

            End If
            ' A busy connection is not waited on; DoEvents only pumps messages once and the caller
            ' then continues with the connection as it is.
            If cn.State = ConnectionState.Connecting Or cn.State = ConnectionState.Executing Or cn.State = ConnectionState.Fetching Then
                My.Application.DoEvents()
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of rows the statement affected. On failure the message is shown and the
    ''' function result keeps its default of 0.
    ''' </summary>
    Public Function ExecuteQuery(ByVal Query As String) As Integer
        Try
            OpenConnection()
            Dim cmd As New SqlCommand(Query, cn)
            ExecuteQuery = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Same as ExecuteQuery, except that every failure returns 0 explicitly and duplicate-key
    ''' errors are not shown.
    ''' </summary>
    Public Function Execute(ByVal Query As String) As Integer
        Try
            OpenConnection()
            Dim cmd As New SqlCommand(Query, cn)
            Execute = cmd.ExecuteNonQuery()

        Catch ex As SqlException
            ' Number 2627 also covers primary-key violations, so re-inserting an existing key
            ' gives 0 affected rows without a message, while other SQL errors still show one.
            If ex.Number = 2627 Then  'sql uk constraint fired but no error msg needed
                Return 0
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical)
                Return 0
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Next number for FieldName in tblName, optionally counting only rows of one BatchType, which
    ''' is passed as a parameter. MAX over no rows is NULL, so the first batch gets 1; with a MAX of
    ''' 41 the result is 42. FieldName and tblName go into the SQL text exactly as given.
    ''' </summary>
    Public Function GetBatchID(ByVal FieldName As String, ByVal tblName As String, Optional ByVal BatchType As String = "") As Integer
        Dim Condition As String
        Try
            If BatchType = "" Then Condition = "" Else Condition = " WHERE [BatchType] =@BatchType"
            Dim str As String = "SELECT MAX(" & FieldName & ") FROM " & tblName & Condition
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            If BatchType <> "" Then cmd.Parameters.AddWithValue("@BatchType", BatchType)
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 1
            End If
            ' retval is late-bound, so the numeric MAX is added to 1 at run time and converted to
            ' Integer on return.
            Return retval + 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Fills the DataSet with one DataTable per result set the query returns; after an error the
    ''' message is shown and the empty DataSet is returned.
    ''' </summary>
    Public Function ExcuteSelectQuery(ByVal Query As String) As DataSet
        Dim ds As New DataSet()
        Try
            OpenConnection()
            Dim dr As New SqlDataAdapter(Query, cn)
            dr.Fill(ds)
            Return ds
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return ds
        End Try
    End Function
    ''' <summary>
    ''' Fills only the first result set into the table. On error an empty table comes back, so a
    ''' caller looping over Rows simply sees no rows.
    ''' </summary>
    Public Function GetDataTable(ByVal Query As String) As DataTable
        Dim dt As New DataTable()
        Try
            OpenConnection()
            Dim da As New SqlDataAdapter(Query, cn)
            da.Fill(dt)
            Return dt

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return dt
        End Try
    End Function
    ''' <summary>
    ''' Same MAX-plus-one rule as the three-argument GetBatchID with no filter: 1 for an empty table
    ''' or an all-NULL column, and also 1 after an error.
    ''' </summary>
    Public Function GetMaxID(ByVal FieldName As String, ByVal tblName As String) As Integer
        Try
            Dim str As String = "SELECT MAX(" & FieldName & ") FROM " & tblName
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 1
            End If
            Return retval + 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' True when the first column of the first row holds a non-empty value; NULL or empty text
    ''' gives False. With no row, ExecuteScalar gives Nothing, ToString then throws, and the catch
    ''' also returns False without a message.
    ''' </summary>
    Function isExist(ByVal Query As String) As Boolean
        Try

            OpenConnection()
            Dim cmd As New SqlCommand(Query, cn)
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return False
            End If
            If retval.ToString = "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The lookups below share this pattern: a parameterized SELECT of the ID for one name, Nothing
    ''' sent as an empty string, and 0 for NULL or after an error. When no row matches,
    ''' ExecuteScalar gives Nothing, which converts to 0 on return, so 0 also means not found.
    ''' </summary>
    Function GetAccountGroupID(ByVal AccountGroup As String) As Integer
        Try
            Dim str As String = "SELECT [AccountGroupID] FROM [tblAccountGroup] WHERE [AccountGroup]=@AccountGroup"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@AccountGroup", If(AccountGroup, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    Function GetCategoryID(ByVal Category As String) As Integer
        Try

            Dim str As String = "SELECT [CategoryID] FROM [tblCategories] WHERE [Category]=@Category"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@Category", If(Category, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    Function GetAreaID(ByVal Area As String) As Integer
        Try

            Dim str As String = "SELECT [AreaID] FROM [tblArea] WHERE [Area]=@Area"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@Area", If(Area, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    Function GetSizeID(ByVal Size As String) As Integer
        Try

            Dim str As String = "SELECT [SizeId] FROM [tblSize] WHERE [Size]=@Size"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@Size", If(Size, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function

    Function GetMnfID(ByVal Mnf As String) As Integer
        Try

            Dim str As String = "SELECT [MnfID] FROM [tblMnf]  WHERE [Mnf]=@Mnf"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@Mnf", If(Mnf, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    Function GetHSNID(ByVal HSNCode As String) As Integer
        Try

            Dim str As String = "SELECT [HSNId] FROM [tblHSN]  WHERE [HSNCode]=@HSNCode"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@HSNCode", If(HSNCode, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    Function GetCCID(ByVal CostCenter As String) As Integer
        Try

            Dim str As String = "SELECT [CostCenterId] FROM [tblCostCenter] WHERE [CostCenter]=@CostCenter"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@CostCenter", If(CostCenter, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    Function GetUID(ByVal Unit As String) As Integer
        Try

            Dim str As String = "SELECT [UnitId] FROM [tblUnit] WHERE [Unit]=@Unit"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@Unit", If(Unit, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Overload picked when only a code is passed. Unlike the MAX-based GetBatchID, it returns the
    ''' existing BatchId for BatchCode, or 0.
    ''' </summary>
    Function GetBatchID(ByVal BatchCode As String) As Integer
        Try

            Dim str As String = "SELECT [BatchId] FROM [tblBatch] WHERE [BatchCode]=@BatchCode"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@BatchCode", If(BatchCode, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' True when the batch code already belongs to a different item. The same code on this ItemID
    ''' does not count, and no row found gives False. A failed check shows its message and gives True,
    ''' so the item is skipped.
    ''' </summary>
    Function isBatchDupicate(ByVal ItemID As Integer, ByVal BatchCode As String) As Boolean
        Try

            ' ItemID is an Integer, so only a number is joined into the text; the batch code stays
            ' a parameter.
            Dim str As String = "SELECT [BatchId] FROM [tblBatch] WHERE [ItemID]<>" & ItemID & " AND [BatchCode]=@BatchCode"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@BatchCode", If(BatchCode, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            ' Here a missing row (Nothing) is checked before ToString is called, so no match
            ' returns False without reaching the catch.
            If retval Is Nothing OrElse IsDBNull(retval) Then
                Return False
            End If
            If retval.ToString = "" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return True
        End Try
    End Function
    ''' <summary>
    ''' MRP of the first batch row with this code, read through Val, so a stored 125.5 returns
    ''' 125.5. NULL, an empty value, no row or any error gives 0 with no message, because ToString
    ''' on Nothing throws into the silent catch.
    ''' </summary>
    Function GetBatchMRP(ByVal BatchCode As String) As Double
        Try

            Dim str As String = "SELECT [MRP] FROM [tblBatch] WHERE [BatchCode]=@BatchCode"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@BatchCode", If(BatchCode, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            If retval.ToString = "" Then
                Return 0
            End If
            Return Val(retval)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Runs any scalar query and returns its first value as an Integer ID. NULL gives 0, and no
    ''' rows gives Nothing, which converts to 0.
    ''' </summary>
    Function GetID(ByVal Query As String) As Integer
        Try

            OpenConnection()
            Dim cmd As New SqlCommand(Query, cn)
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Item lookup by code: 0 when the code is not in tblItemMaster, otherwise the stored ItemID.
    ''' </summary>
    Function GetItemID(ByVal ItemCode As String) As Integer
        Try

            Dim str As String = "SELECT [ItemID] FROM [tblItemMaster] WHERE [ItemCode]=@ItemCode"
            OpenConnection()
            Dim cmd As New SqlCommand(str, cn)
            cmd.Parameters.AddWithValue("@ItemCode", If(ItemCode, ""))
            Dim retval As Object
            retval = cmd.ExecuteScalar()
            If IsDBNull(retval) Then
                Return 0
            End If
            Return retval

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Closes only when the connection is not already closed; any later query method reopens it
    ''' through OpenConnection.
    ''' </summary>
    Sub CloseConnection()
        If cn.State <> ConnectionState.Closed Then
            cn.Close()
        End If
    End Sub
End Class
