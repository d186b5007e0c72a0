' Moves data from a chosen Excel workbook into SQL tables in three independent flows: items from
' sheet 1, ledgers from sheet 2 and account groups from sheet 3. Each flow has a load step and an
' export step. The load step reads its sheet through Excel interop into its own grid (dgv, dgv1 or
' dgv2), where values can still be edited. The export step walks that grid and builds INSERT
' statements that clsdbConnect runs. Choosing a company sets DatabaseName and moves dtpDate to the
' financial-year start, and that date then stamps the opening stock and opening balance rows. A
' sheet must be loaded before it is exported, and each export clears its grid when it finishes.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Public Class DataMigration
    ''' <summary>
    ''' Column numbers for the item sheet (sheet 1). They are used as 1-based offsets into the
    ''' sheet's used range, so they line up with columns A to J only when that range starts in
    ''' column A.
    ''' </summary>
    Public Const ICo As Integer = 1 'Item Code
    Public Const INa As Integer = 2 'Item Name
    Public Const Cat As Integer = 3 'Category
    Public Const PRat As Integer = 4 'Purchase Rate
    Public Const SRat As Integer = 5 'Sales Rate
    Public Const VPer As Integer = 6 'Vat
    Public Const Mnf1 As Integer = 7 'Manufacturer
    Public Const SOH1 As Integer = 8 'Stock on hand 
    Public Const BCT As Integer = 9 'Bar code type
    Public Const BCo As Integer = 10 'Batch Code
    ''' <summary>
    ''' Column numbers for the ledger sheet (sheet 2). They reuse the values 1 to 10 because each
    ''' set is read only by its own loader.
    ''' </summary>
    Public Const LNa As Integer = 1 ' LedgerName
    Public Const ANa As Integer = 2 'Alias Name
    Public Const AGr As Integer = 3 'Account Group
    Public Const Tpe As Integer = 4 'Type
    Public Const OPB As Integer = 5 'Opening Balance
    Public Const TRN As Integer = 6 'TRN
    Public Const Adr As Integer = 7 'Address
    Public Const Mob As Integer = 8 'MobileNo
    Public Const PhN As Integer = 9 'PhoneNo
    Public Const EId As Integer = 10 'EMAIL
    ''' <summary>
    ''' Converts any value to text and doubles every single quote so the text can sit inside a
    ''' quoted SQL literal, e.g. it's becomes it''s. Convert.ToString turns Nothing or DBNull into
    ''' an empty string, so blank grid cells become ''.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        getExcelFile()
    End Sub
    ''' <summary>
    ''' Fills dgv from the first worksheet, one grid row per sheet row that has an item code,
    ''' applying length limits and defaults that btnExport_Click relies on.
    ''' </summary>
    Sub getExcelFile()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Try
            Dim ObjExcel As New Microsoft.Office.Interop.Excel.Application
            Dim ObjWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim ObjWorkSheet As Microsoft.Office.Interop.Excel._Worksheet
            Dim excelRange As Excel.Range

            ' Opens the workbook in a hidden interop Excel instance; the cleanup after the loop
            ' closes it and quits that instance.
            ObjWorkBook = ObjExcel.Workbooks.Open(txtPath.Text)
            ObjWorkSheet = ObjWorkBook.Sheets(1)

            ' UsedRange covers every used row, header included, so rowCount counts the header line
            ' too.
            excelRange = ObjWorkSheet.UsedRange()
            Dim rowCount, colCount As Integer
            Dim CelValue As String
            rowCount = excelRange.Rows.Count
            colCount = excelRange.Columns.Count()

            pb.Maximum = rowCount
            pb.Value = 0
            pb.Visible = True
            dgv.Rows.Clear()
            ' Row 1 is treated as the header, so data starts at row 2. A row with an empty
            ' item-code cell is skipped whole, and SlNo keeps i - 1, so the numbering shows gaps
            ' where rows were skipped.
            For i As Integer = 2 To rowCount
                pb.Value = pb.Value + 1
                If excelRange.Cells(i, ICo).Value2 Is Nothing = False Then
                    Dim r As Integer = dgv.Rows.Add()

                    dgv.Rows(r).Cells("SlNo").Value = i - 1    'SlNo
                    CelValue = excelRange.Cells(i, ICo).Value2.ToString()
                    ' Padding to 50 characters and then taking the first 50 caps the length
                    ' without throwing on short text: "AB" is padded and then trimmed back to
                    ' "AB", while a 60-character code keeps only its first 50 characters.
                    CelValue = CelValue.PadRight(50) '50 character
                    CelValue = CelValue.Substring(0, 50)
                    dgv.Rows(r).Cells("ItemCode").Value = CelValue.Trim    'Item Code

                    If excelRange.Cells(i, INa).Value2 Is Nothing = False Then
                        CelValue = excelRange.Cells(i, INa).Value2.ToString()
                        CelValue = CelValue.PadRight(100) '100 character
                        CelValue = CelValue.Substring(0, 100)
                        dgv.Rows(r).Cells("ItemName").Value = CelValue.Trim    'Item name
                    Else
                        ' A missing name falls back to the already-truncated item code, so every
                        ' loaded row has an ItemName.
                        dgv.Rows(r).Cells("ItemName").Value = dgv.Rows(r).Cells("ItemCode").Value 'Item name
                    End If

                    If excelRange.Cells(i, Cat).Value2 Is Nothing = False Then
                        dgv.Rows(r).Cells("Category").Value = excelRange.Cells(i, Cat).Value2.ToString    'Category
                    Else
                        ' "<NONE>" is stored as an ordinary category name; at export it is looked
                        ' up or created like any other category.
                        dgv.Rows(r).Cells("Category").Value = "<NONE>"
                    End If

                    If excelRange.Cells(i, PRat).Value2 Is Nothing = False Then
                        dgv.Rows(r).Cells("PRate").Value = excelRange.Cells(i, PRat).Value2.ToString    'Purchase Rate
                    Else
                        ' Missing rates, VAT, stock and barcode type default to zero, which Val
                        ' later reads as 0. Missing manufacturer gets "<NONE>".
                        dgv.Rows(r).Cells("PRate").Value = 0    'Purchase Rate
                    End If
                    If excelRange.Cells(i, SRat).Value2 Is Nothing = False Then
                        dgv.Rows(r).Cells("SRate").Value = excelRange.Cells(i, SRat).Value2.ToString    'Sales Rate
                    Else
                        dgv.Rows(r).Cells("SRate").Value = 0    'Sales Rate
                    End If
                    If excelRange.Cells(i, VPer).Value2 Is Nothing = False Then
                        dgv.Rows(r).Cells("VAT").Value = excelRange.Cells(i, VPer).Value2.ToString   'VAT
                    Else
                        dgv.Rows(r).Cells("VAT").Value = "0"
                    End If
                    If excelRange.Cells(i, Mnf1).Value2 Is Nothing = False Then
                        CelValue = excelRange.Cells(i, Mnf1).Value2.ToString()
                        CelValue = CelValue.PadRight(50) '50 character
                        CelValue = CelValue.Substring(0, 50)
                        dgv.Rows(r).Cells("MNF").Value = CelValue.Trim    'Manufacturer
                    Else
                        dgv.Rows(r).Cells("MNF").Value = "<NONE>"
                    End If
                    If excelRange.Cells(i, SOH1).Value2 Is Nothing = False Then
                        dgv.Rows(r).Cells("SOH").Value = excelRange.Cells(i, SOH1).Value2.ToString   'Stock on hand
                    Else
                        dgv.Rows(r).Cells("SOH").Value = 0
                    End If

                    If excelRange.Cells(i, BCT).Value2 Is Nothing = False Then
                        dgv.Rows(r).Cells("BarcodeType").Value = excelRange.Cells(i, BCT).Value2.ToString   'Barcode type
                    Else
                        dgv.Rows(r).Cells("BarcodeType").Value = 0
                    End If

                    ' With no batch code the cell stays unset, and the export then creates no
                    ' batch row for the item.
                    If excelRange.Cells(i, BCo).Value2 Is Nothing = False Then
                        CelValue = excelRange.Cells(i, BCo).Value2.ToString()
                        CelValue = CelValue.PadRight(30) '30 character
                        CelValue = CelValue.Substring(0, 30)
                        dgv.Rows(r).Cells("BatchCode").Value = CelValue.Trim    'Batch code
                    End If
                End If

            Next
            pb.Visible = False
            ' Forcing a collection lets the COM wrappers made by each Cells call in the loop be
            ' finalized before the named objects are released below.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ' Release runs from the innermost object outward: range, sheet, workbook after Close,
            ' and the application last after Quit.
            If Runtime.InteropServices.Marshal.IsComObject(excelRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelRange)
            If Runtime.InteropServices.Marshal.IsComObject(ObjWorkSheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjWorkSheet)
            ObjWorkBook.Close()
            If Runtime.InteropServices.Marshal.IsComObject(ObjWorkBook) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjWorkBook)

            ObjExcel.Quit()
            If Runtime.InteropServices.Marshal.IsComObject(ObjExcel) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjExcel)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every dgv row to the item tables, creating any missing batch, category or
    ''' manufacturer first and adding an opening stock entry when stock on hand is positive.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim Conn As New clsdbConnect
        Dim Qry, BatchCode, BatchType As String
        Dim ItemID, CategoryID, MNFId, BatchId As Integer
        pb.Visible = True
        pb.Value = 0
        pb.Maximum = dgv.Rows.Count
        For i As Integer = 0 To dgv.Rows.Count - 1
            ' A new ItemID is taken on every row before anything is inserted. The same value is
            ' written into the batch row, the item row and the stock history row.
            ItemID = Conn.GetMaxID("[ItemID]", "[tblItemMaster]")
            BatchCode = CStr(dgv.Rows(i).Cells("BatchCode").Value) 'Batch Code
            BatchType = "Normal"
            ' Val reads the cell leniently: "1" gives MNF, "2" gives WS, and anything else (0,
            ' blank or "abc", which Val reads as 0) gives Normal. The chosen word is stored both
            ' as the batch type and in the item's BarCodeType column.
            If Val(dgv.Rows(i).Cells("BarcodeType").Value) = 1 Then
                BatchType = "MNF"
            ElseIf Val(dgv.Rows(i).Cells("BarcodeType").Value) = 2 Then
                BatchType = "WS"
            Else
                BatchType = "Normal"
            End If
            Dim CancelStock As Boolean = False
            ' An unset cell gives Nothing, which Visual Basic compares as equal to "". Such rows
            ' skip the batch step but still insert the item.
            If BatchCode <> "" Then
                BatchId = Conn.GetBatchID(dgv.Rows(i).Cells("BatchCode").Value) 'Batch Code
                ' A zero result from GetBatchID is taken as "no such batch". The new batch stores
                ' the purchase rate as both PRate and CRate, and the sales rate as both SRate and
                ' MRP.
                If BatchId = 0 Then ' New Batch
                    BatchId = Conn.GetMaxID("BatchId", "tblBatch")
                    Qry = "INSERT INTO [tblBatch] " & _
                          "([BatchId],[BatchType],[AN],[BatchCode],[ItemID],[PRate],[CRate],[SRate],[MRP],[Active]) VALUES (" & BatchId & ",'" & BatchType & "',0,'" & SqlText(BatchCode) & "'," & ItemID & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & _
                          Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & ",'True')"
                    Conn.ExecuteQuery(Qry)
                Else
                    ' An existing batch code shows a message for that row and skips the item,
                    ' category, manufacturer and stock inserts for it, so the rest of the grid
                    ' still migrates.
                    MsgBox("Batchcode already Exist,skip this item")
                    CancelStock = True
                End If
            End If
            If CancelStock = False Then
                ' Categories and manufacturers are matched by name; a zero ID means no match, and
                ' a new row is inserted under a fresh ID from GetMaxID.
                CategoryID = Conn.GetCategoryID(dgv.Rows(i).Cells("Category").Value)
                If CategoryID = 0 Then
                    CategoryID = Conn.GetMaxID("[CategoryID]", "[tblCategories]")
                    Qry = "INSERT INTO [tblCategories] ([CategoryID],[Category],[Description],[Active],[SalesItem]) " & _
                         "VALUES(" & CategoryID & ",'" & SqlText(dgv.Rows(i).Cells("Category").Value) & "','','True','True')"
                    Conn.ExecuteQuery(Qry)
                End If
                MNFId = Conn.GetMnfID(dgv.Rows(i).Cells("MNF").Value)
                If MNFId = 0 Then
                    MNFId = Conn.GetMaxID("[MnfId]", "[tblMnf]")
                    Qry = "INSERT INTO [tblMnf]([MnfId],[Mnf],[Description],[Active]) " & _
                        "VALUES(" & MNFId & ",'" & SqlText(dgv.Rows(i).Cells("MNF").Value) & "','','True')"
                    Conn.ExecuteQuery(Qry)
                End If
                Dim VAtPer As Double

                VAtPer = Val(dgv.Rows(i).Cells("VAT").Value)
                ' Inserts 26 columns in the order listed; the value segments below must stay in
                ' that same order.
                Qry = "INSERT INTO [tblItemMaster] ([ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[Description],[SRate],[CRate],[PRate],[MRP],[VAT],[PVAT]," & _
                      "[ItemType],[RawMaterial],[ROL],[Rack],[Unit],[MnfID],[Mnf],[BarCodeType],[BatchCode],[PLUNo],[SIncl],[PIncl],[Active],[Expiry]) VALUES(" & ItemID & _
                      ",'" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "") & "','" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "") & "'," & CategoryID & _
                      ",'" & SqlText(dgv.Rows(i).Cells("Category").Value) & "','',"
                ' Rates are reused: CRate takes the purchase rate, MRP takes the sales rate, and
                ' VAT fills both VAT and PVAT.
                Qry = Qry & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("VAT").Value) & "," & Val(dgv.Rows(i).Cells("VAT").Value) & _
                         ",'STOCK ITEM'"
                ' Fixed values: RawMaterial False, ROL 0, Rack '0', Unit BASIC, an empty PLUNo,
                ' SIncl True, and then on the next line PIncl False, Active True and Expiry False.
                Qry = Qry & ",'False',0,'0','BASIC'," & MNFId & ",'" & SqlText(dgv.Rows(i).Cells("MNF").Value) & "','" & BatchType & "','" & SqlText(dgv.Rows(i).Cells("BatchCode").Value) & "','','True'"
                Qry = Qry & ",'False','True','False')"
                Conn.Execute(Qry)
                ' Only a positive stock on hand writes an opening stock row; zero, blank or
                ' negative values write none.
                If Val(dgv.Rows(i).Cells("SOH").Value) > 0 Then
                    Dim StockHisId As Integer = Conn.GetMaxID("[StockHisId]", "[tblStockHistory]")
                    ' The entry is an 'Opening' voucher dated at dtpDate in the sortable pattern
                    ' yyyy-MM-ddTHH:mm:ss. ItemID fills both RefId and ItemID, BatchId is written
                    ' as 0, the stock goes into QtyIN with the other quantities 0, and CRate
                    ' repeats the purchase rate.
                    Qry = "INSERT INTO [tblStockHistory]([StockHisId],[VchType],[VchDate],[RefId],[ItemID],[BatchId],[BatchType],[BatchCode],[QtyIN],[QtyOut]," & _
                          "[FreeQtyIn],[FreeQtyOut],[PRate],[SRate],[CRate]) " & _
                    " VALUES (" & StockHisId & ",'Opening','" & dtpDate.Value.Date.ToString("s") & "'," & ItemID & "," & ItemID & ",0,'" & BatchType & "','" & SqlText(dgv.Rows(i).Cells("BatchCode").Value) & "'," & Val(dgv.Rows(i).Cells("SOH").Value) & ",0" & _
                    ",0,0," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & ")"
                    Conn.ExecuteQuery(Qry)
                End If

            End If
            pb.Value = pb.Value + 1
        Next
        pb.Visible = False
        MsgBox("Migration Completed")
        ' Clearing the grid after the run means the same rows are not exported twice without
        ' loading them again.
        dgv.Rows.Clear()
    End Sub

    Private Sub btnLoad1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad1.Click
        getExcelFile1()
    End Sub
    ''' <summary>
    ''' Fills dgv1 from the second worksheet. Rows without a ledger name are skipped, and the header
    ''' row is skipped as in getExcelFile.
    ''' </summary>
    Sub getExcelFile1()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Dim ObjExcel As New Microsoft.Office.Interop.Excel.Application()
        Dim ObjWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim ObjWorkSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim excelRange As Excel.Range

        ObjWorkBook = ObjExcel.Workbooks.Open(txtPath.Text)
        ObjWorkSheet = ObjWorkBook.Sheets(2)
        excelRange = ObjWorkSheet.UsedRange()
        Dim rowCount, colCount As Integer

        rowCount = excelRange.Rows.Count
        colCount = excelRange.Columns.Count()

        pb.Maximum = rowCount
        pb.Value = 0
        pb.Visible = True
        dgv1.Rows.Clear()
        For i As Integer = 2 To rowCount

            pb.Value = pb.Value + 1
            If excelRange.Cells(i, LNa).Value2 Is Nothing = False Then
                Dim r As Integer = dgv1.Rows.Add()

                dgv1.Rows(r).Cells("SlNo1").Value = i - 1 'Sl No
                dgv1.Rows(r).Cells("LedgerName").Value = excelRange.Cells(i, LNa).Value2.ToString() 'Ledger Name

                If excelRange.Cells(i, ANa).Value2 Is Nothing = False Then
                    dgv1.Rows(r).Cells("AliasName").Value = excelRange.Cells(i, ANa).Value2.ToString() 'Alias Name
                Else
                    dgv1.Rows(r).Cells("AliasName").Value = dgv1.Rows(r).Cells("LedgerName").Value 'Alias Name
                End If
                ' When the group combo shows "<NA>", each row takes its group from the sheet and
                ' stays empty if that cell is blank. Otherwise the combo's group overrides every
                ' row.
                If cboAccountGroup.Text = "<NA>" Then
                    If excelRange.Cells(i, AGr).Value2 Is Nothing = False Then
                        dgv1.Rows(r).Cells("AccountGroup").Value = excelRange.Cells(i, AGr).Value2.ToString() 'Account group
                    End If
                Else
                    dgv1.Rows(r).Cells("AccountGroup").Value = cboAccountGroup.Text
                End If

                ' The Dr/Cr combo works the same way, except that a blank sheet cell defaults to
                ' "Cr". Type is therefore always set, which btnExport1_Click needs when it
                ' upper-cases it.
                If cboDrCr.Text = "<NA>" Then
                    If excelRange.Cells(i, Tpe).Value2 Is Nothing = False Then
                        dgv1.Rows(r).Cells("Type").Value = excelRange.Cells(i, Tpe).Value2.ToString() 'Type
                    Else
                        dgv1.Rows(r).Cells("Type").Value = "Cr"
                    End If
                Else
                    dgv1.Rows(r).Cells("Type").Value = cboDrCr.Text
                End If


                If excelRange.Cells(i, OPB).Value2 Is Nothing = False Then
                    dgv1.Rows(r).Cells("OpBalance").Value = excelRange.Cells(i, OPB).Value2.ToString() 'Op.Balance
                Else
                    dgv1.Rows(r).Cells("OpBalance").Value = 0
                End If

                If excelRange.Cells(i, TRN).Value2 Is Nothing = False Then
                    dgv1.Rows(r).Cells("TRN1").Value = excelRange.Cells(i, TRN).Value2.ToString() 'TRN
                End If
                If excelRange.Cells(i, Adr).Value2 Is Nothing = False Then
                    dgv1.Rows(r).Cells("Address").Value = excelRange.Cells(i, Adr).Value2.ToString() 'Address
                End If
                If excelRange.Cells(i, Mob).Value2 Is Nothing = False Then
                    dgv1.Rows(r).Cells("MobileNo").Value = excelRange.Cells(i, Mob).Value2.ToString() 'MobileNo
                End If
                If excelRange.Cells(i, PhN).Value2 Is Nothing = False Then
                    dgv1.Rows(r).Cells("PhoneNo").Value = excelRange.Cells(i, PhN).Value2.ToString() 'Phone No
                End If
                If excelRange.Cells(i, EId).Value2 Is Nothing = False Then
                    dgv1.Rows(r).Cells("EmailId").Value = excelRange.Cells(i, EId).Value2.ToString() 'Email
                End If
            End If

        Next
        pb.Visible = False

        GC.Collect()
        GC.WaitForPendingFinalizers()

        If Runtime.InteropServices.Marshal.IsComObject(excelRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelRange)
        If Runtime.InteropServices.Marshal.IsComObject(ObjWorkSheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjWorkSheet)
        ObjWorkBook.Close()
        If Runtime.InteropServices.Marshal.IsComObject(ObjWorkBook) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjWorkBook)

        ObjExcel.Quit()
        If Runtime.InteropServices.Marshal.IsComObject(ObjExcel) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjExcel)

    End Sub

    ''' <summary>
    ''' Inserts each dgv1 row as a ledger and then posts its opening balance through VoucherInsert.
    ''' Any exception stops the remaining rows and shows its message.
    ''' </summary>
    Private Sub btnExport1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport1.Click
        Try
            Dim Conn As New clsdbConnect
            Dim Qry As String
            Dim LedgerID, AccountGroupID As Integer


            pb.Visible = True
            pb.Value = 0
            pb.Maximum = dgv1.Rows.Count
            For i As Integer = 0 To dgv1.Rows.Count - 1
                LedgerID = Conn.GetMaxID("[LedgerID]", "[tblLedger]")
                ' A group name that GetAccountGroupID resolves to 0, including an empty group,
                ' skips the row silently; the row still counts toward pb.
                AccountGroupID = Conn.GetAccountGroupID(dgv1.Rows(i).Cells("AccountGroup").Value)
                If AccountGroupID = 0 Then
                Else
                    Dim LedgerType, DrCr As String
                    LedgerType = CStr(dgv1.Rows(i).Cells("Type").Value)

                    Dim DoSave As Boolean = False
                    DrCr = "Cr"

                    ' Type is matched case-insensitively and normalised, so "dr" is stored as
                    ' "Dr". Any value other than DR or CR leaves DoSave False, and the row is
                    ' skipped.
                    If LedgerType.ToUpper = "DR" Then
                        DoSave = True
                        DrCr = "Dr"
                    End If
                    If LedgerType.ToUpper = "CR" Then
                        DoSave = True
                        DrCr = "Cr"
                    End If

                    If DoSave = True Then
                        ' Ledger and alias names are upper-cased. Credit limit, credit days and
                        ' discount are 0, AreaID is 1 with area "<NONE>", price list is 0 with
                        ' "<NONE>", and country and state are fixed text.
                        Qry = "INSERT INTO [tblLedger]" & _
                                "([LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance],[CreditLimit],[CreditDays],[DiscountPer],[Address],[PhoneNo],[MobileNo],[EmailId],[TRN],[AreaID],[Area],[Description],[Active],[PriceListId],[PriceList],[Country],[State]) " & _
                                "VALUES (" & LedgerID & ",'" & SqlText(dgv1.Rows(i).Cells("LedgerName").Value.ToString.ToUpper) & "','" & SqlText(dgv1.Rows(i).Cells("AliasName").Value.ToString.ToUpper) & _
                                  "'," & AccountGroupID & ",'" & SqlText(dgv1.Rows(i).Cells("AccountGroup").Value) & _
                                  "','" & DrCr & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & _
                                  ",0,0,0" & _
                                   ",'" & SqlText(dgv1.Rows(i).Cells("Address").Value) & _
                                    "','" & SqlText(dgv1.Rows(i).Cells("PhoneNo").Value) & _
                                     "','" & SqlText(dgv1.Rows(i).Cells("MobileNo").Value) & _
                                      "'" & _
                                       ",'" & SqlText(dgv1.Rows(i).Cells("EmailId").Value) & _
                                         "','" & SqlText(dgv1.Rows(i).Cells("TRN1").Value) & _
                                          "',1,'<NONE>','','True',0,'<NONE>','India','Kerala - 32')"
                        ' The opening voucher is written only when the ledger insert reports
                        ' success and the balance is above zero. It receives the name as it
                        ' appears in the grid, not the upper-cased form.
                        If Conn.Execute(Qry) Then
                            If Val(dgv1.Rows(i).Cells("OpBalance").Value) > 0 Then
                                VoucherInsert(LedgerID, CStr(dgv1.Rows(i).Cells("LedgerName").Value), DrCr, Val(dgv1.Rows(i).Cells("OpBalance").Value))
                            End If
                        End If
                    End If
                End If
                pb.Value = pb.Value + 1
            Next
            pb.Visible = False
            MsgBox("Migration Completed")
            dgv1.Rows.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
            pb.Visible = False
        End Try
    End Sub
    ''' <summary>
    ''' Posts an opening balance as two tblAccounts rows that pair the ledger with the ledger named
    ''' OPENING BALANCE. Both rows use the ledger ID as VchId and dtpDate as TrDate.
    ''' </summary>
    Function VoucherInsert(ByVal ID As Integer, ByVal Ledger As String, ByVal DrCr As String, ByVal OpBalance As Double) As Boolean
        Dim Con As New clsdbConnect
        Dim OpLID As Integer
        Dim Qry, Part, PartC, AD, AC As String
        VoucherInsert = False
        Part = "Opening Balance"
        PartC = "To " & Ledger
        AD = "[AmountD]"
        AC = "[AmountC]"
        ' The counter-ledger is found by its exact stored name, OPENING BALANCE.
        OpLID = Con.GetID("SELECT [LedgerID] FROM [tblLedger] WHERE [LedgerName]='OPENING BALANCE'")
        ' For Cr the first row's amount goes into AmountD and the second row's into AmountC; for
        ' any other type the two columns swap. Example: ledger X, type Dr, balance 500 gives row 1
        ' (DrLID = opening ledger, CrLID = X) with AmountC 500 and row 2 (DrLID = X, CrLID =
        ' opening ledger) with AmountD 500.
        If DrCr.ToUpper = "CR" Then
        Else
            AD = "[AmountC]"
            AC = "[AmountD]"
        End If
        ' A fresh AccountID is taken before each insert, so each of the two rows gets its own ID.
        Dim AID As Integer = Con.GetMaxID("[AccountID]", "[tblAccounts]")
        Qry = "INSERT INTO [tblAccounts] ([AccountID],[VchNo],[TrType],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & AD & ",[VchId],[Set]) VALUES(" & AID & ",'','OpeningBalance','" & _
        dtpDate.Value.Date.ToString("s") & "'," & OpLID & ",'Dr'," & ID & ",'" & SqlText(PartC) & "','" & SqlText(Ledger) & "'," & OpBalance & "," & ID & ",0)"
        ' The function returns True if either ExecuteQuery call returns 0. btnExport1_Click
        ' ignores the result.
        If Con.ExecuteQuery(Qry) = 0 Then
            VoucherInsert = True
        End If
        AID = Con.GetMaxID("[AccountID]", "[tblAccounts]")
        ' Part is a fixed literal, so it is inserted without SqlText, while the ledger name is
        ' escaped.
        Qry = "INSERT INTO [tblAccounts] ([AccountID],[VchNo],[TrType],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & AC & ",[VchId],[Set]) VALUES(" & AID & ",'','OpeningBalance','" & _
     dtpDate.Value.Date.ToString("s") & "'," & ID & ",'Cr'," & OpLID & ",'" & Part & "','" & SqlText(Ledger) & "'," & OpBalance & "," & ID & ",0)"
        If Con.ExecuteQuery(Qry) = 0 Then
            VoucherInsert = True
        End If

    End Function
    ''' <summary>
    ''' Selects the first entry of each option combo and lists company codes from the setup
    ''' database's company table, ordered by CompanyID.
    ''' </summary>
    Private Sub DataMigration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboAccountGroup.SelectedIndex = 0
        cboDrCr.SelectedIndex = 0
        cboBaseGroup.SelectedIndex = 0
        Try
            Dim Conn As New clsServerConnect
            Dim qry As String = "SELECT [CompanyCode],[CompanyName] FROM [TVRSETUP].[dbo].[tblCompany] ORDER BY [CompanyID]"
            Dim dt As DataTable = Conn.GetDataTable(qry)
            For Each dr As DataRow In dt.Rows
                cboCompany.Items.Add(dr("CompanyCode").ToString)
            Next
            ' Setting SelectedIndex raises cboCompany_SelectedIndexChanged, which sets the title,
            ' dtpDate and DatabaseName. With no companies the assignment throws, and the catch
            ' shows the message.
            cboCompany.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub btnLoad2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad2.Click
        getExcelFile2()
    End Sub
    ''' <summary>
    ''' Fills dgv2 from the third worksheet. Column 1 is the account group and column 2 its base
    ''' group; rows with an empty column 1 are skipped.
    ''' </summary>
    Sub getExcelFile2()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Dim ObjExcel As New Microsoft.Office.Interop.Excel.Application()
        Dim ObjWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim ObjWorkSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim excelRange As Excel.Range

        ObjWorkBook = ObjExcel.Workbooks.Open(txtPath.Text)
        ObjWorkSheet = ObjWorkBook.Sheets(3)
        excelRange = ObjWorkSheet.UsedRange()
        Dim rowCount, colCount As Integer

        rowCount = excelRange.Rows.Count
        colCount = excelRange.Columns.Count()

        pb.Maximum = rowCount
        pb.Value = 0
        pb.Visible = True
        dgv2.Rows.Clear()
        For i As Integer = 2 To rowCount

            pb.Value = pb.Value + 1
            If excelRange.Cells(i, 1).Value2 Is Nothing = False Then
                Dim r As Integer = dgv2.Rows.Add()

                dgv2.Rows(r).Cells("SlNo2").Value = i - 1 'Sl No
                dgv2.Rows(r).Cells("AccountGroup1").Value = excelRange.Cells(i, 1).Value2.ToString() 'Account group
                ' In "<NA>" mode a blank base-group cell is filled with the combo text, which is
                ' "<NA>" itself, so btnExport2_Click later skips that row. In any other mode the
                ' combo's base group overrides every row.
                If cboBaseGroup.Text = "<NA>" Then
                    If excelRange.Cells(i, 2).Value2 Is Nothing = False Then
                        dgv2.Rows(r).Cells("BaseGroup").Value = excelRange.Cells(i, 2).Value2.ToString() 'Base group
                    Else
                        dgv2.Rows(r).Cells("BaseGroup").Value = cboBaseGroup.Text
                    End If
                Else
                    dgv2.Rows(r).Cells("BaseGroup").Value = cboBaseGroup.Text
                End If
            End If

        Next
        pb.Visible = False

        GC.Collect()
        GC.WaitForPendingFinalizers()

        If Runtime.InteropServices.Marshal.IsComObject(excelRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelRange)
        If Runtime.InteropServices.Marshal.IsComObject(ObjWorkSheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjWorkSheet)
        ObjWorkBook.Close()
        If Runtime.InteropServices.Marshal.IsComObject(ObjWorkBook) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjWorkBook)

        ObjExcel.Quit()
        If Runtime.InteropServices.Marshal.IsComObject(ObjExcel) Then Runtime.InteropServices.Marshal.ReleaseComObject(ObjExcel)
    End Sub

    ''' <summary>
    ''' Inserts each dgv2 row with a usable base group into tblAccountGroup. Any exception stops the
    ''' loop and shows its message.
    ''' </summary>
    Private Sub btnExport2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport2.Click
        Try
            Dim Conn As New clsdbConnect
            Dim Qry As String
            Dim AccountGroupID As Integer

            pb.Visible = True
            pb.Value = 0
            pb.Maximum = dgv2.Rows.Count
            For i As Integer = 0 To dgv2.Rows.Count - 1
                Dim BaseGroup As String = dgv2.Rows(i).Cells("BaseGroup").Value
                ' Rows whose base group is "<NA>" or empty are skipped. An unset cell gives
                ' Nothing, which also equals "" here.
                If BaseGroup = "<NA>" Then
                Else
                    If BaseGroup = "" Then
                    Else
                        AccountGroupID = Conn.GetMaxID("AccountGroupID", "tblAccountGroup")
                        ' IDs are never below 101: a GetMaxID result of 7 becomes 101, while 150
                        ' stays 150, so migrated groups never take IDs 1 to 100.
                        If AccountGroupID <= 100 Then
                            AccountGroupID = 101
                        End If
                        Qry = "INSERT INTO [tblAccountGroup] " & _
                            "([AccountGroupID],[AccountGroup],[BaseGroup],[Active]) " & _
                             " VALUES(" & AccountGroupID & ",'" & SqlText(dgv2.Rows(i).Cells("AccountGroup1").Value) & _
                               "','" & SqlText(dgv2.Rows(i).Cells("BaseGroup").Value) & "','True')"

                        Conn.Execute(Qry)
                    End If
                End If
                pb.Value = pb.Value + 1
            Next
            pb.Visible = False
            MsgBox("Migration Completed")
            dgv2.Rows.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
            pb.Visible = False
        End Try
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim objfd As New OpenFileDialog
        With objfd
            ' Only .xls and .xlsx files are offered; the chosen path is what all three loaders
            ' open.
            .Filter = "XL Files|*.xls;*.xlsx"
            .Title = "Select a XL File"
        End With
        If objfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPath.Text = objfd.FileName
        End If
    End Sub


    Private Sub cboCompany_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCompany.SelectedIndexChanged
        Dim ClsServer As New clsServerConnect
        ' The database name is "TVR" followed by the company code. Any ] in the code is doubled so
        ' the name stays inside its square brackets.
        Dim Qry As String = "SELECT [CompanyId],[CompanyCode],[CompanyName],[FyStartDate],[FyEndDate],[BatchCode] " & _
         " FROM [TVR" & cboCompany.Text.Replace("]", "]]") & "].[dbo].[tblCompanyMaster]"
        Dim dt As New DataTable
        dt = ClsServer.GetDataTable(Qry)
        Dim CompanyName As String = "RESTAURANT DEMO"
        Dim dFrom As Date = Now()
        Dim dTo As Date = Now()
        ' If several rows come back, the last one wins. If there are none, the title and dates
        ' keep their defaults, with both dates set to now.
        For Each DR As DataRow In dt.Rows
            CompanyName = DR("CompanyName")
            dFrom = DR("FyStartDate")
            dTo = DR("FyEndDate")
        Next
        Me.Text = ("DMT (RESTAURANT VAT) [" & CompanyName & "] From [" & dFrom.ToString("dd-MMM-yyyy") & "] To [" & dTo.ToString("dd-MMM-yyyy") & "]")

        ' dtpDate starts at the financial-year start, the date written on opening stock rows and
        ' opening balance vouchers.
        dtpDate.Value = dFrom
        DatabaseName = "TVR" & cboCompany.Text
    End Sub

    Private Sub btnUpdateAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateAll.Click
        ' A blank VAT box is set to "0" first, so every item gets 0. Val keeps the leading number,
        ' so "12abc" gives 12.
        If txtVAT.Text.Trim = "" Then
            txtVAT.Text = "0"
        End If
        For i As Integer = 0 To dgv.Rows.Count - 1
            dgv.Rows(i).Cells("VAT").Value = Val(txtVAT.Text) 'VAT
        Next
    End Sub

    Private Sub btnBTUpdateAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBTUpdateAll.Click
        For i As Integer = 0 To dgv.Rows.Count - 1
            ' Sets every item's barcode type to the spinner value; at export 1 means MNF, 2 means
            ' WS, and any other value means Normal.
            dgv.Rows(i).Cells("BarcodeType").Value = nudBT.Value  'Barcode type
        Next
    End Sub

    Private Sub txtVAT_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtVAT.KeyPress
        ' A key is refused unless the current text with that key appended still reads as a number,
        ' or it is backspace (code 8). "12" followed by "a" is blocked, and a lone "-" is blocked
        ' too.
        If Not (IsNumeric(txtVAT.Text & e.KeyChar) Or Asc(e.KeyChar) = 8) Then
            e.Handled = True
        End If
    End Sub
End Class
