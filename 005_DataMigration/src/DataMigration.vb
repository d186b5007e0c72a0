' Moves item, ledger and account-group master data from an Excel workbook into database tables, in
' two steps per data kind. Each getExcelFile routine opens the workbook named in txtPath through
' Excel interop, reads one sheet's used range from row 2 down, cuts text to fixed lengths and
' fills a grid, putting defaults into blank cells. The matching export handler then walks that
' grid and writes rows with SQL built as strings and run through clsdbConnect. Sheet 1 feeds dgv
' (items), sheet 2 feeds dgv1 (ledgers) and sheet 3 feeds dgv2 (account groups). Choosing a
' company sets DatabaseName and sets dtpDate to the financial year start; that date is stamped on
' opening stock and opening balance rows.
Imports Microsoft.Office.Interop
Public Class DataMigration
    ''' <summary>
    ''' These are 1-based column positions on sheet 1 for the item grid. The lines without As
    ''' Integer still take Integer from their literal values.
    ''' </summary>
    Public Const ICo As Integer = 1
    Public Const INa = 2
    Public Const Cat = 3
    Public Const PRat = 4
    Public Const SRat = 5
    Public Const Unt = 6
    Public Const Vat = 7
    Public Const Mnf1 = 8
    Public Const SOH1 = 9

    Public Const BCT = 10
    Public Const BCo = 11
    Public Const PNo = 12
    Public Const COC = 13
    Public Const Pak = 14
    Public Const SUN = 15
    Public Const Des = 16

    ''' <summary>
    ''' These values are 1-based column positions on sheet 2 for the ledger grid.
    ''' </summary>
    Public Const LNa As Integer = 1
    Public Const ANa As Integer = 2
    Public Const AGr As Integer = 3
    Public Const Tpe As Integer = 4
    Public Const OPB As Integer = 5
    Public Const TRN As Integer = 6
    Public Const Adr As Integer = 7
    Public Const Mob As Integer = 8
    Public Const PhN As Integer = 9
    Public Const EId As Integer = 10

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        getExcelFile()
    End Sub
    ''' <summary>
    ''' Loads sheet 1 into dgv. Rows with a blank item code are skipped. Every other cell gets
    ''' either its trimmed text or a default, so that btnExport_Click can read each column without
    ''' further checks.
    ''' </summary>
    Sub getExcelFile()
        ' This guard stops before Excel is started at all, so no interop objects are created that
        ' would need releasing.
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If

        Try

            Dim ii As Integer = 0
            Dim xlApp As Excel.Application
            Dim xlWorkBook As Excel.Workbook
            Dim xlWorkSheet As Excel.Worksheet
            Dim row As Integer
            Dim col As Integer

            'xlsx file read
            Dim range As Excel.Range

            'Create new instance of excel application object
            xlApp = New Excel.Application
            'create new instance of excel workbook object
            xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
            'create new instance of excel worksheet and specify which sheet to be used
            xlWorkSheet = xlWorkBook.Sheets(1)

            'Get used range to access the contents
            range = xlWorkSheet.UsedRange

            ' Cells below are indexed relative to the used range's top-left cell. The column
            ' constants therefore match sheet columns only when the used range starts at A1. Row 1
            ' is taken as the header, which is why the loop starts at 2.
            row = range.Rows.Count
            col = range.Columns.Count

            pb.Maximum = row
            pb.Value = 0
            lblStatus.Text = ""
            pb.Visible = True

            dgv.Rows.Clear()
            For i As Integer = 2 To row
                ii = ii + 1
                ' ii counts up to 21 before it resets, so the UI gets a DoEvents pass once every
                ' 21 sheet rows. For example, a 1000-row sheet yields about 47 passes, and the
                ' progress bar and status label repaint during a long read.
                If ii > 20 Then
                    ii = 0
                    Application.DoEvents()
                End If
                pb.Value = pb.Value + 1
                lblStatus.Text = i.ToString & "/" & row.ToString
                ' A blank item code drops the row without adding a grid row. SlNo still follows
                ' the sheet row, so the numbering shows gaps where rows were skipped.
                If range.Cells(i, ICo).Value2 Is Nothing Then Continue For
                Dim r As Integer = dgv.Rows.Add()
                ' The values go to the grid row just added. Sheet row 2 shows as SlNo 1.
                dgv.Rows(r).Cells("SlNo").Value = i - 1

                ' Padding to 50 and then taking 50 characters caps the code at 50 without failing
                ' on short values. A 60-character code keeps its first 50 characters, and "AB"
                ' becomes 48 trailing spaces that Trim removes again.
                Dim Code As String = range.Cells(i, ICo).Value2.ToString
                Code = Code.PadRight(50)
                Code = Code.Substring(0, 50)
                dgv.Rows(r).Cells("ItemCode").Value = Code.Trim

                If Not range.Cells(i, INa).Value2 Is Nothing Then
                    Dim Name As String = range.Cells(i, INa).Value2.ToString
                    Name = Name.PadRight(100)
                    Name = Name.Substring(0, 100)
                    dgv.Rows(r).Cells("ItemName").Value = Name.Trim
                Else
                    ' With no name given, the item code doubles as the item name. ItemName is
                    ' therefore never empty when ItemCode is set.
                    dgv.Rows(r).Cells("ItemName").Value = dgv.Rows(r).Cells("ItemCode").Value
                End If

                If Not range.Cells(i, Cat).Value2 Is Nothing Then
                    Dim CatName As String = range.Cells(i, Cat).Value2.ToString
                    CatName = CatName.PadRight(50)
                    CatName = CatName.Substring(0, 50)
                    dgv.Rows(r).Cells("Category").Value = CatName.Trim
                Else

                    ' The literal "<NONE>" becomes a real category name on export. GetCategoryID
                    ' looks it up, and a category with that name is created if it does not exist
                    ' yet.
                    dgv.Rows(r).Cells("Category").Value = "<NONE>"
                End If

                ' Numeric cells are stored as their text. Export turns them back into numbers with
                ' Val, which reads a leading number and gives 0 for text that does not start with
                ' one.
                If Not range.Cells(i, PRat).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("PRate").Value = range.Cells(i, PRat).Value2.ToString
                Else
                    dgv.Rows(r).Cells("PRate").Value = 0
                End If

                If Not range.Cells(i, SRat).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("SRate").Value = range.Cells(i, SRat).Value2.ToString
                Else
                    dgv.Rows(r).Cells("SRate").Value = 0
                End If

                If Not range.Cells(i, Unt).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("Unit").Value = range.Cells(i, Unt).Value2.ToString
                Else
                    dgv.Rows(r).Cells("Unit").Value = "BASIC"
                End If

                If Not range.Cells(i, Vat).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("VATPer").Value = range.Cells(i, Vat).Value2.ToString
                Else
                    dgv.Rows(r).Cells("VATPer").Value = "0"
                End If

                If Not range.Cells(i, Mnf1).Value2 Is Nothing Then
                    Dim MnfName As String = range.Cells(i, Mnf1).Value2.ToString
                    MnfName = MnfName.PadRight(50)
                    MnfName = MnfName.Substring(0, 50)
                    dgv.Rows(r).Cells("MNF").Value = MnfName.Trim
                Else
                    dgv.Rows(r).Cells("MNF").Value = "<NONE>"
                End If

                If Not range.Cells(i, SOH1).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("SOH").Value = range.Cells(i, SOH1).Value2.ToString
                Else
                    dgv.Rows(r).Cells("SOH").Value = 0
                End If

                ' A blank barcode type becomes 0. Export maps 1 to MNF, 2 to WS and anything else,
                ' including 0, to System.
                If Not range.Cells(i, BCT).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("BarcodeType").Value = range.Cells(i, BCT).Value2.ToString
                Else
                    dgv.Rows(r).Cells("BarcodeType").Value = 0
                End If

                ' Batch code has no default. An empty cell leaves the grid value unset, and export
                ' then creates no batch and does not apply the duplicate-batch skip to that item.
                If Not range.Cells(i, BCo).Value2 Is Nothing Then
                    Dim Bat As String = range.Cells(i, BCo).Value2.ToString
                    Bat = Bat.PadRight(30)
                    Bat = Bat.Substring(0, 30)
                    dgv.Rows(r).Cells("BatchCode").Value = Bat.Trim
                End If

                ' PLU number has no default. Export reads it only for WS items.
                If Not range.Cells(i, PNo).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("PLUNO").Value = range.Cells(i, PNo).Value2.ToString
                End If

                If Not range.Cells(i, COC).Value2 Is Nothing Then
                    Dim Cost As String = range.Cells(i, COC).Value2.ToString
                    Cost = Cost.PadRight(50)
                    Cost = Cost.Substring(0, 50)
                    dgv.Rows(r).Cells("CostCenter").Value = Cost.Trim
                Else
                    dgv.Rows(r).Cells("CostCenter").Value = "MAIN"
                End If

                If Not range.Cells(i, Pak).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("Pack").Value = range.Cells(i, Pak).Value2.ToString
                Else
                    dgv.Rows(r).Cells("Pack").Value = "1"
                End If

                If Not range.Cells(i, SUN).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("SalesUnit").Value = range.Cells(i, SUN).Value2.ToString
                Else
                    dgv.Rows(r).Cells("SalesUnit").Value = "BASIC"
                End If

                If Not range.Cells(i, Des).Value2 Is Nothing Then
                    dgv.Rows(r).Cells("Description").Value = range.Cells(i, Des).Value2.ToString
                End If
            Next

            pb.Visible = False
            lblStatus.Text = ""
            ' The collect and wait come before the explicit releases, so that wrappers left by the
            ' many temporary Cells and Value2 calls in the loop are finalized too.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            'cleanup


            'release com objects to fully kill excel process from running in the background
            If Runtime.InteropServices.Marshal.IsComObject(range) Then Runtime.InteropServices.Marshal.ReleaseComObject(range)
            ' Objects are released from the innermost outward: range, worksheet, workbook, then
            ' application. The workbook is closed and Excel quit before each of those two
            ' references is dropped.
            If Runtime.InteropServices.Marshal.IsComObject(xlWorkSheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkSheet)

            'close and release
            xlWorkBook.Close()
            If Runtime.InteropServices.Marshal.IsComObject(xlWorkBook) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBook)

            'quit and release
            xlApp.Quit()
            If Runtime.InteropServices.Marshal.IsComObject(xlApp) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)

        Catch ex As Exception
            ' Any failure while opening or reading is shown as a message. The grid keeps whatever
            ' rows were added before the failure.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every dgv row to the database. For each row it decides the item id, creates a batch
    ''' if one is given, looks up or creates the category, manufacturer and cost center, inserts the
    ''' item if it is new, and adds an opening stock row when stock on hand is positive. The grid is
    ''' cleared at the end.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim clsDB As New clsdbConnect
        pb.Visible = True
        pb.Value = 0
        pb.Maximum = dgv.Rows.Count
        Dim sSql As String = ""
        Dim intBreak As Integer = 0

        ' Nothing is caught inside this loop, so an exception ends the export part way through and
        ' leaves earlier rows already written.
        For i As Integer = 0 To dgv.Rows.Count - 1
            Dim ItemId As Integer = 0
            Dim ExistItem As Boolean = False

            ' Existence is tested by ItemCode. Single quotes are doubled so that a code such as
            ' O'NEIL stays inside the SQL literal.
            If clsDB.isExist("SELECT [ItemCode] FROM [tblItemMaster] WHERE [ItemCode] ='" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "'") Then
                ItemId = clsDB.GetItemID(dgv.Rows(i).Cells("ItemCode").Value)
                ExistItem = True
            Else
                ' For a new item the id comes from GetMaxID on tblItemMaster. The same ItemId is
                ' later written into the batch and stock rows, so it is fixed before either of
                ' those is built.
                ItemId = clsDB.GetMaxID("[ItemID]", "[tblItemMaster]")
                ExistItem = False
            End If
            Dim Batch As String = dgv.Rows(i).Cells("BatchCode").Value
            Dim BatchType As String = "System"
            ' Val on the grid value maps barcode types: 1 gives MNF, 2 gives WS, and any other
            ' value keeps System. For example, a cell holding "2" yields WS.
            If Val(dgv.Rows(i).Cells("BarcodeType").Value) = 1 Then BatchType = "MNF"
            If Val(dgv.Rows(i).Cells("BarcodeType").Value) = 2 Then BatchType = "WS"
            Dim SkipItem As Boolean = False
            ' The batch step runs before the item insert. A batch row can therefore exist for an
            ' item that is then skipped below.
            If Not Batch = "" Then
                Dim BatchId As Integer = clsDB.GetBatchID(dgv.Rows(i).Cells("BatchCode").Value)
                ' A batch id of 0 means the code was not found, so a new batch row is inserted. It
                ' takes PRate as both purchase and cost rate, 0 as MRP, and 'True' as Active,
                ' which comes from concatenating the Boolean True.
                If BatchId = 0 Then
                    BatchId = clsDB.GetMaxID("BatchId", "tblBatch")
                    sSql = "INSERT INTO [tblBatch] ([BatchId],[BatchType],[AN],[BatchCode],[ItemID],[PRate],[CRate],[SRate],[MRP],[Active],[ItemCode],[ItemName],[Rack]) VALUES (" & BatchId & ",'" & BatchType & "',0,'" & Replace(Batch, "'", "''") & "'," & ItemId & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & ",0,'" & True & "','" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "','" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "','0')"
                    clsDB.ExecuteQuery(sSql)
                Else
                    ' A batch code that already exists skips the whole item. No category,
                    ' manufacturer, cost center, item or stock row is written for that grid row.
                    MsgBox("Batchcode already Exist,skip this item")
                    SkipItem = True
                End If
            End If

            If Not SkipItem = True Then
                ' Category, manufacturer and cost center each follow the same get-or-create
                ' pattern. A lookup result of 0 means the name is absent, and a new row is
                ' inserted under an id from GetMaxID. Later rows with the same name then find the
                ' row created here.
                Dim CatId As Integer = clsDB.GetCategoryID(dgv.Rows(i).Cells("Category").Value)
                If CatId = 0 Then
                    CatId = clsDB.GetMaxID("[CategoryID]", "[tblCategories]")
                    ' New categories are created at the top level, with ParentID 0, parent
                    ' "<PARENT>" and level 0.
                    sSql = "INSERT INTO [tblCategories] ([CategoryID],[Category],[Description],[Active],[ParentID],[Parent],[lvl]) VALUES(" & CatId & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "''") & "','','" & True & "'," & 0 & ",'<PARENT>',0)"
                    clsDB.ExecuteQuery(sSql)
                End If

                Dim MnfId As Integer = clsDB.GetMnfID(dgv.Rows(i).Cells("MNF").Value)
                If MnfId = 0 Then
                    MnfId = clsDB.GetMaxID("[MnfId]", "[tblMnf]")
                    sSql = "INSERT INTO [tblMnf]([MnfId],[Mnf],[Description],[Active]) VALUES(" & MnfId & ",'" & Replace(dgv.Rows(i).Cells("MNF").Value, "'", "''") & "','','" & True & "')"
                    clsDB.ExecuteQuery(sSql)
                End If

                Dim CCId As Integer = clsDB.GetCCID(dgv.Rows(i).Cells("CostCenter").Value)
                If CCId = 0 Then
                    CCId = clsDB.GetMaxID("[CostCenterId]", "[tblCostCenter]")
                    sSql = "INSERT INTO [tblCostCenter] ([CostCenterId],[CostCenter],[Description],[Active]) VALUES (" & CCId & ",'" & Replace(dgv.Rows(i).Cells("CostCenter").Value, "'", "''") & "','','" & True & "')"
                    clsDB.ExecuteQuery(sSql)
                End If

                ' Only MNF and WS items carry their batch code into the item master. System items
                ' store an empty batch code.
                Dim ItemBatchCode As String = ""
                If Not BatchType = "System" Then
                    ItemBatchCode = dgv.Rows(i).Cells("BatchCode").Value
                End If

                Dim PLUNo As String = ""
                ' The PLU number is kept only for WS items. For other types an empty string is
                ' written, whatever the grid holds.
                If BatchType = "WS" Then
                    PLUNo = dgv.Rows(i).Cells("PLUNO").Value
                End If

                ' CRate and PRate both take PRate, and PVAT and VAT both take the VAT percent.
                ' Pack goes into CRatio, and text columns that may hold non-ASCII text use N''
                ' literals. For example, PRate 12.5 and VAT 5 write 12.5 to both rate columns and
                ' 5 to both VAT columns.
                sSql = "INSERT INTO [tblItemMaster] ([ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[Description],[MRP],[SRate],[CRate],[PRate],[PVAT],[VAT],[ItemType],[RawMaterial],[ROL],[Rack],[Unit],[MnfID],[Mnf],[BarCodeType],[BatchCode],[PLUNo],[SIncl],[PIncl],[Active],[Expiry],[SaleUnit],[CRatio],[SRate1],[MRP1],[blnSU]) VALUES(" & ItemId & ",N'" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "',N'" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "'," & CatId & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "''") & "',N'" & Replace(dgv.Rows(i).Cells("Description").Value, "'", "''") & "',0," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("VATPer").Value) & "," & Val(dgv.Rows(i).Cells("VATPer").Value) & ",'STOCK ITEM'" & ",'False',0,'0','" & Replace(dgv.Rows(i).Cells("Unit").Value, "'", "''") & "'," & MnfId & ",'" & Replace(dgv.Rows(i).Cells("MNF").Value, "'", "''") & "','" & BatchType & "','" & Replace(ItemBatchCode, "'", "''") & "','" & Replace(PLUNo, "'", "''") & "','True','False','True','False','" & Replace(dgv.Rows(i).Cells("SalesUnit").Value, "'", "''") & "'," & Val(dgv.Rows(i).Cells("Pack").Value) & ",0,0,'False')"
                ' Existing items are not inserted again and not updated. Their opening stock below
                ' still uses the looked-up ItemId.
                If ExistItem = False Then
                    clsDB.Execute(sSql)
                End If


                ' Stock is written only for a positive quantity. Zero, negative or non-numeric SOH
                ' adds no stock row.
                If Val(dgv.Rows(i).Cells("SOH").Value) > 0 Then ' update stock

                    Dim StockId As Integer = clsDB.GetMaxID("[StockHisId]", "[tblStockHistory]")
                    ' The row is dated with dtpDate at midnight, in the "s" format
                    ' (yyyy-MM-ddTHH:mm:ss). RefId and ItemID both get ItemId, and BatchId is 0.
                    ' PValue is SOH times PRate, so SOH 10 at PRate 2.5 gives 25.
                    sSql = "INSERT INTO [tblStockHistory]([StockHisId],[ParentVoucher],[VchType],[VchDate],[RefId],[ItemID],[BatchId],[BatchType],[BatchCode],[QtyIN],[QtyOut],[FreeQtyIn],[FreeQtyOut],[PRate],[SRate],[CRate],[MRP],[CostCenterId],[VchTypeID],[PValue]) " & _
                    " VALUES (" & StockId & ",'Opening','Opening','" & dtpDate.Value.Date.ToString("s") & "'," & ItemId & "," & ItemId & ",0,'" & BatchType & "','" & Replace(dgv.Rows(i).Cells("BatchCode").Value, "'", "''") & "'," + _
                                            "" & Val(dgv.Rows(i).Cells("SOH").Value) & "" + _
                                            ",0" + _
                                            ",0,0," + _
                                            "" & Val(dgv.Rows(i).Cells("PRate").Value) & "," + _
                                            "" & Val(dgv.Rows(i).Cells("SRate").Value) & "," + _
                                            "" & Val(dgv.Rows(i).Cells("PRate").Value) & "," + _
                                            "0," + _
                                            "" & CCId & ",0" + _
                                            "," & Val(dgv.Rows(i).Cells("SOH").Value) * Val(dgv.Rows(i).Cells("PRate").Value) & ")"

                    clsDB.ExecuteQuery(sSql)

                End If
            End If
            pb.Value = pb.Value + 1
            intBreak = intBreak + 1
            ' Unlike the load loop, this counter yields exactly every 20 grid rows.
            If intBreak = 20 Then
                intBreak = 0
                Application.DoEvents()
            End If
        Next

        pb.Visible = False
        MsgBox("Migration Completed")

        ' Clearing the grid after a full pass prevents a second click from exporting the same rows
        ' again.
        dgv.Rows.Clear()

    End Sub

    Private Sub btnLoad1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad1.Click
        getExcelFile1()
    End Sub

    ''' <summary>
    ''' Loads sheet 2 into dgv1 for ledgers. Rows with a blank ledger name are skipped, and the
    ''' combo boxes can override the sheet's account group and Dr/Cr type for every row.
    ''' </summary>
    Sub getExcelFile1()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If

        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim row As Integer
        Dim col As Integer

        Dim range As Excel.Range

        xlApp = New Excel.Application
        xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
        xlWorkSheet = xlWorkBook.Sheets(2)

        range = xlWorkSheet.UsedRange

        row = range.Rows.Count
        col = range.Columns.Count

        pb.Maximum = row
        pb.Value = 0
        pb.Visible = True

        dgv1.Rows.Clear()

        For i As Integer = 2 To row
            pb.Value = pb.Value + 1
            ' Only rows with a ledger name produce grid rows. As on sheet 1, SlNo1 keeps the sheet
            ' row numbering.
            If Not range.Cells(i, LNa).Value2 Is Nothing Then
                Dim r As Integer = dgv1.Rows.Add()
                dgv1.Rows(r).Cells("SlNo1").Value = i - 1

                Dim Name As String = range.Cells(i, LNa).Value2.ToString
                Name = Name.PadRight(50)
                Name = Name.Substring(0, 50)
                dgv1.Rows(r).Cells("LedgerName").Value = Name.Trim

                If Not range.Cells(i, ANa).Value2 Is Nothing Then
                    Dim AliasNa As String = range.Cells(i, ANa).Value2.ToString
                    AliasNa = AliasNa.PadRight(100)
                    AliasNa = AliasNa.Substring(0, 100)
                    dgv1.Rows(r).Cells("AliasName").Value = AliasNa.Trim
                Else
                    dgv1.Rows(r).Cells("AliasName").Value = dgv1.Rows(r).Cells("LedgerName").Value
                End If
                ' "<NA>" in the combo means the sheet column decides. Any other selection forces
                ' that group onto every row. With "<NA>" and a blank cell, AccountGroup is left
                ' unset.
                If cboAccountGroup.Text = "<NA>" Then
                    If Not range.Cells(i, AGr).Value2 Is Nothing Then
                        Dim AGro As String = range.Cells(i, AGr).Value2.ToString
                        AGro = AGro.PadRight(50)
                        AGro = AGro.Substring(0, 50)
                        dgv1.Rows(r).Cells("AccountGroup").Value = AGro.Trim
                    End If
                Else
                    dgv1.Rows(r).Cells("AccountGroup").Value = cboAccountGroup.Text
                End If
                ' The Dr/Cr type follows the same override rule, but a blank cell falls back to
                ' "Cr".
                If cboDrCr.Text = "<NA>" Then
                    If Not range.Cells(i, Tpe).Value2 Is Nothing Then
                        dgv1.Rows(r).Cells("Type").Value = range.Cells(i, Tpe).Value2.ToString
                    Else
                        dgv1.Rows(r).Cells("Type").Value = "Cr"
                    End If

                Else
                    dgv1.Rows(r).Cells("Type").Value = cboDrCr.Text
                End If
                If Not range.Cells(i, OPB).Value2 Is Nothing Then
                    dgv1.Rows(r).Cells("OpBalance").Value = range.Cells(i, OPB).Value2.ToString
                Else
                    dgv1.Rows(r).Cells("OpBalance").Value = 0
                End If
                ' Tax number, phone and mobile are cut to 20 characters, address to 200 and e-mail
                ' to 30, using the same pad-then-cut idiom as the item sheet.
                If Not range.Cells(i, TRN).Value2 Is Nothing Then
                    Dim TaxRegNo As String = range.Cells(i, TRN).Value2.ToString
                    TaxRegNo = TaxRegNo.PadRight(20)
                    TaxRegNo = TaxRegNo.Substring(0, 20)
                    dgv1.Rows(r).Cells("TaxRegNo").Value = TaxRegNo.Trim
                End If
                If Not range.Cells(i, Adr).Value2 Is Nothing Then
                    Dim Add As String = range.Cells(i, Adr).Value2.ToString
                    Add = Add.PadRight(200)
                    Add = Add.Substring(0, 200)
                    dgv1.Rows(r).Cells("Address").Value = Add.Trim
                End If
                If Not range.Cells(i, Mob).Value2 Is Nothing Then
                    Dim Mobile As String = range.Cells(i, Mob).Value2.ToString
                    Mobile = Mobile.PadRight(20)
                    Mobile = Mobile.Substring(0, 20)
                    dgv1.Rows(r).Cells("MobileNo").Value = Mobile.Trim
                End If
                If Not range.Cells(i, PhN).Value2 Is Nothing Then
                    Dim PhNo As String = range.Cells(i, PhN).Value2.ToString
                    PhNo = PhNo.PadRight(20)
                    PhNo = PhNo.Substring(0, 20)
                    dgv1.Rows(r).Cells("PhoneNo").Value = PhNo.Trim
                End If
                If Not range.Cells(i, EId).Value2 Is Nothing Then
                    Dim Mail As String = range.Cells(i, EId).Value2.ToString
                    Mail = Mail.PadRight(30)
                    Mail = Mail.Substring(0, 30)
                    dgv1.Rows(r).Cells("EmailId").Value = Mail.Trim
                End If
            End If
        Next

        ' The release sequence matches getExcelFile. Here the read sits outside any Try, so an
        ' exception skips it.
        pb.Visible = False
        GC.Collect()
        GC.WaitForPendingFinalizers()
        'cleanup

        'release com objects to fully kill excel process from running in the background
        If Runtime.InteropServices.Marshal.IsComObject(range) Then Runtime.InteropServices.Marshal.ReleaseComObject(range)
        If Runtime.InteropServices.Marshal.IsComObject(xlWorkSheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkSheet)

        'close and release
        xlWorkBook.Close()
        If Runtime.InteropServices.Marshal.IsComObject(xlWorkBook) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBook)

        'quit and release
        xlApp.Quit()
        If Runtime.InteropServices.Marshal.IsComObject(xlApp) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
    End Sub

    ''' <summary>
    ''' Writes each dgv1 row into tblLedger. Rows whose account group is not found or whose type is
    ''' not Dr or Cr are skipped silently, and rows with a positive opening balance also get their
    ''' opening vouchers through VoucherInsert.
    ''' </summary>
    Private Sub btnExport1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport1.Click
        Try

            Dim clsDB As New clsdbConnect
            pb.Visible = True
            pb.Value = 0
            pb.Maximum = dgv1.Rows.Count

            For i As Integer = 0 To dgv1.Rows.Count - 1
                ' The ledger id is fetched at the start of every row, before any validity check. A
                ' skipped row therefore consumes no database row, and the next row asks again.
                Dim LedgerId As Integer = clsDB.GetMaxID("[LedgerID]", "[tblLedger]")
                Dim AccountGroupId As Integer = clsDB.GetAccountGroupID(dgv1.Rows(i).Cells("AccountGroup").Value)
                ' A group id of 0 means the named account group does not exist. The empty branch
                ' skips the row without a message.
                If AccountGroupId = 0 Then
                Else

                    Dim LType As String = dgv1.Rows(i).Cells("Type").Value
                    Dim ValidType As Boolean = False
                    Dim Type As String = "Cr"
                    ' The type is matched without regard to case and written in its canonical
                    ' form. "dr" becomes "Dr" and "CR" becomes "Cr"; a value such as "Debit" sets
                    ' neither flag, so the row is skipped.
                    If LType.ToUpper = "DR" Then
                        ValidType = True

                        Type = "Dr"
                    End If
                    If LType.ToUpper = "CR" Then
                        ValidType = True

                        Type = "Cr"
                    End If
                    If ValidType = True Then

                        ' Ledger and alias names are upper-cased before they are stored. Credit
                        ' limit, credit days and discount are 0, and the area, price list and
                        ' location columns take fixed defaults.
                        Dim sSql As String = "INSERT INTO [tblLedger]([LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance]," & _
                           "[CreditLimit],[CreditDays],[DiscountPer],[Address],[PhoneNo],[MobileNo],[EmailId],[TaxRegNo],[AreaID],[Area],[Description],[Active]," & _
                       "[Country],[State],[PriceListId],[PriceList],[Points],[CS]) " & _
                       "VALUES (" & LedgerId & ",'" & Replace(dgv1.Rows(i).Cells("LedgerName").Value.ToString.ToUpper, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("AliasName").Value.ToString.ToUpper, "'", "''") & "'," & AccountGroupId & ",'" & Replace(dgv1.Rows(i).Cells("AccountGroup").Value, "'", "''") & "','" & Type & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & _
                           ",0,0,0" & ",'" & Replace(dgv1.Rows(i).Cells("Address").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("PhoneNo").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("MobileNo").Value, "'", "''") & "'" & _
                           ",'" & Replace(dgv1.Rows(i).Cells("EmailId").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("TaxRegNo").Value, "'", "''") & "',1,'<NONE>','','True','India','Kerala - 32',0,'<NONE>',0,'False')"

                        ' Vouchers are written only when the ledger insert reports success. A
                        ' failed insert then does not leave accounting rows pointing at a missing
                        ' ledger.
                        If clsDB.Execute(sSql) Then
                            ' Only a positive opening balance creates vouchers. A zero or negative
                            ' value stays on the ledger row alone.
                            If Val(dgv1.Rows(i).Cells("OpBalance").Value) > 0 Then
                                VoucherInsert(LedgerId, dgv1.Rows(i).Cells("LedgerName").Value, Type, Val(dgv1.Rows(i).Cells("OpBalance").Value))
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
    ''' Records a ledger's opening balance as two tblAccounts rows that mirror each other between
    ''' this ledger and the ledger named OPENING BALANCE. Both rows carry the ledger id as VchId and
    ''' use dtpDate as their date.
    ''' </summary>
    Function VoucherInsert(ID As Integer, Ledger As String, DrCr As String, OpBalance As Double) As Boolean
        Dim clsDB As New clsdbConnect
        Dim sSql As String
        Dim OpId As Integer

        Dim ParticularsD As String = "Opening Balance"
        Dim ParticularsC As String = "To " & Ledger
        Dim DrAmoutH As String = "[AmountD]"
        Dim CrAmoutH As String = "[AmountC]"
        ' The counterpart ledger is found by its exact name. The same OpId appears as debit ledger
        ' in the first row and as credit ledger in the second.
        OpId = clsDB.GetID("SELECT [LedgerID] FROM [tblLedger] WHERE [LedgerName]='OPENING BALANCE'")

        ' For Cr the first row fills AmountD and the second AmountC. Any other type, which here
        ' can only be Dr, swaps the two, so a Dr balance of 500 puts 500 in AmountC first and then
        ' in AmountD.
        If DrCr.ToUpper = "CR" Then
        Else
            DrAmoutH = "[AmountC]"
            CrAmoutH = "[AmountD]"
        End If
        Dim AcountId As Integer = clsDB.GetMaxID("[AccountID]", "[tblAccounts]")
        ' The first row names this ledger in Particulars as "To" plus the ledger name, and the
        ' ledger name also goes into Particulars1.
        sSql = "INSERT INTO [tblAccounts] ([AccountID],[VchNo],[TrType],[ParentVoucher],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & DrAmoutH & ",[VchId],[Set],[CostCenterId]) VALUES(" & AcountId & ",'','OpeningBalance','OpeningBalance','" & dtpDate.Value.Date.ToString("s") & "'," & OpId & ",'Dr'," & ID & ",'" & Replace(ParticularsC, "'", "''") & "','" & Replace(Ledger, "'", "''") & "'," & OpBalance & "," & ID & ",0,1)"
        ' The function returns True when either insert's ExecuteQuery gives 0, and otherwise keeps
        ' the default False.
        If clsDB.ExecuteQuery(sSql) = 0 Then
            VoucherInsert = True
        End If

        ' The id is fetched again after the first insert, so the second row gets its own
        ' AccountID.
        AcountId = clsDB.GetMaxID("[AccountID]", "[tblAccounts]")
        sSql = "INSERT INTO [tblAccounts] ([AccountID],[VchNo],[TrType],[ParentVoucher],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & CrAmoutH & ",[VchId],[Set],[CostCenterId]) VALUES(" & AcountId & ",'','OpeningBalance','OpeningBalance','" & dtpDate.Value.Date.ToString("s") & "'," & ID & ",'Cr'," & OpId & ",'" & ParticularsD & "','" & Replace(Ledger, "'", "''") & "'," & OpBalance & "," & ID & ",0,1)"
        If clsDB.ExecuteQuery(sSql) = 0 Then
            VoucherInsert = True
        End If
    End Function

    ''' <summary>
    ''' Sets every combo to its first entry and then lists company codes from the setup database.
    ''' Setting cboCompany to index 0 raises SelectedIndexChanged, which loads that company's
    ''' details.
    ''' </summary>
    Private Sub DataMigration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cboAccountGroup.SelectedIndex = 0
        cboDrCr.SelectedIndex = 0
        cboBaseGroup.SelectedIndex = 0

        Try
            Dim connDB As New clsServerConnect
            Dim sSql As String = "SELECT [CompanyCode],[CompanyName] FROM [TPVSETUP].[dbo].[tblCompany] ORDER BY [CompanyID]"

            Dim dt_Company As DataTable = connDB.GetDataTable(sSql)
            For Each dr As DataRow In dt_Company.Rows
                cboCompany.Items.Add(dr("CompanyCode").ToString)
            Next
            ' With no companies in the table, setting index 0 throws. The catch below reports that
            ' and ends the load handler.
            cboCompany.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub btnLoad2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad2.Click
        getExcelFile2()
    End Sub
    ''' <summary>
    ''' Loads sheet 3 into dgv2: column 1 holds the group name and column 2 the base group. The base
    ''' group comes from the sheet only when cboBaseGroup is "&lt;NA&gt;".
    ''' </summary>
    Sub getExcelFile2()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If

        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim row As Integer
        Dim col As Integer

        Dim range As Excel.Range

        xlApp = New Excel.Application
        xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
        xlWorkSheet = xlWorkBook.Sheets(3)

        range = xlWorkSheet.UsedRange

        row = range.Rows.Count
        col = range.Columns.Count

        pb.Maximum = row
        pb.Value = 0
        pb.Visible = True

        dgv2.Rows.Clear()

        For i As Integer = 2 To row
            pb.Value = pb.Value + 1
            If Not range.Cells(i, 1).Value2 Is Nothing Then
                Dim r As Integer = dgv2.Rows.Add()
                dgv2.Rows(r).Cells("SlNo2").Value = i - 1

                Dim Name As String = range.Cells(i, 1).Value2.ToString
                Name = Name.PadRight(50)
                Name = Name.Substring(0, 50)
                dgv2.Rows(r).Cells("AccountGroup1").Value = Name.Trim
                If cboBaseGroup.Text = "<NA>" Then
                    If Not range.Cells(i, 2).Value2 Is Nothing Then
                        dgv2.Rows(r).Cells("BaseGroup").Value = range.Cells(i, 2).Value2.ToString
                    Else
                        ' In this branch the combo text is "<NA>", so a blank sheet cell stores
                        ' "<NA>". btnExport2_Click skips rows with that value, which drops the row
                        ' on export.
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
        'cleanup

        'release com objects to fully kill excel process from running in the background
        If Runtime.InteropServices.Marshal.IsComObject(range) Then Runtime.InteropServices.Marshal.ReleaseComObject(range)
        If Runtime.InteropServices.Marshal.IsComObject(xlWorkSheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkSheet)

        'close and release
        xlWorkBook.Close()
        If Runtime.InteropServices.Marshal.IsComObject(xlWorkBook) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlWorkBook)

        'quit and release
        xlApp.Quit()
        If Runtime.InteropServices.Marshal.IsComObject(xlApp) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
    End Sub

    ''' <summary>
    ''' Inserts each dgv2 row as an account group. Rows whose base group is "&lt;NA&gt;" or empty
    ''' are skipped.
    ''' </summary>
    Private Sub btnExport2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport2.Click
        Try
            Dim clsDB As New clsdbConnect
            pb.Visible = True
            pb.Value = 0
            pb.Maximum = dgv2.Rows.Count

            For i As Integer = 0 To dgv2.Rows.Count - 1
                Dim BaseGroup As String = dgv2.Rows(i).Cells("BaseGroup").Value
                If Not BaseGroup = "<NA>" Then
                    If Not BaseGroup = "" Then
                        Dim AccountGroupId As Integer = clsDB.GetMaxID("AccountGroupID", "tblAccountGroup")
                        ' New group ids never fall at or below 100. A GetMaxID result of 7 becomes
                        ' 101, while 150 is kept as it is.
                        If AccountGroupId <= 100 Then AccountGroupId = 101

                        ' Each row is inserted with no check for an existing group name, and
                        ' Active is set to 'True'.
                        Dim sSql As String = "INSERT INTO [tblAccountGroup] ([AccountGroupID],[AccountGroup],[BaseGroup],[Active])  VALUES(" & AccountGroupId & ",'" & Replace(dgv2.Rows(i).Cells("AccountGroup1").Value, "'", "''") & "','" & Replace(dgv2.Rows(i).Cells("BaseGroup").Value, "'", "''") & "','True')"
                        clsDB.Execute(sSql)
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

    ''' <summary>
    ''' Sets txtPath only when the dialog is confirmed. Cancelling keeps the earlier path, which all
    ''' three load routines read.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim openFileDialog1 As New OpenFileDialog()

        ' The filter offers both the older .xls and the newer .xlsx workbook formats under one
        ' entry.
        openFileDialog1.Filter = "XL Files|*.xls;*.xlsx"
        openFileDialog1.Title = "Select a XL File"

        If (openFileDialog1.ShowDialog() = DialogResult.OK) Then
            txtPath.Text = openFileDialog1.FileName
        End If

    End Sub

    ''' <summary>
    ''' Reads the chosen company's master record from its own database. It updates the window title,
    ''' sets dtpDate to the financial year start and sets DatabaseName.
    ''' </summary>
    Private Sub cboCompany_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCompany.SelectedIndexChanged
        Dim connDB As New clsServerConnect
        ' The database name is "TPV" followed by the company code. Doubling "]" keeps a code
        ' containing that character inside the bracketed identifier.
        Dim sSql As String = "SELECT [CompanyId],[CompanyCode],[CompanyName],[FyStartDate],[FyEndDate],[BatchCode]  FROM [TPV" & Replace(cboCompany.Text, "]", "]]") & "].[dbo].[tblCompanyMaster]"
        Dim dt_Company As New DataTable
        dt_Company = connDB.GetDataTable(sSql)
        Dim CompanyName As String = "DEMO COMPANY"
        Dim FyStartDate As Date = Now
        Dim FyEndDate As Date = Now
        ' If several rows come back, the last one wins. If none come back, the title shows the
        ' default company name and today's date for both ends of the year.
        For Each dr As DataRow In dt_Company.Rows
            CompanyName = dr("CompanyName")
            FyStartDate = dr("FyStartDate")
            FyEndDate = dr("FyEndDate")
        Next
        Me.Text = "DMT (PREMIUM VAT) [" & CompanyName & "] From [" & FyStartDate.ToString("dd-MMM-yyyy") & "] To [" & FyEndDate.ToString("dd-MMM-yyyy") & "]"
        ' dtpDate dates the opening stock and opening balance rows, so by default they land on the
        ' first day of the financial year.
        dtpDate.Value = FyStartDate
        DatabaseName = "TPV" & cboCompany.Text
    End Sub

    ''' <summary>
    ''' Overwrites VATPer on every item row with one value. An empty box is first set to "0", so all
    ''' rows get 0 rather than a blank.
    ''' </summary>
    Private Sub btnUpdateAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateAll.Click
        If txtVAT.Text.Trim = "" Then txtVAT.Text = "0"
        For i As Integer = 0 To dgv.Rows.Count - 1 Step 1
            dgv.Rows(i).Cells("VATPer").Value = Val(txtVAT.Text)
        Next
    End Sub

    ''' <summary>
    ''' Copies the numeric up-down value into every row's barcode type. On export, 1 then means MNF,
    ''' 2 means WS and other values mean System.
    ''' </summary>
    Private Sub btnBTUpdateAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBTUpdateAll.Click
        For i As Integer = 0 To dgv.Rows.Count - 1 Step 1
            dgv.Rows(i).Cells("BarcodeType").Value = nudBT.Value
        Next
    End Sub

    Private Sub txtVAT_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtVAT.KeyPress
        ' A key is accepted only if the current text with that key appended is still numeric, or
        ' if it is backspace (code 8). For example, "12" followed by "5" passes, while "12"
        ' followed by "a" is blocked. The test always appends at the end, whatever the caret
        ' position.
        If Not (IsNumeric(txtVAT.Text & e.KeyChar) Or Asc(e.KeyChar) = 8) Then e.Handled = True
    End Sub

End Class
