' Shared by the five test projects (linked): runs one program's form as a user runs it, against the
' SQL Server stand-in started in the test process on a free port over fresh databases made from db/.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Data.Sqlite

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public NotInheritable Class Harness
    Implements IDisposable

    ''' <summary>The text of every message box, in order; each is closed as it opens.</summary>
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Form As Form
    Private ReadOnly Server As SqlServer.TdsServer
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private WithEvents Closer As New Timer With {.Interval = 50}
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    ''' <summary>
    ''' The setup database lists companies DEMO and TWO; each has its company database with its
    ''' tblCompanyMaster row. The form is then shown, which runs its Load.
    ''' </summary>
    Public Sub New(ByVal setup As String, ByVal prefix As String)
        Directory.CreateDirectory(Folder)
        Create(setup, "setup.sql", "INSERT INTO tblCompany VALUES (1, 'DEMO', 'Demo Traders'); INSERT INTO tblCompany VALUES (2, 'TWO', 'Second Traders');")
        Create(prefix & "DEMO", "company.sql", "INSERT INTO tblCompanyMaster VALUES (1, 'DEMO', 'Demo Traders', '2026-04-01', '2027-03-31', 1, 0, 1);")
        Create(prefix & "TWO", "company.sql", "INSERT INTO tblCompanyMaster VALUES (1, 'TWO', 'Second Traders', '2025-04-01', '2026-03-31', 0, 1, 0);")
        Server = New SqlServer.TdsServer(0, Folder)
        Server.Start()
        Global.DataMigration.modGlobal.ServerName = "localhost," & Server.Port
        Closer.Start()
        Form = New Global.DataMigration.DataMigration()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Shared ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)

    Private Shared Function FindRoot(ByVal folder As String) As String
        Return If(Directory.Exists(Path.Combine(folder, "db")), folder, FindRoot(Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))))
    End Function

    Private Sub Create(ByVal name As String, ByVal script As String, ByVal rows As String)
        Using db As New SqliteConnection("Data Source=" & Path.Combine(Folder, name & ".db"))
            db.Open()
            Using cmd As SqliteCommand = db.CreateCommand()
                cmd.CommandText = File.ReadAllText(Path.Combine(Root, "db", script)) & rows
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>A fixture file under tests/fixtures.</summary>
    Public Shared Function Fixture(ByVal name As String) As String
        Return Path.Combine(Root, "tests", "fixtures", name)
    End Function

    Public Function Find(Of T As Control)(ByVal name As String) As T
        Return CType(Form.Controls.Find(name, True)(0), T)
    End Function

    Public Function Grid(ByVal name As String) As DataGridView
        Return Find(Of DataGridView)(name)
    End Function

    ''' <summary>
    ''' Opens the button's tab, clicks the button and lets the form finish; returns the messages it
    ''' showed.
    ''' </summary>
    Public Function Click(ByVal button As String) As List(Of String)
        Dim before As Integer = Messages.Count
        Dim target As Button = Find(Of Button)(button)
        Dim page As TabPage = TryCast(target.Parent, TabPage)
        If page IsNot Nothing Then CType(page.Parent, TabControl).SelectedTab = page
        target.PerformClick()
        Application.DoEvents()
        Return Messages.GetRange(before, Messages.Count - before)
    End Function

    ''' <summary>Types a key into a text box; True when the form refuses it.</summary>
    Public Function KeyPress(ByVal box As TextBox, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {e})
        Return e.Handled
    End Function

    ''' <summary>
    ''' Sets the opening date and, for the rest of the test, a day-first date format (en-GB), as on
    ''' a machine whose short date reads 15/04/2026.
    ''' </summary>
    Public Sub DayFirst(ByVal opening As Date)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Find(Of DateTimePicker)("dtpDate").Value = opening
    End Sub

    ''' <summary>Sets the path box and clicks a Load button.</summary>
    Public Function Load(ByVal button As String, ByVal workbook As String) As List(Of String)
        Find(Of TextBox)("txtPath").Text = workbook
        Return Click(button)
    End Function

    ''' <summary>
    ''' Reads the chosen company's database through the program's own connection class: one
    ''' "value|value|..." line per row.
    ''' </summary>
    Public Function Rows(ByVal sql As String) As String()
        Return New Global.DataMigration.clsdbConnect().GetDataTable(sql).Rows.Cast(Of DataRow)().
            Select(Function(r) Line(r.ItemArray)).ToArray()
    End Function

    ''' <summary>The grid's cells in the given columns: one "value|value|..." line per row.</summary>
    Public Function Cells(ByVal grid As String, ByVal ParamArray columns As String()) As String()
        Return Find(Of DataGridView)(grid).Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) Line(columns.Select(Function(c) r.Cells(c).Value))).ToArray()
    End Function

    Private Shared Function Line(ByVal values As IEnumerable(Of Object)) As String
        Return String.Join("|", values.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Chooses a file in the file dialog that btnBrowse opens, as a user would: types its folder and
    ''' clicks Open, then types the name and clicks Open. Returns the dialog's filter.
    ''' </summary>
    Public Function Browse(ByVal file As String) As String
        Choice = file
        Click("btnBrowse")
        Return Offered
    End Function

    Private Choice, Offered As String

    Private Shared Function Field(ByVal owner As Object, ByVal type As Type, ByVal name As String) As Object
        Return type.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(owner)
    End Function

    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If open.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Field(open, open.GetType(), "msgbox_text")))
                open.Close()
            ElseIf open.GetType().Name = "DialogForm" Then
                Dim dialog As FileDialog = CType(Field(open, open.GetType(), "owner"), FileDialog)
                Offered = dialog.Filter
                ' The folder first, so that the dialog is in one that exists, whichever it started in.
                For Each name As String In {Path.GetDirectoryName(Choice), Choice}
                    CType(Field(dialog, GetType(FileDialog), "fileNameComboBox"), ComboBox).Text = name
                    CType(Field(dialog, GetType(FileDialog), "openSaveButton"), Button).PerformClick()
                Next
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        Threading.Thread.CurrentThread.CurrentCulture = Culture
        Form.Dispose()
        Server.Stop()
        SqlConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub
End Class
