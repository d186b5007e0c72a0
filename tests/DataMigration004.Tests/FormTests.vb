Imports System.Windows.Forms
Imports Xunit

Public Class FormTests
    Inherits PartTests

    Public Sub New()
        ' Every test reads Setup, Prefix, Workbook, LongCode and Done from the PartTests base that
        ' is given these four values.
        MyBase.New("TSGSETUP", "BRARIMEX", "004", "STANDARD")
    End Sub

    ''' <summary>The company's BatchCode, MMRP and Expiry bits tick the three boxes.</summary>
    Protected Overrides Sub AssertCompanyFlags(ByVal h As Harness, ByVal expected As Boolean())
        ' The names are read in this order, so expected(0) checks chkBatchCode, expected(1)
        ' chkMMRP and expected(2) chkExpiry.
        Assert.Equal(expected, {"chkBatchCode", "chkMMRP", "chkExpiry"}.Select(Function(c) h.Find(Of CheckBox)(c).Checked))
    End Sub

    <Fact>
    Public Sub LoadItemsTakesTheSheetWithDefaultsAndWidths()
        ' Each test opens its own Harness in a Using block, so it is disposed even when an
        ' assertion fails.
        Using h As New Harness(Setup, Prefix)
            Assert.Empty(h.Load("btnLoad", Workbook))
            ' Each returned string joins the listed cells of one grid row with "|" in this order.
            Dim rows As String() = h.Cells("dgv", "SlNo", "ItemCode", "ItemName", "Category", "PRate", "SRate", "MRP", "Unit", "HSNCode", "GST", "Cess", "MNF", "SOH", "BarcodeType", "BatchCode", "PLUNo", "Description")
            Assert.Equal(6, rows.Length)
            Assert.Equal("1|A001|Paracetamol 500|TABLETS|10|12.5|15|BOX|3004|18|1|CIPLA|40|1|B001|P1|Pain relief", rows(0))
            ' A sparse row gets <NONE> for category, HSN and manufacturer, BASIC for unit, 0 for
            ' numbers, and empty batch code, PLU and description.
            Assert.Equal("2|A002|A002|<NONE>|0|0|0|BASIC|<NONE>|0|0|<NONE>|0|0|||", rows(1))
            ' An over-long item code is cut to its first 50 characters.
            Assert.Equal(LongCode.Substring(0, 50), h.Cells("dgv", "ItemCode")(2))
        End Using
    End Sub

    <Fact>
    Public Sub LoadLedgersTakesTheSheetOrTheChosenGroupAndType()
        Using h As New Harness(Setup, Prefix)
            Assert.Empty(h.Load("btnLoad1", Workbook))
            Dim rows As String() = h.Cells("dgv1", "LedgerName", "AliasName", "AccountGroup", "Type", "OpBalance", "GSTIN", "Address", "MobileNo", "PhoneNo", "EmailId")
            Assert.Equal(8, rows.Length)
            ' The expected row fixes a 20-character GSTIN and a 30-character email, so changing
            ' those column widths breaks this assert.
            Assert.Equal("Ravi Stores|Ravi Stores|CUSTOMER|Dr|500|32AAACR1234A1Z512345|Main Road|9000000001|484 2345678|accounts.ravi.stores@example.i", rows(0))
            Assert.Equal("Kumar Agencies|Kumar|SUPPLIER|Cr|250|||||", rows(1))
            Assert.Equal("Last One|Last One|SUPPLIER|Cr|0|||||", rows(6))

            h.Find(Of ComboBox)("cboAccountGroup").Text = "CUSTOMER"
            h.Find(Of ComboBox)("cboDrCr").Text = "Dr"
            Assert.Empty(h.Click("btnLoad1"))
            ' After CUSTOMER and Dr are chosen, reloading puts both values on every row.
            Assert.All(h.Cells("dgv1", "AccountGroup", "Type"), Sub(r) Assert.Equal("CUSTOMER|Dr", r))
        End Using
    End Sub

    <Fact>
    Public Sub ExportItemsWritesItemsBatchesLookupsAndStock()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad", Workbook)
            ' This day, at midnight, becomes VchDate in tblStockHistory below.
            h.DayFirst(#4/15/2026#)
            ' Six rows load, two are refused for an existing batch code, and Done follows.
            Assert.Equal({"Batchcode already exist;Skip this Item", "Batchcode already exist;Skip this Item", Done}, h.Click("btnExport"))
            Assert.Equal(0, h.Grid("dgv").Rows.Count)
            ' In the item rows, GST 18 splits into CGST and SGST of 9 each, with a cess of 1.
            ' BarcodeType 0 is written as Normal, 1 as MNF and 2 as WS, and Description is copied
            ' from the sheet.
            Dim code As String = LongCode.Substring(0, 50)
            ' A004's category Tablets is found as TABLETS: case is ignored.
            Assert.Equal({"1|A001|Paracetamol 500|2|TABLETS|15|12.5|10|BOX|2|3004|18|9|9|1|2|CIPLA|MNF|B001||Pain relief",
                          "2|A002|A002|1|<NONE>|0|0|0|BASIC|1|<NONE>|0|0|0|0|1|<NONE>|Normal|||",
                          "3|" & code & "|" & code & "|1|<NONE>|0|0|0|BASIC|1|<NONE>|0|0|0|0|1|<NONE>|Normal|||",
                          "4|A004|Dolo|2|Tablets|7|6|5|BASIC|1|<NONE>|0|0|0|0|1|<NONE>|WS|W001|99|"},
                         h.Rows("SELECT [ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[MRP],[SRate],[PRate],[Unit],[HSNId],[HSNCode],[IGST],[CGST],[SGST],[Cess],[MnfID],[Mnf],[BarCodeType],[BatchCode],[PLUNo],[Description] FROM [tblItemMaster] ORDER BY [ItemID]"))
            ' Only items with a batch code get a batch row, and each one also holds the item's
            ' code and name.
            Assert.Equal({"1|MNF|B001|1|10|12.5|15|A001|Paracetamol 500", "2|WS|W001|4|5|6|7|A004|Dolo"},
                         h.Rows("SELECT [BatchId],[BatchType],[BatchCode],[ItemID],[PRate],[SRate],[MRP],[ItemCode],[ItemName] FROM [tblBatch] ORDER BY [BatchId]"))
            ' Each lookup gains one row, with id 2, for each new value met on export. The WHERE
            ' clause hides id 1.
            Assert.Equal({"2|TABLETS"}, h.Rows("SELECT [CategoryID],[Category] FROM [tblCategories] WHERE [CategoryID] > 1"))
            Assert.Equal({"2|CIPLA"}, h.Rows("SELECT [MnfId],[Mnf] FROM [tblMnf] WHERE [MnfId] > 1"))
            ' GST 18 is stored both as GSTPer and as IGSTPer, with 9 each for CGST and SGST.
            Assert.Equal({"2|3004|18|18|9|9|1"}, h.Rows("SELECT [HSNId],[HSNCode],[GSTPer],[IGSTPer],[CGSTPer],[SGSTPer],[CessPer] FROM [tblHSN] WHERE [HSNId] > 1"))
            ' A negative stock goes out: QtyOut 3 and PValue 5 * -3.
            Assert.Equal({"1|1|MNF|B001|40|0|400|04/15/2026 00:00:00", "2|4|WS|W001|0|3|-15|04/15/2026 00:00:00"},
                         h.Rows("SELECT [StockHisId],[ItemID],[BatchType],[BatchCode],[QtyIN],[QtyOut],[PValue],[VchDate] FROM [tblStockHistory] ORDER BY [StockHisId]"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportItemsWithMMRPSkipsOnlyABatchCodeOfAnotherItem()
        Using h As New Harness(Setup, Prefix)
            ' Company index 1 is picked before loading, and the export then reports a different
            ' skip.
            h.Find(Of ComboBox)("cboCompany").SelectedIndex = 1
            h.Load("btnLoad", Workbook)
            ' Only one row is skipped, and only for a batch code that is held by another item.
            Assert.Equal({"Batchcode assigned for another Item;Skip this Item", Done}, h.Click("btnExport"))
            Assert.Equal({"A001|B001", "A002|", LongCode.Substring(0, 50) & "|", "A004|W001"}, h.Rows("SELECT [ItemCode],[BatchCode] FROM [tblItemMaster] ORDER BY [ItemID]"))
            ' The third stock row is item 1 again with 5, so a repeated A001 row adds stock to the
            ' existing item instead of being skipped.
            Assert.Equal({"1|40", "4|-3", "1|5"}, h.Rows("SELECT [ItemID],[QtyIN]-[QtyOut] FROM [tblStockHistory] ORDER BY [StockHisId]"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportLedgersWritesLedgersAndOpeningBalances()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad2", Workbook)
            ' The btnLoad2 and btnExport2 pass runs before the ledger export, and its results are
            ' not checked.
            h.Click("btnExport2")
            h.Load("btnLoad1", Workbook)
            h.DayFirst(#4/15/2026#)
            ' Only Done is reported, so no ledger row is refused.
            Assert.Equal({Done}, h.Click("btnExport1"))
            ' Export empties the grid. Names and aliases are upper-cased, CUSTOMER takes group id
            ' 10, SUPPLIER 11 and Sundry Debtors Kerala 101, and the GSTIN is written only where
            ' the sheet gave one.
            Assert.Equal(0, h.Grid("dgv1").Rows.Count)
            ' Customer differs from group CUSTOMER only in case, which SQL Server ignores.
            Assert.Equal({"2|RAVI STORES|RAVI STORES|10|CUSTOMER|Dr|500|32AAACR1234A1Z512345|Kerala - 32",
                          "3|KUMAR AGENCIES|KUMAR|11|SUPPLIER|Cr|250||Kerala - 32",
                          "4|LOCAL DEBTOR|LOCAL DEBTOR|101|Sundry Debtors Kerala|Cr|0||Kerala - 32",
                          "5|LAST ONE|LAST ONE|11|SUPPLIER|Cr|0||Kerala - 32",
                          "6|LOWER CASE BUYER|LOWER CASE BUYER|10|Customer|Dr|150||Kerala - 32"},
                         h.Rows("SELECT [LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance],[GSTIN],[State] FROM [tblLedger] WHERE [LedgerID] > 1 ORDER BY [LedgerID]"))
            ' Each opening balance is posted against ledger 1.
            Assert.Equal({"1|1|Dr|2||500|2|To Ravi Stores|04/15/2026 00:00:00", "2|2|Cr|1|500||2|Opening Balance|04/15/2026 00:00:00",
                          "3|1|Dr|3|250||3|To Kumar Agencies|04/15/2026 00:00:00", "4|3|Cr|1||250|3|Opening Balance|04/15/2026 00:00:00",
                          "5|1|Dr|6||150|6|To Lower Case Buyer|04/15/2026 00:00:00", "6|6|Cr|1|150||6|Opening Balance|04/15/2026 00:00:00"},
                         h.Rows("SELECT [AccountID],[DrLID],[DrCr],[CrLID],[AmountD],[AmountC],[VchId],[Particulars],[TrDate] FROM [tblAccounts] ORDER BY [AccountID]"))
        End Using
    End Sub

    <Fact>
    Public Sub BatchTypeForAllRowsFillsTheGrid()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad", Workbook)
            h.Find(Of NumericUpDown)("nudBT").Value = 2
            ' With nudBT at 2, this click reports nothing and sets every row's BarcodeType to 2.
            Assert.Empty(h.Click("btnBTUpdateAll"))
            Assert.All(h.Cells("dgv", "BarcodeType"), Sub(t) Assert.Equal("2", t))
        End Using
    End Sub
End Class
