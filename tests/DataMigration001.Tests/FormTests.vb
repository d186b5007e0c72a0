Imports System.Windows.Forms
Imports Xunit

Public Class FormTests
    Inherits PartTests

    Public Sub New()
        MyBase.New("TPPSETUP", "TPP", "001", "PHARMACY")
    End Sub

    <Fact>
    Public Sub LoadItemsTakesTheSheetWithDefaultsAndWidths()
        Using h As New Harness(Setup, Prefix)
            Assert.Empty(h.Load("btnLoad", Workbook))
            Dim columns As String() = {"SlNo", "ItemCode", "ItemName", "Category", "PRate", "SRate", "MRP", "Unit", "CRatio", "SaleUnit", "HSNCode", "GST", "Cess", "MNF", "Composition", "BatchCode", "ExpDate", "SOH", "CostCenter"}
            Dim rows As String() = h.Cells("dgv", columns)
            Assert.Equal(6, rows.Length)
            Assert.Equal("1|A001|Paracetamol 500|TABLETS|10|12.5|15|BOX|10|STRIP|3004|12|1|CIPLA|Paracetamol IP|B001|31/12/2027|40|SHOP", rows(0))
            Assert.Equal("2|A002|A002|<NONE>|0|0|0|NOS|1|NOS|<NONE>|0|0|<NONE>||||0|MAIN", rows(1))
            Assert.Equal(LongCode.Substring(0, 50), h.Cells("dgv", "ItemCode")(2))
        End Using
    End Sub

    <Fact>
    Public Sub LoadLedgersTakesTheSheetOrTheChosenGroupTypeAndState()
        Using h As New Harness(Setup, Prefix)
            Dim columns As String() = {"LedgerName", "AliasName", "AccountGroup", "Type", "OpBalance", "State", "GSTIN", "Address", "MobileNo", "PhoneNo", "EmailId", "LCostCenter", "Area"}
            Assert.Empty(h.Load("btnLoad1", Workbook))
            Dim rows As String() = h.Cells("dgv1", columns)
            Assert.Equal(8, rows.Length)
            Assert.Equal("Ravi Stores|Ravi Stores|CUSTOMER|Dr|500|Kerala - 32|32AAACR1234A1Z5|Main Road|9000000001|484 2345678|accounts.ravi.stores@example.i|MAIN|<NONE>", rows(0))
            Assert.Equal("Kumar Agencies|Kumar|SUPPLIER|Cr|250|Tamil nadu - 33||||||BRANCH|NORTH", rows(1))
            Assert.Equal("Last One|Last One|SUPPLIER|Cr|0|Kerala - 32||||||MAIN|<NONE>", rows(6))

            h.Find(Of ComboBox)("cboAccountGroup").Text = "CUSTOMER"
            h.Find(Of ComboBox)("cboDrCr").Text = "Dr"
            h.Find(Of ComboBox)("cboState").Text = "Goa - 30"
            Assert.Empty(h.Click("btnLoad1"))
            Assert.Equal({"CUSTOMER|Dr|Goa - 30", "CUSTOMER|Dr|Tamil nadu - 33"}, h.Cells("dgv1", "AccountGroup", "Type", "State").Take(2))
        End Using
    End Sub

    <Fact>
    Public Sub ExportItemsWritesItemsBatchesLookupsAndStock()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad", Workbook)
            h.DayFirst(#4/15/2026#)
            Assert.Equal({Done}, h.Click("btnExport"))
            Assert.Equal(0, h.Grid("dgv").Rows.Count)
            Dim code As String = LongCode.Substring(0, 50)
            ' A004's category Tablets is found as TABLETS: case is ignored.
            Assert.Equal({"1|A001|Paracetamol 500|2|TABLETS|15|12.5|10|2|3004|12|6|6|1|BOX|2|CIPLA|STRIP|10|Paracetamol IP",
                          "2|A002|A002|1|<NONE>|0|0|0|1|<NONE>|0|0|0|0|NOS|1|<NONE>|NOS|1|",
                          "3|" & code & "|" & code & "|1|<NONE>|0|0|0|1|<NONE>|0|0|0|0|NOS|1|<NONE>|NOS|1|",
                          "4|A004|Dolo|2|Tablets|7|6|5|1|<NONE>|0|0|0|0|BOX|1|<NONE>|BOX|1|"},
                         h.Rows("SELECT [ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[MRP],[SRate],[PRate],[HSNId],[HSNCode],[IGST],[CGST],[SGST],[Cess],[Unit],[MnfID],[Mnf],[SaleUnit],[CRatio],[Composition] FROM [tblItemMaster] ORDER BY [ItemID]"))
            ' B001 belongs to A001, so A005 is skipped: no item, batch or stock of its own.
            Assert.Equal({"1|MB|B001|1|10|10|12.5|15|10|31/12/2027", "2|MB|B002|4|5|5|6|7|1|"},
                         h.Rows("SELECT [BatchId],[BatchType],[BatchCode],[ItemID],[PRate],[CRate],[SRate],[MRP],[CRatio],[ExpDate] FROM [tblBatch] ORDER BY [BatchId]"))
            Assert.Equal({"2|TABLETS"}, h.Rows("SELECT [CategoryID],[Category] FROM [tblCategories] WHERE [CategoryID] > 1"))
            Assert.Equal({"2|CIPLA"}, h.Rows("SELECT [MnfId],[Mnf] FROM [tblMnf] WHERE [MnfId] > 1"))
            Assert.Equal({"2|3004|12|12|6|6|1"}, h.Rows("SELECT [HSNId],[HSNCode],[GSTPer],[IGSTPer],[CGSTPer],[SGSTPer],[CessPer] FROM [tblHSN] WHERE [HSNId] > 1"))
            Assert.Equal({"2|SHOP"}, h.Rows("SELECT [CostCenterId],[CostCenter] FROM [tblCostCenter] WHERE [CostCenterId] > 1"))
            ' A004's unit and sale unit BOX are found, not made again.
            Assert.Equal({"2|BOX", "3|STRIP"}, h.Rows("SELECT [UnitId],[Unit] FROM [tblUnit] WHERE [UnitId] > 1 ORDER BY [UnitId]"))
            ' Stock needs a batch code and an expiry date: A004 has none.
            Assert.Equal({"1|1|MB|B001|40|10|400|2|31/12/2027|04/15/2026 00:00:00"},
                         h.Rows("SELECT [StockHisId],[ItemID],[BatchType],[BatchCode],[QtyIN],[PRate],[PValue],[CostCenterId],[ExpDate],[VchDate] FROM [tblStockHistory] ORDER BY [StockHisId]"))
            ' Exporting the sheet again finds every batch code: no second batch or stock row.
            h.Load("btnLoad", Workbook)
            Assert.Equal({Done}, h.Click("btnExport"))
            Assert.Equal({"2|1"}, h.Rows("SELECT (SELECT COUNT(*) FROM [tblBatch]), (SELECT COUNT(*) FROM [tblStockHistory])"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportLedgersWritesLedgersAndOpeningBalances()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad2", Workbook)
            h.Click("btnExport2")
            h.Load("btnLoad1", Workbook)
            h.DayFirst(#4/15/2026#)
            Assert.Equal({Done}, h.Click("btnExport1"))
            Assert.Equal(0, h.Grid("dgv1").Rows.Count)
            ' Customer differs from group CUSTOMER only in case, which SQL Server ignores.
            Assert.Equal({"2|RAVI STORES|RAVI STORES|10|CUSTOMER|Dr|500|1|<NONE>|Kerala - 32|1",
                          "3|KUMAR AGENCIES|KUMAR|11|SUPPLIER|Cr|250|2|NORTH|Tamil nadu - 33|2",
                          "4|LOCAL DEBTOR|LOCAL DEBTOR|101|Sundry Debtors Kerala|Cr|0|1|<NONE>|Kerala - 32|1",
                          "5|LAST ONE|LAST ONE|11|SUPPLIER|Cr|0|1|<NONE>|Kerala - 32|1",
                          "6|LOWER CASE BUYER|LOWER CASE BUYER|10|Customer|Dr|150|1|<NONE>|Kerala - 32|1"},
                         h.Rows("SELECT [LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance],[AreaID],[Area],[State],[CostCenterIds] FROM [tblLedger] WHERE [LedgerID] > 1 ORDER BY [LedgerID]"))
            Assert.Equal({"2|NORTH"}, h.Rows("SELECT [AreaID],[Area] FROM [tblArea] WHERE [AreaID] > 1"))
            Assert.Equal({"2|BRANCH"}, h.Rows("SELECT [CostCenterId],[CostCenter] FROM [tblCostCenter] WHERE [CostCenterId] > 1"))
            Assert.Equal({"1|1|Dr|2||500|2|1|04/15/2026 00:00:00", "2|2|Cr|1|500||2|1|04/15/2026 00:00:00",
                          "3|1|Dr|3|250||3|2|04/15/2026 00:00:00", "4|3|Cr|1||250|3|2|04/15/2026 00:00:00",
                          "5|1|Dr|6||150|6|1|04/15/2026 00:00:00", "6|6|Cr|1|150||6|1|04/15/2026 00:00:00"},
                         h.Rows("SELECT [AccountID],[DrLID],[DrCr],[CrLID],[AmountD],[AmountC],[VchId],[CostCenterId],[TrDate] FROM [tblAccounts] ORDER BY [AccountID]"))
        End Using
    End Sub
End Class
