' Holds one SqlConnection to a SQL Server instance, built from ServerName, UserID and Password
' with no database named, so statements run in the login's default database unless they name one.
' The constructor opens it, each query method reopens it through OpenConnection when it is closed
' or broken, and CloseConnection closes it. Failures show a message box instead of throwing.
Imports System.Data.SqlClient
Public Class clsServerConnect

    Dim Connect As SqlConnection

    Public Sub New()

        Connect = New SqlConnection("Data Source=" & ServerName & ";User ID=" & UserID & ";Password=" & Password)

        OpenConnection()
    End Sub
    Sub OpenConnection()
        Try
            ' Closed and Broken connections are reopened; an already open connection is reused as
            ' it is.
            If Connect.State = ConnectionState.Closed Or Connect.State = ConnectionState.Broken Then
                Connect.Open()
            End If
            If Connect.State = ConnectionState.Connecting Or Connect.State = ConnectionState.Executing Or Connect.State = ConnectionState.Fetching Then
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Function ExecuteQuery(ByVal Query As String) As Integer
        Try
            OpenConnection()
            Dim cmd As New SqlCommand(Query, Connect)
            ExecuteQuery = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Returns the affected row count, or 0 after any failure. Passing ErrMsg as False hides the
    ''' message, so a failing statement just returns 0.
    ''' </summary>
    Public Function Execute(ByVal Query As String, Optional ByVal ErrMsg As Boolean = True) As Integer
        Try
            OpenConnection()
            Dim cmd As New SqlCommand(Query, Connect)
            Execute = cmd.ExecuteNonQuery()

        Catch ex As Exception
            If ErrMsg Then MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function
    Public Function GetDataTable(ByVal Query As String) As DataTable
        Dim dt As New DataTable()
        Try
            OpenConnection()
            Dim da As New SqlDataAdapter(Query, Connect)
            da.Fill(dt)
            Return dt

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return dt
        End Try
    End Function
    Sub CloseConnection()
        If Connect.State <> ConnectionState.Closed Then
            Connect.Close()
        End If
    End Sub
End Class
