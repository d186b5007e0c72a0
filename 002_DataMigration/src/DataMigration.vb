Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel

Public Class DataMigration

#Region "Defined Variables"
    ''' <summary>
    ''' Column numbers, counted from 1, for the item fields on the first worksheet; getExcelFile
    ''' reads each field with xlRange.Cells(row, constant), so reordering the spreadsheet columns
    ''' means changing only these values.
    ''' </summary>
    Public Const ICo = 1
    Public Const INa = 2
    Public Const Cat = 3
    Public Const PRat = 4
    Public Const SRat = 5
    Public Const MRP1 = 6
    Public Const Unt = 7
    Public Const HSN = 8
    Public Const GPer = 9
    Public Const Ces = 10
    Public Const Mnf1 = 11
    Public Const SOH1 = 12
    Public Const BCT = 13
    Public Const BCo = 14
    Public Const PNo = 15
    Public Const COC = 16
    Public Const Sze = 17
    Public Const Pak = 18
    Public Const SUN = 19

    ''' <summary>
    ''' Column numbers, counted from 1, for the ledger fields on the second worksheet, read by
    ''' getExcelFile1; they reuse the values 1 to 13 because they index a different sheet from the
    ''' item constants above.
    ''' </summary>
    Public Const LNa = 1
    Public Const ANa = 2
    Public Const AGr = 3
    Public Const Tpe = 4
    Public Const OPB = 5
    Public Const Sta = 6
    Public Const TRN = 7
    Public Const Adr = 8
    Public Const Mob = 9
    Public Const PhN = 10
    Public Const EId = 11
    Public Const LCC = 12
    Public Const Are = 13
#End Region

    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        getExcelFile()
    End Sub

    ''' <summary>
    ''' Reads the first worksheet of the file in txtPath into dgv, one grid row per sheet row that
    ''' has an item code, cutting text fields to fixed lengths and filling defaults for empty cells;
    ''' btnExport_Click later writes the grid contents to the database, so the grid is the only
    ''' hand-off between the two steps.
    ''' </summary>
    Public Sub getExcelFile()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Try
            Dim x As Integer = 0
            Dim xlApp As New Excel.Application
            Dim xlWorkBook As Excel.Workbook
            ' A new Excel instance is started for every load, so each one has to be closed and
            ' released at the end of the method for the process to exit.
            xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
            Dim xlWorkSheet As Excel.Worksheet = xlWorkBook.Sheets(1)
            ' UsedRange covers only the block of cells that holds data, so rw is the last used row
            ' and the header row counts in it; the variable cl is computed but not read
            ' afterwards.
            Dim xlRange As Excel.Range = xlWorkSheet.UsedRange
            Dim rw As Integer = xlRange.Rows.Count
            Dim cl As Integer = xlRange.Columns.Count
            ' The bar maximum is rw but the loop below steps only rw - 1 times, because it starts
            ' at row 2, so the bar stops one step short of full before it is hidden.
            pb.Maximum = rw
            pb.Value = 0
            lblStatus.Text = ""
            pb.Visible = True
            dgv.Rows.Clear()
            ' Row 1 is the header, so reading starts at row 2.
            For i As Integer = 2 To rw
                x = x + 1
                ' x goes 1, 2, ... 21; on the 21st row it resets and DoEvents lets the form
                ' repaint and stay responsive during a long read.
                If (x > 20) Then
                    x = 0
                    Application.DoEvents()
                End If
                pb.Value = pb.Value + 1
                lblStatus.Text = i.ToString & "/" & rw.ToString
                ' A row with an empty item-code cell is skipped entirely, yet the serial below
                ' still comes from the sheet row, so skipped rows leave gaps in SlNo.
                If xlRange.Cells(i, ICo).Value2 IsNot Nothing Then
                    Dim r As Integer = dgv.Rows.Add()
                    ' Sheet row i becomes serial i - 1, so sheet row 2 is serial 1.
                    dgv.Rows(r).Cells("SlNo").Value = i - 1
                    Dim st1 As String = xlRange.Cells(i, ICo).Value2.ToString
                    ' PadRight then Substring caps the text at 50 characters without throwing on
                    ' shorter input, and Trim removes the padding again: "ABC" comes back as
                    ' "ABC", while a 60-character code keeps only its first 50.
                    st1 = st1.PadRight(50)
                    st1 = st1.Substring(0, 50)
                    dgv.Rows(r).Cells("ItemCode").Value = st1.Trim

                    If xlRange.Cells(i, INa).Value2 IsNot Nothing Then
                        Dim st2 As String = xlRange.Cells(i, INa).Value2.ToString
                        st2 = st2.PadRight(100)
                        st2 = st2.Substring(0, 100)
                        dgv.Rows(r).Cells("ItemName").Value = st2.Trim
                    Else
                        ' With no name given, the item code doubles as the name so the name field
                        ' is never empty.
                        dgv.Rows(r).Cells("ItemName").Value = dgv.Rows(r).Cells("ItemCode").Value
                    End If
                    If xlRange.Cells(i, Cat).Value2 IsNot Nothing Then
                        Dim st3 As String = xlRange.Cells(i, Cat).Value2.ToString
                        st3 = st3.PadRight(50)
                        st3 = st3.Substring(0, 50)
                        dgv.Rows(r).Cells("Category").Value = st3.Trim
                    Else
                        ' The marker text "<NONE>" tells btnExport_Click to use category ID 1
                        ' instead of looking a category up or creating one; "<NONE>" is used the
                        ' same way for HSN and manufacturer.
                        dgv.Rows(r).Cells("Category").Value = "<NONE>"
                    End If
                    If xlRange.Cells(i, PRat).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("PRate").Value = xlRange.Cells(i, PRat).Value2.ToString
                    Else
                        ' Numeric fields default to 0 when empty; on export they pass through Val,
                        ' which also gives 0 for any text that does not start with a number.
                        dgv.Rows(r).Cells("PRate").Value = 0
                    End If
                    If xlRange.Cells(i, SRat).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("SRate").Value = xlRange.Cells(i, SRat).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("SRate").Value = 0
                    End If
                    If xlRange.Cells(i, MRP1).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("MRP").Value = xlRange.Cells(i, MRP1).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("MRP").Value = 0
                    End If
                    If xlRange.Cells(i, Unt).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("Unit").Value = xlRange.Cells(i, Unt).Value2.ToString
                    Else
                        ' "BASIC" is the default unit; Unit and SaleUnit are copied as text
                        ' without any length cap.
                        dgv.Rows(r).Cells("Unit").Value = "BASIC"
                    End If
                    If xlRange.Cells(i, HSN).Value2 IsNot Nothing Then
                        Dim st8 As String = xlRange.Cells(i, HSN).Value2.ToString
                        st8 = st8.PadRight(10)
                        st8 = st8.Substring(0, 10)
                        dgv.Rows(r).Cells("HSNCode").Value = st8.Trim
                    Else
                        dgv.Rows(r).Cells("HSNCode").Value = "<NONE>"
                    End If
                    If xlRange.Cells(i, GPer).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("GST").Value = xlRange.Cells(i, GPer).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("GST").Value = "0"
                    End If
                    If xlRange.Cells(i, Ces).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("Cess").Value = xlRange.Cells(i, Ces).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("Cess").Value = "0"
                    End If
                    If xlRange.Cells(i, Mnf1).Value2 IsNot Nothing Then
                        Dim st11 As String = xlRange.Cells(i, Mnf1).Value2.ToString
                        st11 = st11.PadRight(50)
                        st11 = st11.Substring(0, 50)
                        dgv.Rows(r).Cells("MNF").Value = st11.Trim
                    Else
                        dgv.Rows(r).Cells("MNF").Value = "<NONE>"
                    End If
                    If xlRange.Cells(i, SOH1).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("SOH").Value = xlRange.Cells(i, SOH1).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("SOH").Value = 0
                    End If
                    If xlRange.Cells(i, BCT).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("BarcodeType").Value = xlRange.Cells(i, BCT).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("BarcodeType").Value = 0
                    End If
                    ' The BatchCode cell is left unset when the sheet cell is empty; on export VB
                    ' string comparison treats that unset value as equal to "", so no batch
                    ' handling happens for the row.
                    If xlRange.Cells(i, BCo).Value2 IsNot Nothing Then
                        Dim st14 As String = xlRange.Cells(i, BCo).Value2.ToString
                        st14 = st14.PadRight(30)
                        st14 = st14.Substring(0, 30)
                        dgv.Rows(r).Cells("BatchCode").Value = st14.Trim
                    End If
                    ' PLUNO is likewise left unset when empty, and the export reads it only for
                    ' barcode type 2.
                    If xlRange.Cells(i, PNo).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("PLUNO").Value = xlRange.Cells(i, PNo).Value2.ToString
                    End If


                    If xlRange.Cells(i, COC).Value2 IsNot Nothing Then
                        Dim st16 As String = xlRange.Cells(i, COC).Value2.ToString
                        st16 = st16.PadRight(50)
                        st16 = st16.Substring(0, 50)
                        dgv.Rows(r).Cells("CostCenter").Value = st16.Trim
                    Else
                        ' "MAIN" is the marker for cost center ID 1 on export, so an empty
                        ' cost-center cell is never looked up.
                        dgv.Rows(r).Cells("CostCenter").Value = "MAIN"
                    End If
                    If xlRange.Cells(i, Sze).Value2 IsNot Nothing Then
                        Dim st17 As String = xlRange.Cells(i, Sze).Value2.ToString
                        st17 = st17.PadRight(20)
                        st17 = st17.Substring(0, 20)
                        dgv.Rows(r).Cells("Size").Value = st17.Trim
                    Else
                        dgv.Rows(r).Cells("Size").Value = "<NA>"
                    End If
                    If xlRange.Cells(i, Pak).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("Pack").Value = xlRange.Cells(i, Pak).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("Pack").Value = "1"
                    End If
                    If xlRange.Cells(i, SUN).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("SaleUnit").Value = xlRange.Cells(i, SUN).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("SaleUnit").Value = "BASIC"
                    End If
                End If
            Next i
            pb.Visible = False
            lblStatus.Text = ""
            ' Collecting and waiting for finalizers first clears any runtime wrappers still held
            ' for cells read in the loop, so Excel is not kept alive by them after Quit.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' Child objects are released before the workbook is closed and before the application
            ' quits, working from range to sheet to workbook to application.
            If Marshal.IsComObject(xlRange) Then Marshal.ReleaseComObject(xlRange)
            If Marshal.IsComObject(xlWorkSheet) Then Marshal.ReleaseComObject(xlWorkSheet)
            xlWorkBook.Close()
            If Marshal.IsComObject(xlWorkBook) Then Marshal.ReleaseComObject(xlWorkBook)
            xlApp.Quit()
            If Marshal.IsComObject(xlApp) Then Marshal.ReleaseComObject(xlApp)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Dim obj As New clsdbConnect
        ' The bar counts grid rows, one step per row whether the row is written, skipped or reuses
        ' an existing item.
        pb.Visible = True : pb.Value = 0 : pb.Maximum = dgv.Rows.Count
        Dim strQry As String = ""
        Try
            Dim x As Integer = 0
            ' The stock-history ID is read once and then counted up locally for every
            ' opening-stock row, whereas item, batch, category and other IDs are fetched with
            ' GetMaxID again each time one is needed, and that result is used directly as the new
            ' row's ID.
            Dim intStockHistId As Integer = obj.GetMaxID("[StockHisId]", "[tblStockHistory]")
            For i As Integer = 0 To dgv.Rows.Count - 1
                Dim ItemId As Integer = 0
                Dim Exist As Boolean = False
                ' An item code already in tblItemMaster reuses that item's ID and suppresses the
                ' item insert further down, but batch, lookup and opening-stock rows are still
                ' processed for it.
                If obj.isExist("SELECT [ItemCode] FROM [tblItemMaster] WHERE [ItemCode] ='" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "'") Then
                    ItemId = obj.GetItemID(dgv.Rows(i).Cells("ItemCode").Value)
                    Exist = True
                Else
                    ItemId = obj.GetMaxID("[ItemID]", "[tblItemMaster]")
                    Exist = False
                End If
                Dim BatchCode As String = dgv.Rows(i).Cells("BatchCode").Value
                ''' For Batch ///
                Dim BatchType As String = "System"
                ' BarcodeType 1 gives batch type "MNF" and 2 gives "WS"; any other value, 0
                ' included, stays "System".
                If Val(dgv.Rows(i).Cells("BarcodeType").Value) = 1 Then BatchType = "MNF"
                If Val(dgv.Rows(i).Cells("BarcodeType").Value) = 2 Then BatchType = "WS"
                Dim blnSkip As Boolean = False
                ' Batch handling runs only when the row has a batch code; otherwise no batch row
                ' is written and no size row is created.
                If BatchCode <> "" Then
                    Dim BId As Integer = obj.GetBatchID(dgv.Rows(i).Cells("BatchCode").Value)
                    ' A batch ID of 0 means the code is not on file, so a new batch row is added
                    ' carrying the item's rates, with CRate set equal to PRate and the batch
                    ' marked active.
                    If BId = 0 Then
                        BId = obj.GetMaxID("BatchId", "tblBatch")
                        strQry = "INSERT INTO [tblBatch] ([BatchId],[BatchType],[AN],[BatchCode],[ItemID],[PRate],[CRate],[SRate],[MRP],[Active],[ItemCode],[ItemName],[Rack],[iActive],[Size]) VALUES (" & BId & ",'" & BatchType & "',0,'" & Replace(BatchCode, "'", "''") & "'," & ItemId & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("MRP").Value) & ",'True','" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "','" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "','0','True','" & Replace(dgv.Rows(i).Cells("Size").Value, "'", "''") & "')"
                        obj.ExecuteQuery(strQry)

                        ''' For Size ///
                        Dim Sid As Integer = 1
                        ' Sizes are handled only inside the new-batch branch. Size "<NA>" keeps
                        ' size ID 1, and a size that looks up as 0 gets a new tblSize row.
                        If dgv.Rows(i).Cells("Size").Value <> "<NA>" Then Sid = obj.GetSizeID(dgv.Rows(i).Cells("Size").Value)
                        If Sid = 0 Then
                            Sid = obj.GetMaxID("[SizeId]", "[tblSize]")
                            strQry = "INSERT INTO [tblSize] ([SizeId],[Size],[Active]) VALUES(" & Sid & ",'" & Replace(dgv.Rows(i).Cells("Size").Value, "'", "''") & "','True')"
                            obj.ExecuteQuery(strQry)
                        End If
                    Else
                        ' When the batch code already exists and the MMRP option is on, the row is
                        ' skipped only if isBatchDupicate reports the code for a different item;
                        ' otherwise the row continues and the existing batch is reused. With MMRP
                        ' off, any existing batch code skips the row.
                        If chkMMRP.Checked Then
                            If obj.isBatchDupicate(ItemId, dgv.Rows(i).Cells("BatchCode").Value) = True Then
                                MsgBox("Batchcode assigned for another Item;Skip this Item")
                                blnSkip = True
                            Else

                            End If
                        Else
                            MsgBox("Batchcode already exist;Skip this Item")
                            blnSkip = True
                        End If

                    End If
                End If

                ' Every insert below is skipped for a row rejected by the batch check, its opening
                ' stock included; only the progress count still moves on.
                If blnSkip = False Then
                    ''' For Category //
                    Dim Catid As Integer = 1
                    ' Category names have single quotes removed outright, both for the lookup and
                    ' for the new tblCategories row, whereas the Category text written into the
                    ' item row has them doubled. A new category is created at the top level, with
                    ' parent 0, "<PARENT>" and level 0.
                    If dgv.Rows(i).Cells("Category").Value <> "<NONE>" Then Catid = obj.GetCategoryID(Replace(dgv.Rows(i).Cells("Category").Value, "'", ""))
                    If Catid = 0 Then
                        Catid = obj.GetMaxID("[CategoryID]", "[tblCategories]")
                        strQry = "INSERT INTO [tblCategories] ([CategoryID],[Category],[Description],[Active],[ParentID],[Parent],[lvl]) VALUES(" & Catid & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "") & "','','True',0,'<PARENT>',0)"
                        obj.ExecuteQuery(strQry)
                    End If

                    ''' For Mnf ///
                    Dim Mnfid As Integer = 1
                    ' Manufacturer names are handled like categories: "<NONE>" maps to ID 1,
                    ' quotes are stripped for the lookup and the insert, and a lookup result of 0
                    ' creates a new tblMnf row.
                    If dgv.Rows(i).Cells("MNF").Value <> "<NONE>" Then Mnfid = obj.GetMnfID(Replace(dgv.Rows(i).Cells("Mnf").Value, "'", ""))
                    If Mnfid = 0 Then
                        Mnfid = obj.GetMaxID("[MnfId]", "[tblMnf]")
                        strQry = "INSERT INTO [tblMnf]([MnfId],[Mnf],[Description],[Active]) VALUES(" & Mnfid & ",'" & Replace(dgv.Rows(i).Cells("Mnf").Value, "'", "") & "','','True')"
                        obj.ExecuteQuery(strQry)
                    End If

                    '''For GST ///
                    Dim TaxPer As Double = Val(dgv.Rows(i).Cells("GST").Value)
                    ' GST is split into an inter-state rate equal to the whole percentage and two
                    ' equal halves for the other two components; GST 18 gives IGST 18, SGST 9 and
                    ' CGST 9.
                    Dim IGST As Double = TaxPer
                    Dim SGST As Double = TaxPer / 2
                    Dim CGST As Double = TaxPer / 2

                    ''' For HSN ///
                    Dim hsnid As Integer = 1
                    ' A new HSN row stores the tax rates and cess of the first item that brings in
                    ' that code; later items with the same code only reuse its ID and do not
                    ' change the stored rates.
                    If dgv.Rows(i).Cells("HSNCode").Value <> "<NONE>" Then hsnid = obj.GetHSNID(dgv.Rows(i).Cells("HSNCode").Value)
                    If hsnid = 0 Then
                        hsnid = obj.GetMaxID("[HSNId]", "[tblHSN]")
                        strQry = "INSERT INTO [tblHSN] ([HSNId],[HSNCode],[GSTPer],[IGSTPer],[SGSTPer],[CGSTPer],[CessPer],[CCessPer],[Description],[Active],[Slab]) " & _
                                " VALUES(" & hsnid & ",'" & Replace(dgv.Rows(i).Cells("HSNCode").Value, "'", "''") & "'," & TaxPer & "," & IGST & "," & CGST & "," & SGST & "," & Val(dgv.Rows(i).Cells("Cess").Value) & ",0,'','True','False')"
                        obj.ExecuteQuery(strQry)
                    End If

                    ''' For Cost Center ///
                    Dim CCId As Integer = 1
                    ' "MAIN" keeps cost center ID 1 and any other name is looked up, with an ID of
                    ' 0 creating a new tblCostCenter row. The ID is used only by the opening-stock
                    ' row.
                    If dgv.Rows(i).Cells("CostCenter").Value <> "MAIN" Then CCId = obj.GetCCID(dgv.Rows(i).Cells("CostCenter").Value)
                    If CCId = 0 Then
                        CCId = obj.GetMaxID("[CostCenterId]", "[tblCostCenter]")
                        strQry = "INSERT INTO [tblCostCenter] ([CostCenterId],[CostCenter],[Description],[Active]) VALUES (" & CCId & ",'" & Replace(dgv.Rows(i).Cells("CostCenter").Value, "'", "''") & "','','True')"
                        obj.ExecuteQuery(strQry)
                    End If

                    ''' Bind 

                    Dim nPRate As Double = (Val(dgv.Rows(i).Cells("SRate").Value) / Val(dgv.Rows(i).Cells("Pack").Value)).ToString("0.00")
                    ' The rate per pack and MRP per pack are the sheet values divided by Pack,
                    ' rounded to two decimals through "0.00" and then read back into a Double;
                    ' SRate 100 with Pack 3 gives 33.33, and MRP 250 with Pack 4 gives 62.5. They
                    ' are stored in SRate1 and MRP1.
                    Dim nMRP As Double = (Val(dgv.Rows(i).Cells("MRP").Value) / Val(dgv.Rows(i).Cells("Pack").Value)).ToString("0.00")
                    Dim nBatchCode As String = ""
                    ' The item row records the batch code only for MNF and WS batch types, and the
                    ' PLU number only for WS; "System" items get empty strings in both.
                    If BatchType <> "System" Then nBatchCode = dgv.Rows(i).Cells("BatchCode").Value
                    Dim nPLUNO As String = ""
                    If BatchType = "WS" Then nPLUNO = dgv.Rows(i).Cells("PLUNO").Value
                    strQry = "INSERT INTO [tblItemMaster] ([ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[Description],[MRP],[SRate],[CRate],[PRate],[HSNId],[HSNCode],[IGST],[CGST],[SGST]," & _
                             "[Cess],[CCess],[ItemType],[RawMaterial],[ROL],[Rack],[Unit],[MnfID],[Mnf],[BarCodeType],[BatchCode],[PLUNo],[SIncl],[PIncl],[Active],[Expiry],[Slab],[SaleUnit]," & _
                             "[CRatio],[SRate1],[MRP1],[blnSU]) VALUES(" & ItemId & ",'" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "','" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "'," & _
                             Catid & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "''") & "','',"
                    strQry = strQry & Val(dgv.Rows(i).Cells("MRP").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & hsnid & ",'" & _
                            Replace(dgv.Rows(i).Cells("HSNCode").Value, "'", "''") & "'," & IGST & "," & SGST & "," & CGST & "," & Val(dgv.Rows(i).Cells("Cess").Value) & ",0,'STOCK ITEM'" & ",'False',0,'0','" & Replace(dgv.Rows(i).Cells("Unit").Value, "'", "''") & "'," & _
                            Mnfid & ",'" & Replace(dgv.Rows(i).Cells("MNF").Value, "'", "''") & "','" & BatchType & "','" & Replace(nBatchCode, "'", "''") & "','" & Replace(nPLUNO, "'", "''") & "'" & ",'True','False','True','False','False','" & Replace(dgv.Rows(i).Cells("SaleUnit").Value, "'", "''") & "'," & _
                            Val(dgv.Rows(i).Cells("Pack").Value) & "," & nPRate & "," & nMRP & ",'False')"
                    ' Execute is used for the item insert, while the lookup tables go through
                    ' ExecuteQuery; an item that already exists is not inserted again.
                    If Exist = False Then obj.Execute(strQry)

                    ''' For Opening Stock ///
                    If Val(dgv.Rows(i).Cells("SOH").Value) <> 0 Then
                        Dim nQtyIn As Double = 0
                        Dim nQtyOut As Double = 0
                        ' A positive stock on hand goes to QtyIN and a negative one to QtyOut, and
                        ' both are written as absolute values; SOH -5 gives QtyIn 0 and QtyOut 5.
                        If Val(dgv.Rows(i).Cells("SOH").Value) > 0 Then nQtyIn = Val(dgv.Rows(i).Cells("SOH").Value)
                        If Val(dgv.Rows(i).Cells("SOH").Value) < 0 Then nQtyOut = Val(dgv.Rows(i).Cells("SOH").Value)

                        ' The opening-stock row is dated from dtpDate in sortable "s" format with
                        ' the time at midnight; both RefId and ItemID take the item ID, and
                        ' BatchId is 0 even when a batch was created above.
                        strQry = "INSERT INTO [tblStockHistory]([StockHisId],[ParentVoucher],[VchType],[VchDate],[RefId],[ItemID],[BatchId],[BatchType],[BatchCode],[QtyIN],[QtyOut],[FreeQtyIn],[FreeQtyOut]," & _
                             "[PRate],[SRate],[CRate],[MRP],[CostCenterId],[VchTypeID],[PValue],[Size]) " & _
                             " VALUES (" & intStockHistId & ",'Opening','Opening','" & dtpDate.Value.Date.ToString("s") & "'," & ItemId & "," & ItemId & ",0,'" & BatchType & "','" & Replace(dgv.Rows(i).Cells("BatchCode").Value, "'", "''") & "'," & Math.Abs(nQtyIn) & "," & Math.Abs(nQtyOut) & ",0,0,"
                        ' PValue is PRate times the signed stock on hand, so PRate 10 with SOH -5
                        ' stores -50.
                        strQry = strQry & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("MRP").Value) & "," & CCId & ",0," & (Val(dgv.Rows(i).Cells("PRate").Value) * Val(dgv.Rows(i).Cells("SOH").Value)) & ",'" & Replace(dgv.Rows(i).Cells("Size").Value, "'", "''") & "')"
                        obj.ExecuteQuery(strQry)
                        ' The ID advances only after a stock row is written, so the IDs stay
                        ' consecutive for this run.
                        intStockHistId = intStockHistId + 1
                        Application.DoEvents()
                    End If
                End If
                pb.Value = pb.Value + 1
                x = x + 1
                If x = 20 Then
                    Application.DoEvents()
                    x = 0
                End If
            Next i
            pb.Visible = False
            MsgBox("Migration Completed")
            ' The grid is cleared only after every row has been processed; an exception stops the
            ' loop, shows the message, and leaves the rows already written in the database and the
            ' grid unchanged.
            dgv.Rows.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub btnLoad1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad1.Click
        getExcelFile1()
    End Sub

    ''' <summary>
    ''' Reads the second worksheet into dgv1 with the same row, truncation and Excel-cleanup pattern
    ''' as getExcelFile; unlike that method it has no Try block around the Excel calls.
    ''' </summary>
    Public Sub getExcelFile1()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Dim xlApp As New Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim x As Integer = 0
        xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
        ' Ledgers are always read from the second sheet and account groups from the third, all
        ' from the same file in txtPath.
        Dim xlWorkSheet As Excel.Worksheet = xlWorkBook.Sheets(2)
        Dim xlRange As Excel.Range = xlWorkSheet.UsedRange
        Dim rw As Integer = xlRange.Rows.Count
        Dim cl As Integer = xlRange.Columns.Count
        pb.Maximum = rw
        pb.Value = 0
        pb.Visible = True
        dgv1.Rows.Clear()
        For i As Integer = 2 To rw
            x = x + 1
            If (x > 20) Then
                x = 0
                Application.DoEvents()
            End If
            pb.Value = pb.Value + 1
            ' A row needs a ledger name to be loaded; the alias falls back to the name when its
            ' cell is empty.
            If xlRange.Cells(i, LNa).Value2 IsNot Nothing Then
                Dim r As Integer = dgv1.Rows.Add()
                dgv1.Rows(r).Cells("SlNo1").Value = i - 1
                Dim st1 As String = xlRange.Cells(i, LNa).Value2.ToString
                st1 = st1.PadRight(50)
                st1 = st1.Substring(0, 50)
                dgv1.Rows(r).Cells("LedgerName").Value = st1.Trim
                If xlRange.Cells(i, ANa).Value2 IsNot Nothing Then
                    Dim st2 As String = xlRange.Cells(i, ANa).Value2.ToString
                    st2 = st2.PadRight(100)
                    st2 = st2.Substring(0, 100)
                    dgv1.Rows(r).Cells("AliasName").Value = st2.Trim
                Else
                    dgv1.Rows(r).Cells("AliasName").Value = dgv1.Rows(r).Cells("LedgerName").Value
                End If
                ' The account-group combo, unless it shows "<NA>", overrides the sheet column for
                ' every row; with "<NA>" and an empty cell the group stays unset, and on export it
                ' then fails the CUSTOMER and SUPPLIER checks and is passed to GetAccountGroupID.
                If cboAccountGroup.Text = "<NA>" Then
                    If xlRange.Cells(i, AGr).Value2 IsNot Nothing Then
                        Dim st3 As String = xlRange.Cells(i, AGr).Value2.ToString
                        st3 = st3.PadRight(50)
                        st3 = st3.Substring(0, 50)
                        dgv1.Rows(r).Cells("AccountGroup").Value = st3.Trim
                    End If
                Else
                    dgv1.Rows(r).Cells("AccountGroup").Value = cboAccountGroup.Text

                End If
                ' The Dr/Cr combo overrides the sheet the same way; with "<NA>" the sheet value is
                ' used, or "Cr" when the cell is empty. Any text is accepted here and checked only
                ' on export.
                If cboDrCr.Text = "<NA>" Then
                    If xlRange.Cells(i, Tpe).Value2 IsNot Nothing Then
                        dgv1.Rows(r).Cells("Type").Value = xlRange.Cells(i, Tpe).Value2.ToString
                    Else
                        dgv1.Rows(r).Cells("Type").Value = "Cr"
                    End If
                Else
                    dgv1.Rows(r).Cells("Type").Value = cboDrCr.Text
                End If
                If xlRange.Cells(i, OPB).Value2 IsNot Nothing Then
                    dgv1.Rows(r).Cells("OpBalance").Value = xlRange.Cells(i, OPB).Value2.ToString
                Else
                    dgv1.Rows(r).Cells("OpBalance").Value = 0
                End If
                ' State comes from the sheet first, then from the state combo; when that combo
                ' shows "<NA>" a fixed default state is written instead.
                If xlRange.Cells(i, Sta).Value2 IsNot Nothing Then
                    Dim st6 As String = xlRange.Cells(i, Sta).Value2.ToString
                    st6 = st6.PadRight(30)
                    st6 = st6.Substring(0, 30)
                    dgv1.Rows(r).Cells("State").Value = st6.Trim
                Else
                    If cboState.Text = "<NA>" Then
                        dgv1.Rows(r).Cells("State").Value = "Kerala - 32"
                    Else
                        dgv1.Rows(r).Cells("State").Value = cboState.Text

                    End If
                End If
                ' GSTIN, address, mobile, phone and e-mail are left unset when their cells are
                ' empty; each one that is present is cut to its own length cap (20, 200, 20, 20
                ' and 30).
                If xlRange.Cells(i, TRN).Value2 IsNot Nothing Then
                    Dim st7 As String = xlRange.Cells(i, TRN).Value2.ToString
                    st7 = st7.PadRight(20)
                    st7 = st7.Substring(0, 20)
                    dgv1.Rows(r).Cells("GSTIN").Value = st7.Trim
                End If
                If xlRange.Cells(i, Adr).Value2 IsNot Nothing Then
                    Dim st8 As String = xlRange.Cells(i, Adr).Value2.ToString
                    st8 = st8.PadRight(200)
                    st8 = st8.Substring(0, 200)
                    dgv1.Rows(r).Cells("Address").Value = st8.Trim
                End If
                If xlRange.Cells(i, Mob).Value2 IsNot Nothing Then
                    Dim st9 As String = xlRange.Cells(i, Mob).Value2.ToString
                    st9 = st9.PadRight(20)
                    st9 = st9.Substring(0, 20)
                    dgv1.Rows(r).Cells("MobileNo").Value = st9.Trim
                End If
                If xlRange.Cells(i, PhN).Value2 IsNot Nothing Then
                    Dim st10 As String = xlRange.Cells(i, PhN).Value2.ToString
                    st10 = st10.PadRight(20)
                    st10 = st10.Substring(0, 20)
                    dgv1.Rows(r).Cells("PhoneNo").Value = st10.Trim
                End If
                If xlRange.Cells(i, EId).Value2 IsNot Nothing Then
                    Dim st11 As String = xlRange.Cells(i, EId).Value2.ToString
                    st11 = st11.PadRight(30)
                    st11 = st11.Substring(0, 30)
                    dgv1.Rows(r).Cells("EmailId").Value = st11.Trim
                End If
                ' An empty ledger cost center becomes "MAIN" and an empty area becomes "<NONE>";
                ' these are the markers the ledger export maps to ID 1.
                If xlRange.Cells(i, LCC).Value2 IsNot Nothing Then
                    Dim st12 As String = xlRange.Cells(i, LCC).Value2.ToString
                    st12 = st12.PadRight(50)
                    st12 = st12.Substring(0, 50)
                    dgv1.Rows(r).Cells("LCostCenter").Value = st12.Trim
                Else
                    dgv1.Rows(r).Cells("LCostCenter").Value = "MAIN"
                End If
                If xlRange.Cells(i, Are).Value2 IsNot Nothing Then
                    Dim st13 As String = xlRange.Cells(i, Are).Value2.ToString
                    st13 = st13.PadRight(50)
                    st13 = st13.Substring(0, 50)
                    dgv1.Rows(r).Cells("Area").Value = st13.Trim
                Else
                    dgv1.Rows(r).Cells("Area").Value = "<NONE>"
                End If
            End If
        Next
        pb.Visible = False
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If Marshal.IsComObject(xlRange) Then Marshal.ReleaseComObject(xlRange)
        If Marshal.IsComObject(xlWorkSheet) Then Marshal.ReleaseComObject(xlWorkSheet)
        xlWorkBook.Close()
        If Marshal.IsComObject(xlWorkBook) Then Marshal.ReleaseComObject(xlWorkBook)
        xlApp.Quit()
        If Marshal.IsComObject(xlApp) Then Marshal.ReleaseComObject(xlApp)
    End Sub

    ''' <summary>
    ''' Writes each grid ledger to tblLedger and, for positive opening balances, a pair of
    ''' opening-balance rows to tblAccounts, creating area and cost-center rows on the way when they
    ''' are not found.
    ''' </summary>
    Private Sub btnExport1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport1.Click
        Try
            Dim obj As New clsdbConnect
            pb.Visible = True : pb.Value = 0 : pb.Maximum = dgv1.Rows.Count
            Dim x As Integer = 0
            ' Account and ledger IDs are fetched once and then counted up locally, so the insert
            ' calls in this loop do not fetch them again.
            Dim AccountId As Integer = obj.GetMaxID("[AccountID]", "[tblAccounts]")
            Dim LedgerId As Integer = obj.GetMaxID("[LedgerID]", "[tblLedger]")
            For i As Integer = 0 To dgv1.Rows.Count - 1
                Dim Agid As Integer = 0
                ' The group names "CUSTOMER" and "SUPPLIER" map straight to the fixed IDs 10 and
                ' 11 without a lookup; any other group name is looked up.
                If dgv1.Rows(i).Cells("AccountGroup").Value = "CUSTOMER" Then
                    Agid = 10
                ElseIf dgv1.Rows(i).Cells("AccountGroup").Value = "SUPPLIER" Then
                    Agid = 11
                Else
                    Agid = obj.GetAccountGroupID(dgv1.Rows(i).Cells("AccountGroup").Value)
                End If
                ' A group ID of 0 means the group was not found, and the row is skipped without a
                ' message.
                If Agid = 0 Then
                Else
                    Dim nType As String = dgv1.Rows(i).Cells("Type").Value
                    Dim blnValidType As Boolean = False
                    Dim nDrCr As String = "Cr"
                    ' The type is matched case-insensitively and stored as "Dr" or "Cr"; "dr"
                    ' becomes "Dr", and any other text skips the row without a message.
                    If nType.ToUpper = "DR" Then blnValidType = True : nDrCr = "Dr"
                    If nType.ToUpper = "CR" Then blnValidType = True : nDrCr = "Cr"
                    If blnValidType = True Then
                        Dim Areaid As Integer = 1
                        ' "<NONE>" keeps area ID 1; a named area that looks up as 0 gets a new
                        ' tblArea row.
                        If dgv1.Rows(i).Cells("Area").Value <> "<NONE>" Then Areaid = obj.GetAreaID(dgv1.Rows(i).Cells("Area").Value)
                        If Areaid = 0 Then
                            Areaid = obj.GetMaxID("[AreaID]", "[tblArea]")
                            Dim strQry1 As String = "INSERT INTO [tblArea] ([AreaID],[Area],[Description],[Active]) VALUES(" & Areaid & ",'" & Replace(dgv1.Rows(i).Cells("Area").Value, "'", "''") & "','','True')"
                            obj.ExecuteQuery(strQry1)
                        End If
                        Dim CCId As Integer = 1
                        ' Cost center "MAIN" keeps ID 1; other names are looked up and created
                        ' when missing. The ID is written to the ledger as text in CostCenterIds.
                        If dgv1.Rows(i).Cells("LCostCenter").Value <> "MAIN" Then CCId = obj.GetCCID(dgv1.Rows(i).Cells("LCostCenter").Value)
                        If CCId = 0 Then
                            CCId = obj.GetMaxID("[CostCenterId]", "[tblCostCenter]")
                            Dim strQry1 As String = "INSERT INTO [tblCostCenter] ([CostCenterId],[CostCenter],[Description],[Active]) VALUES (" & CCId & ",'" & Replace(dgv1.Rows(i).Cells("LCostCenter").Value, "'", "''") & "','','True')"
                            obj.ExecuteQuery(strQry1)
                        End If
                        ' Ledger and alias names are stored in upper case, and credit limit,
                        ' credit days and discount are all written as 0.
                        Dim strQry As String = "INSERT INTO [tblLedger]([LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance],[CreditLimit],[CreditDays],[DiscountPer]," & _
                                 "[Address],[PhoneNo],[MobileNo],[EmailId],[GSTIN],[AreaID],[Area],[Description],[Active],[Country]," & _
                             "[State],[PriceListId],[PriceList],[Points],[CS],[CostCenterIds]) VALUES (" & LedgerId & ",'" & Replace(dgv1.Rows(i).Cells("LedgerName").Value.ToString.ToUpper(), "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("AliasName").Value.ToString.ToUpper(), "'", "''") & "'," & Agid & ",'" & Replace(dgv1.Rows(i).Cells("AccountGroup").Value, "'", "''") & "','" & nDrCr & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & ",0,0,0"
                        strQry = strQry & ",'" & Replace(dgv1.Rows(i).Cells("Address").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("PhoneNo").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("MobileNo").Value, "'", "''") & "'" & ",'" & Replace(dgv1.Rows(i).Cells("EmailId").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("GSTIN").Value, "'", "''") & "'" & "," & Areaid & _
                                 ",'" & Replace(dgv1.Rows(i).Cells("Area").Value, "'", "''") & "','','True','India','" & Replace(dgv1.Rows(i).Cells("State").Value, "'", "''") & "',0,'<NONE>',0" & ",'False','" & CCId & "')"
                        ' The ledger ID advances, and an opening balance is posted, only when
                        ' Execute returns nonzero, so a ledger whose insert reports 0 does not use
                        ' up an ID.
                        If obj.Execute(strQry) <> 0 Then
                            ' Only balances above zero are posted to tblAccounts; a zero or
                            ' negative opening balance is still stored in the ledger row's
                            ' OpBalance but gets no account rows.
                            If Val(dgv1.Rows(i).Cells("OpBalance").Value) > 0 Then
                                ''''''''''''' Opening Bal ''''''''''''''''''''''''
                                Dim OpLedgerId As Integer = 1
                                Dim Ledger1 As String = dgv1.Rows(i).Cells("LedgerName").Value
                                Dim Particular11 As String = "Opening Balance"
                                Dim Particular12 As String = "To " & Ledger1
                                Dim strAmount1 As String = "[AmountD]"
                                Dim strAmount2 As String = "[AmountC]"
                                ' The two rows below put the amount in opposite columns, and a
                                ' "Dr" ledger swaps those columns; for a "Dr" ledger with 500, the
                                ' first row (opening ledger 1 to this ledger) carries AmountC 500
                                ' and the second row carries AmountD 500, and a "Cr" ledger
                                ' reverses that.
                                If nDrCr.ToUpper = "CR" Then
                                Else
                                    strAmount1 = "[AmountC]"
                                    strAmount2 = "[AmountD]"
                                End If
                                ' First row of the pair: opening ledger ID 1 on the debit side and
                                ' the new ledger on the credit side, with VchId set to the ledger
                                ' ID so that both rows point back to it.
                                strQry = "INSERT INTO [tblAccounts] " & _
                                         " ([AccountID],[VchNo],[TrType],[ParentVoucher],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars]," & _
                                         "[Particulars1]," & strAmount1 & ",[VchId],[Set],[CostCenterId],[VchTypeId],[RefId],[SalesManID],[Narration]," & _
                                         "[Particulars2],[BillNarration]) " & _
                                         "VALUES(" & AccountId & ",'','OpeningBalance','OpeningBalance','" & dtpDate.Value.Date.ToString("s") & "'," & _
                                          OpLedgerId & ",'Dr'," & LedgerId & ",'" & Replace(Particular12, "'", "''") & "','" & Replace(Ledger1, "'", "''") & "'," & _
                                          Val(dgv1.Rows(i).Cells("OpBalance").Value) & "," & LedgerId & ",0," & CCId & ",0,0,1,'','','')"
                                obj.ExecuteQuery(strQry)
                                AccountId = AccountId + 1
                                ' Second row: the sides are swapped, and the particulars read
                                ' "Opening Balance"; each row uses up one account ID.
                                strQry = "INSERT INTO [tblAccounts] " & _
                                         " ([AccountID],[VchNo],[TrType],[ParentVoucher],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars]," & _
                                         "[Particulars1]," & strAmount2 & ",[VchId],[Set],[CostCenterId],[VchTypeId],[RefId],[SalesManID],[Narration]," & _
                                         "[Particulars2],[BillNarration]) " & _
                                         "VALUES(" & AccountId & ",'','OpeningBalance','OpeningBalance','" & dtpDate.Value.Date.ToString("s") & "'," & _
                                          LedgerId & ",'Cr'," & OpLedgerId & ",'" & Replace(Particular11, "'", "''") & "','" & Replace(Ledger1, "'", "''") & "'," & _
                                          Val(dgv1.Rows(i).Cells("OpBalance").Value) & "," & LedgerId & ",0," & CCId & ",0,0,1,'','','')"
                                obj.ExecuteQuery(strQry)
                                AccountId = AccountId + 1
                                Application.DoEvents()
                                ''''''''''''''''''''''''''''''''''''''''''''''''''
                            End If
                            LedgerId = LedgerId + 1
                        End If
                    End If
                End If
                pb.Value = pb.Value + 1 : x = x + 1
                If x = 20 Then
                    Application.DoEvents()
                    x = 0
                End If
            Next i
            pb.Visible = False
            MsgBox("Migration Completed")
            dgv1.Rows.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
            pb.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Sets the filter combos to their first entries and fills the company list from the setup
    ''' database; setting cboCompany.SelectedIndex to 0 raises SelectedIndexChanged, which loads
    ''' that company's settings. With no companies the index assignment throws, and the message is
    ''' shown.
    ''' </summary>
    Private Sub DataMigration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboAccountGroup.SelectedIndex = 0
        cboDrCr.SelectedIndex = 0
        cboBaseGroup.SelectedIndex = 0
        cboState.SelectedIndex = 0
        Try
            Dim Obj1 As New clsServerConnect
            Dim strQry As String = "SELECT [CompanyCode],[CompanyName] FROM [TPGSETUP].[dbo].[tblCompany] ORDER BY [CompanyID]"
            Dim dt As DataTable = Obj1.GetDataTable(strQry)
            For Each r As DataRow In dt.Rows
                cboCompany.Items.Add(r("CompanyCode").ToString)
            Next
            cboCompany.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnLoad2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad2.Click
        getExcelFile2()
    End Sub

    ''' <summary>
    ''' Reads the third worksheet into dgv2: column 1 is the account-group name, cut to 50
    ''' characters, and column 2 is its base group; rows with an empty first cell are skipped.
    ''' </summary>
    Public Sub getExcelFile2()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Dim xlApp As New Excel.Application
        Dim xlWorkBook As Excel.Workbook
        xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
        Dim xlWorkSheet As Excel.Worksheet = xlWorkBook.Sheets(3)
        Dim xlRange As Excel.Range = xlWorkSheet.UsedRange
        Dim rw As Integer = xlRange.Rows.Count
        Dim cl As Integer = xlRange.Columns.Count
        pb.Maximum = rw
        pb.Value = 0
        pb.Visible = True
        dgv2.Rows.Clear()
        For i As Integer = 2 To rw
            pb.Value = pb.Value + 1
            If xlRange.Cells(i, 1).Value2 IsNot Nothing Then
                Dim r As Integer = dgv2.Rows.Add()
                dgv2.Rows(r).Cells("SlNo2").Value = i - 1
                Dim st1 As String = xlRange.Cells(i, 1).Value2.ToString
                st1 = st1.PadRight(50)
                st1 = st1.Substring(0, 50)
                dgv2.Rows(r).Cells("AccountGroup1").Value = st1.Trim
                ' The base-group combo overrides column 2 unless it shows "<NA>"; with "<NA>" and
                ' an empty cell the row gets "<NA>", which btnExport2_Click then skips.
                If cboBaseGroup.Text = "<NA>" Then
                    If xlRange.Cells(i, 2).Value2 IsNot Nothing Then
                        dgv2.Rows(r).Cells("BaseGroup").Value = xlRange.Cells(i, 2).Value2.ToString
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
        If Marshal.IsComObject(xlRange) Then Marshal.ReleaseComObject(xlRange)
        If Marshal.IsComObject(xlWorkSheet) Then Marshal.ReleaseComObject(xlWorkSheet)
        xlWorkBook.Close()
        If Marshal.IsComObject(xlWorkBook) Then Marshal.ReleaseComObject(xlWorkBook)
        xlApp.Quit()
        If Marshal.IsComObject(xlApp) Then Marshal.ReleaseComObject(xlApp)
    End Sub

    ''' <summary>
    ''' Adds one tblAccountGroup row per grid row that has a real base group, with no check for a
    ''' group that already exists.
    ''' </summary>
    Private Sub btnExport2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport2.Click
        Try
            Dim obj As New clsdbConnect
            pb.Visible = True : pb.Value = 0 : pb.Maximum = dgv2.Rows.Count
            For i As Integer = 0 To dgv2.Rows.Count - 1
                Dim nBaseGroup As String = dgv2.Rows(i).Cells("BaseGroup").Value
                If nBaseGroup <> "<NA>" Then
                    If nBaseGroup <> "" Then
                        Dim nId As Integer = obj.GetMaxID("AccountGroupID", "tblAccountGroup")
                        ' New group IDs are kept above 100: while the ID from GetMaxID is at most
                        ' 100 the group gets 101, and after that each group gets the next value
                        ' GetMaxID returns.
                        If nId <= 100 Then nId = 101
                        Dim strQry As String = "INSERT INTO [tblAccountGroup] ([AccountGroupID],[AccountGroup],[BaseGroup],[Active]) " & _
                                " VALUES(" + nId.ToString + ",'" & Replace(dgv2.Rows(i).Cells("AccountGroup1").Value, "'", "''") & "','" & Replace(dgv2.Rows(i).Cells("BaseGroup").Value, "'", "''") & "','True')"
                        obj.Execute(strQry)
                    End If
                End If
                pb.Value = pb.Value + 1
            Next i
            pb.Visible = False
            MsgBox("Migration Completed")
            dgv2.Rows.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
            pb.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick an .xls or .xlsx file; all three load methods read the path from txtPath,
    ''' and a cancelled dialog leaves it unchanged.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim openFile As New OpenFileDialog()
        openFile.Filter = "XL Files|*.xls;*.xlsx"
        openFile.Title = "Select a XL File"
        If openFile.ShowDialog() = DialogResult.OK Then
            txtPath.Text = openFile.FileName
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected company's settings: the database name is the fixed prefix plus the
    ''' company code, and the financial-year start becomes the date used for opening stock and
    ''' opening balances.
    ''' </summary>
    Private Sub cboCompany_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCompany.SelectedIndexChanged
        Dim Obj1 As New clsServerConnect
        Dim strQry As String = "SELECT [CompanyId],[CompanyCode],[CompanyName],[FyStartDate],[FyEndDate],[BatchCode],[MMRP],[Expiry] FROM [VALNOLIA" & cboCompany.Text & "].[dbo].[tblCompanyMaster]"
        Dim dt As New DataTable
        dt = Obj1.GetDataTable(strQry)

        Dim CompanyName As String = "DEMO COMPANY"
        Dim FyStartDate As DateTime = Now
        Dim FyEndDate As DateTime = Now


        ' If several rows come back the last one wins; with no rows, the title shows "DEMO
        ' COMPANY" with today's date for both years, and the check boxes keep their previous
        ' state.
        For Each r As DataRow In dt.Rows
            CompanyName = r("CompanyName")
            FyStartDate = r("FyStartDate")
            FyEndDate = r("FyEndDate")
            chkBatchCode.Checked = r("BatchCode")
            chkMMRP.Checked = r("MMRP")
            chkExpiry.Checked = r("Expiry")
        Next
        Me.Text = "DMT (PREMIUM) [" & CompanyName & "] From [" & FyStartDate.ToString("dd-MMM-yyyy") & "] To [" & FyEndDate.ToString("dd-MMM-yyyy") & "]"
        Me.dtpDate.Value = FyStartDate
        ' The same prefixed name is stored in DatabaseName.
        DatabaseName = "VALNOLIA" & cboCompany.Text
    End Sub

    ''' <summary>
    ''' Sets every grid row's BarcodeType to the numeric box value; on export 1 means "MNF", 2 means
    ''' "WS" and any other value means "System".
    ''' </summary>
    Private Sub btnBTUpdateAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBTUpdateAll.Click
        For cnt As Integer = 0 To dgv.Rows.Count - 1
            dgv.Rows(cnt).Cells("BarcodeType").Value = nudBT.Value
        Next
    End Sub
End Class
