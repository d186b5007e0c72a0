' Shared by the five test projects (linked): the tests whose steps and results are the same in every
' program. Each part's FormTests inherits them and names its databases and fixture workbook.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each test builds its own Harness from the names a derived class passes in, so no database, form
''' or culture carries from one test to the next.
''' </summary>
Public MustInherit Class PartTests
    Protected ReadOnly Setup, Prefix, Workbook, Part, Program As String
    Protected Const LongCode As String = "LONGCODE-0123456789-0123456789-0123456789-0123456789-0123456789"
    Protected Const Done As String = "Migration Completed"

    Protected Sub New(ByVal setup As String, ByVal prefix As String, ByVal part As String, ByVal program As String)
        Me.Setup = setup : Me.Prefix = prefix : Me.Part = part : Me.Program = program
        ' The fixture workbook is tests/fixtures/<part>.xlsx under the folder Harness.Root found
        ' by walking up to the one holding db.
        Workbook = Harness.Fixture(part & ".xlsx")
    End Sub

    ' The company's flags on the form, in the parts that show them (002 and 004).
    Protected Overridable Sub AssertCompanyFlags(ByVal h As Harness, ByVal expected As Boolean())
    End Sub

    <Fact>
    Public Sub StartShowsTheFirstCompanyAndFollowsTheChoice()
        Using h As New Harness(Setup, Prefix)
            Assert.Empty(h.Messages)
            Dim company As ComboBox = h.Find(Of ComboBox)("cboCompany")
            Assert.Equal({"DEMO", "TWO"}, company.Items.Cast(Of String)())
            ' Harness seeds DEMO with the year 2026-04-01 to 2027-03-31, which the title shows as
            ' dd-MMM-yyyy in brackets.
            Assert.Equal("DMT (" & Program & ") [Demo Traders] From [01-Apr-2026] To [31-Mar-2027]", h.Form.Text)
            Assert.Equal(#4/1/2026#, h.Find(Of DateTimePicker)("dtpDate").Value)
            Assert.Equal(Prefix & "DEMO", Global.DataMigration.modGlobal.DatabaseName)
            ' The expected flags are the last three values of each seeded tblCompanyMaster row: 1,
            ' 0, 1 for DEMO and 0, 1, 0 for TWO. The base method does nothing, so only parts that
            ' override it check them.
            AssertCompanyFlags(h, {True, False, True})

            ' The assertions that follow read straight after this set, so the form must react to
            ' the new index without any DoEvents.
            company.SelectedIndex = 1
            Assert.Equal("DMT (" & Program & ") [Second Traders] From [01-Apr-2025] To [31-Mar-2026]", h.Form.Text)
            Assert.Equal(#4/1/2025#, h.Find(Of DateTimePicker)("dtpDate").Value)
            Assert.Equal(Prefix & "TWO", Global.DataMigration.modGlobal.DatabaseName)
            AssertCompanyFlags(h, {False, True, False})
        End Using
    End Sub

    <Fact>
    Public Sub LoadItemsWithoutAPathAsksForTheFile()
        Using h As New Harness(Setup, Prefix)
            ' Load returns only the messages shown during its own click, so an empty path must
            ' give exactly this one prompt.
            Assert.Equal({"Select Data Migration XL file"}, h.Load("btnLoad", ""))
            Assert.Equal(0, h.Grid("dgv").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub BrowsePutsTheChosenWorkbookInThePathBox()
        Using h As New Harness(Setup, Prefix)
            ' The filter is captured by the Harness timer when the file dialog opens.
            Assert.Equal("XL Files|*.xls;*.xlsx", h.Browse(Workbook))
            Assert.Equal(Workbook, h.Find(Of TextBox)("txtPath").Text)
        End Using
    End Sub

    <Fact>
    Public Sub LoadItemsShowsAFileThatIsNotAWorkbook()
        Using h As New Harness(Setup, Prefix)
            ' A .tsv file is not a workbook; the test pins only that one message, other than the
            ' empty-path prompt, appears, not its wording.
            Dim shown As List(Of String) = h.Load("btnLoad", Harness.Fixture(Part & "-items.tsv"))
            Assert.Single(shown)
            Assert.NotEqual("Select Data Migration XL file", shown(0))
            Assert.Equal(0, h.Grid("dgv").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LoadGroupsTakesTheSheetOrTheChosenBaseGroup()
        Using h As New Harness(Setup, Prefix)
            Assert.Empty(h.Load("btnLoad2", Workbook))
            Assert.Equal({"1|Sundry Debtors Kerala|Current Asset", "2|No Base|<NA>", "4|Office Expenses|Indirect Expense", "5|Sundry Debtors Kerala|Current Asset"},
                         h.Cells("dgv2", "SlNo2", "AccountGroup1", "BaseGroup"))
            ' A base group chosen in the combo replaces the sheet's value in every row on the next
            ' load.
            h.Find(Of ComboBox)("cboBaseGroup").Text = "Fixed Asset"
            Assert.Empty(h.Click("btnLoad2"))
            Assert.All(h.Cells("dgv2", "BaseGroup"), Sub(b) Assert.Equal("Fixed Asset", b))
        End Using
    End Sub

    <Fact>
    Public Sub ExportGroupsGivesIdsFrom101AndSkipsRowsWithoutABaseGroup()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad2", Workbook)
            Assert.Equal({Done}, h.Click("btnExport2"))
            Assert.Equal(0, h.Grid("dgv2").Rows.Count)
            ' Export numbers rows from 101 in grid order and skips the row with no base group, so
            ' only two rows are written.
            Assert.Equal({"101|Sundry Debtors Kerala|Current Asset|True", "102|Office Expenses|Indirect Expense|True"},
                         h.Rows("SELECT [AccountGroupID],[AccountGroup],[BaseGroup],[Active] FROM [tblAccountGroup] WHERE [AccountGroupID] > 100 ORDER BY [AccountGroupID]"))
        End Using
    End Sub
End Class
