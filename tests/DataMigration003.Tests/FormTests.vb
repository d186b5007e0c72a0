Imports System.Windows.Forms
Imports Xunit

Public Class FormTests
    Inherits PartTests

    Public Sub New()
        ' Every test reads Setup, Prefix, Workbook, LongCode and Done from the PartTests base that
        ' is given these four values.
        MyBase.New("TVRSETUP", "TVR", "003", "RESTAURANT VAT")
    End Sub

    <Fact>
    Public Sub LoadItemsTakesTheSheetWithDefaultsAndWidths()
        ' Each test opens its own Harness in a Using block, so it is disposed even when an
        ' assertion fails.
        Using h As New Harness(Setup, Prefix)
            Assert.Empty(h.Load("btnLoad", Workbook))
            ' Each returned string joins the listed cells of one grid row with "|" in this order.
            Dim rows As String() = h.Cells("dgv", "SlNo", "ItemCode", "ItemName", "Category", "PRate", "SRate", "VAT", "MNF", "SOH", "BarcodeType", "BatchCode")
            Assert.Equal(6, rows.Length)
            Assert.Equal("1|A001|Shawarma|FOOD|80|120|5|AL SAFA|20|1|B001", rows(0))
            ' A sparse row gets <NONE> for category and manufacturer, 0 for numbers and an empty
            ' batch code.
            Assert.Equal("2|A002|A002|<NONE>|0|0|0|<NONE>|0|0|", rows(1))
            ' An over-long item code is cut to its first 50 characters.
            Assert.Equal(LongCode.Substring(0, 50), h.Cells("dgv", "ItemCode")(2))
        End Using
    End Sub

    <Fact>
    Public Sub LoadLedgersTakesTheSheetOrTheChosenGroupAndType()
        Using h As New Harness(Setup, Prefix)
            Assert.Empty(h.Load("btnLoad1", Workbook))
            Dim rows As String() = h.Cells("dgv1", "LedgerName", "AliasName", "AccountGroup", "Type", "OpBalance", "TRN1", "Address", "MobileNo", "PhoneNo", "EmailId")
            Assert.Equal(8, rows.Length)
            ' The expected row keeps the full 21-character TRN1 value and the whole email, so
            ' narrowing those columns breaks this assert.
            Assert.Equal("Ravi Stores|Ravi Stores|CUSTOMER|Dr|500|32AAACR1234A1Z5123456|Main Road|9000000001|484 2345678|accounts.ravi.stores@example.in", rows(0))
            Assert.Equal("Kumar Agencies|Kumar|SUPPLIER|Cr|250|||||", rows(1))
            Assert.Equal("Last One|Last One|SUPPLIER|Cr|0|||||", rows(6))

            h.Find(Of ComboBox)("cboAccountGroup").Text = "CUSTOMER"
            h.Find(Of ComboBox)("cboDrCr").Text = "Dr"
            Assert.Empty(h.Click("btnLoad1"))
            ' After CUSTOMER and Dr are chosen, reloading puts both values on every row.
            ' Assert.All checks each of them.
            Assert.All(h.Cells("dgv1", "AccountGroup", "Type"), Sub(r) Assert.Equal("CUSTOMER|Dr", r))
        End Using
    End Sub

    <Fact>
    Public Sub ExportItemsWritesItemsBatchesLookupsAndStock()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad", Workbook)
            ' This day, at midnight, becomes VchDate below.
            h.DayFirst(#4/15/2026#)
            ' Just one row is refused for an existing batch code, and Done follows it.
            Assert.Equal({"Batchcode already Exist,skip this item", Done}, h.Click("btnExport"))
            Assert.Equal(0, h.Grid("dgv").Rows.Count)
            ' In the item rows, CRate repeats PRate and MRP repeats SRate (80 and 120 for A001),
            ' and PVAT takes the VAT of 5. BarcodeType 0 is written as Normal, 1 as MNF and 2 as
            ' WS.
            Dim code As String = LongCode.Substring(0, 50)
            ' The second A001 row is refused by the item code's unique key.
            ' A004's category Food is found as FOOD: case is ignored.
            Assert.Equal({"1|A001|Shawarma|2|FOOD|120|80|80|120|5|5|BASIC|2|AL SAFA|MNF|B001",
                          "2|A002|A002|1|<NONE>|0|0|0|0|0|0|BASIC|1|<NONE>|Normal|",
                          "3|" & code & "|" & code & "|1|<NONE>|0|0|0|0|0|0|BASIC|1|<NONE>|Normal|",
                          "4|A004|Juice|2|Food|30|20|20|30|5|5|BASIC|1|<NONE>|WS|W001"},
                         h.Rows("SELECT [ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[SRate],[CRate],[PRate],[MRP],[VAT],[PVAT],[Unit],[MnfID],[Mnf],[BarCodeType],[BatchCode] FROM [tblItemMaster] ORDER BY [ItemID]"))
            ' Only items with a batch code get a batch row, with the same PRate/CRate and
            ' SRate/MRP pairing as the items.
            Assert.Equal({"1|MNF|B001|1|80|80|120|120", "2|WS|W001|4|20|20|30|30"}, h.Rows("SELECT [BatchId],[BatchType],[BatchCode],[ItemID],[PRate],[CRate],[SRate],[MRP] FROM [tblBatch] ORDER BY [BatchId]"))
            ' Without a WHERE clause, the existing id 1 <NONE> row shows up ahead of the new id 2
            ' value.
            Assert.Equal({"1|<NONE>", "2|FOOD"}, h.Rows("SELECT [CategoryID],[Category] FROM [tblCategories] ORDER BY [CategoryID]"))
            Assert.Equal({"1|<NONE>", "2|AL SAFA"}, h.Rows("SELECT [MnfId],[Mnf] FROM [tblMnf] ORDER BY [MnfId]"))
            ' Only a positive stock is written: A004's -2 is not.
            Assert.Equal({"1|1|MNF|B001|20|0|80|120|04/15/2026 00:00:00"}, h.Rows("SELECT [StockHisId],[ItemID],[BatchType],[BatchCode],[QtyIN],[QtyOut],[PRate],[SRate],[VchDate] FROM [tblStockHistory]"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportLedgersWritesLedgersAndOpeningBalances()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad2", Workbook)
            ' The btnLoad2 and btnExport2 pass runs first, and its results are not checked.
            h.Click("btnExport2")
            h.Load("btnLoad1", Workbook)
            h.DayFirst(#4/15/2026#)
            Assert.Equal({Done}, h.Click("btnExport1"))
            ' Export empties the grid. Names are upper-cased, CUSTOMER takes group id 10, SUPPLIER
            ' 11 and Sundry Debtors Kerala 101, and the TRN is written only where the sheet gave
            ' one. In the balance rows, the first of each pair reads "To" plus the ledger name in
            ' its sheet case, and the second reads Opening Balance. Ledgers with a 0 balance get
            ' no pair.
            Assert.Equal(0, h.Grid("dgv1").Rows.Count)
            ' Customer differs from group CUSTOMER only in case, which SQL Server ignores.
            Assert.Equal({"2|RAVI STORES|RAVI STORES|10|CUSTOMER|Dr|500|32AAACR1234A1Z5123456|Kerala - 32",
                          "3|KUMAR AGENCIES|KUMAR|11|SUPPLIER|Cr|250||Kerala - 32",
                          "4|LOCAL DEBTOR|LOCAL DEBTOR|101|Sundry Debtors Kerala|Cr|0||Kerala - 32",
                          "5|LAST ONE|LAST ONE|11|SUPPLIER|Cr|0||Kerala - 32",
                          "6|LOWER CASE BUYER|LOWER CASE BUYER|10|Customer|Dr|150||Kerala - 32"},
                         h.Rows("SELECT [LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance],[TRN],[State] FROM [tblLedger] WHERE [LedgerID] > 1 ORDER BY [LedgerID]"))
            ' Each opening balance is posted against ledger 1, OPENING BALANCE.
            Assert.Equal({"1|1|Dr|2||500|2|To Ravi Stores|04/15/2026 00:00:00", "2|2|Cr|1|500||2|Opening Balance|04/15/2026 00:00:00",
                          "3|1|Dr|3|250||3|To Kumar Agencies|04/15/2026 00:00:00", "4|3|Cr|1||250|3|Opening Balance|04/15/2026 00:00:00",
                          "5|1|Dr|6||150|6|To Lower Case Buyer|04/15/2026 00:00:00", "6|6|Cr|1|150||6|Opening Balance|04/15/2026 00:00:00"},
                         h.Rows("SELECT [AccountID],[DrLID],[DrCr],[CrLID],[AmountD],[AmountC],[VchId],[Particulars],[TrDate] FROM [tblAccounts] ORDER BY [AccountID]"))
        End Using
    End Sub

    <Fact>
    Public Sub BatchTypeAndVatForAllRowsFillTheGrid()
        Using h As New Harness(Setup, Prefix)
            h.Load("btnLoad", Workbook)
            h.Find(Of NumericUpDown)("nudBT").Value = 2
            ' With nudBT at 2, this click sets every row's BarcodeType without reporting anything.
            Assert.Empty(h.Click("btnBTUpdateAll"))
            Assert.All(h.Cells("dgv", "BarcodeType"), Sub(t) Assert.Equal("2", t))

            Dim vat As TextBox = h.Find(Of TextBox)("txtVAT")
            vat.Text = "12.5"
            ' The VAT box value is copied into every row's VAT cell.
            Assert.Empty(h.Click("btnUpdateAll"))
            Assert.All(h.Cells("dgv", "VAT"), Sub(v) Assert.Equal("12.5", v))
            vat.Text = " "
            ' A blank box is reset to 0 before it is applied, so every VAT cell becomes 0.
            h.Click("btnUpdateAll")
            Assert.Equal("0", vat.Text)
            Assert.All(h.Cells("dgv", "VAT"), Sub(v) Assert.Equal("0", v))
        End Using
    End Sub

    <Fact>
    Public Sub VatBoxTakesOnlyKeysThatKeepItNumeric()
        Using h As New Harness(Setup, Prefix)
            Dim vat As TextBox = h.Find(Of TextBox)("txtVAT")
            vat.Text = "12"
            ' With "12" in the box, the letter and the slash return True while the dot, the digit
            ' and backspace return False. The dot is accepted because the text has no decimal
            ' point yet.
            Assert.Equal({False, False, True, True, False}, {"."c, "5"c, "a"c, "/"c, ChrW(8)}.Select(Function(k) h.KeyPress(vat, k)))
        End Using
    End Sub
End Class
