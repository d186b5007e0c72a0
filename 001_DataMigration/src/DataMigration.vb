' Moves master data from an Excel workbook into the company database in two steps per sheet. A
' load step reads one sheet through Excel automation into a grid, and an export step walks that
' grid and runs INSERT statements through clsdbConnect. Sheet 1 feeds items, batches and opening
' stock through dgv. Sheet 2 feeds ledgers and their opening-balance entries through dgv1, and
' sheet 3 feeds account groups through dgv2. Each export reads only its grid, so the matching load
' must run first. The company chosen in cboCompany sets DatabaseName and the date stamped on every
' opening entry.
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Public Class DataMigration
    'ItemMaster
    ''' <summary>
    ''' These are 1-based Excel column numbers on sheet 1. The code expects the columns in this
    ''' order, and column 1 must hold the item code.
    ''' </summary>
    Public Const ICo As Integer = 1
    Public Const INa As Integer = 2
    Public Const Cat As Integer = 3
    Public Const PRat As Integer = 4
    Public Const SRat As Integer = 5
    Public Const MRP1 As Integer = 6
    Public Const Unt As Integer = 7
    Public Const CRat As Integer = 8
    Public Const SUnt As Integer = 9
    Public Const HSN As Integer = 10
    Public Const GPer As Integer = 11
    Public Const Ces As Integer = 12
    Public Const Mnf1 As Integer = 13
    Public Const Com As Integer = 14
    Public Const BCo As Integer = 15
    Public Const EXD As Integer = 16
    Public Const SOH1 As Integer = 17
    Public Const COC As Integer = 18
    'Ledger
    ''' <summary>
    ''' These are 1-based column numbers on sheet 2, reusing the same numbers as the item columns.
    ''' Column 1 must hold the ledger name.
    ''' </summary>
    Public Const LNa As Integer = 1
    Public Const ANa As Integer = 2
    Public Const AGr As Integer = 3
    Public Const Tpe As Integer = 4
    Public Const OPB As Integer = 5
    Public Const Sta As Integer = 6
    Public Const TRN As Integer = 7
    Public Const Adr As Integer = 8
    Public Const Mob As Integer = 9
    Public Const PhN As Integer = 10
    Public Const EId As Integer = 11
    Public Const LCC As Integer = 12
    Public Const Are As Integer = 13
    ''' <summary>
    ''' Load button for sheet 1; all the work is done in getExcelFile.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        getExcelFile()
    End Sub

    ''' <summary>
    ''' Reads sheet 1 of the chosen workbook into dgv and replaces whatever the grid held. It makes
    ''' one grid row for each sheet row whose item-code cell is filled, and skips row 1 as a header.
    ''' Text fields are cut to fixed widths. Blank cells get marker defaults ("&lt;NONE&gt;", "NOS",
    ''' "MAIN") that btnExport_Click maps straight to record ID 1 with no lookup.
    ''' </summary>
    Sub getExcelFile()
        ' An empty path stops here, before any Excel instance is started.
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Try
            Dim iCtr As Integer = 0
            ' A new Excel instance is started for each load, and the end of the Try block shuts it
            ' down and releases its COM objects.
            Dim xlApp As New Excel.Application
            Dim xlWorkBook As Excel.Workbook
            Dim xlWorkSheet As Excel.Worksheet
            Dim xlRange As Excel.Range
            xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
            xlWorkSheet = xlWorkBook.Sheets(1)
            ' Cells indices below are relative to the top-left cell of UsedRange, so the sheet is
            ' expected to start at A1 for the column constants to line up. Rows.Count includes the
            ' header row.
            xlRange = xlWorkSheet.UsedRange
            Dim iRCount, jRCount As Integer
            iRCount = xlRange.Rows.Count
            jRCount = xlRange.Columns.Count
            ' Maximum is the full row count, but the bar moves once per data row. It therefore
            ' stops one short of Maximum and cannot overflow: 101 used rows give 100 steps.
            pb.Maximum = iRCount
            pb.Value = 0
            lblStatus.Text = ""
            pb.Visible = True
            dgv.Rows.Clear()
            For iCount = 2 To iRCount
                iCtr += 1
                ' The counter resets to 0 only after it passes 20, so DoEvents runs on every 21st
                ' row and keeps the form responsive during long sheets.
                If iCtr > 20 Then
                    iCtr = 0
                    Application.DoEvents()
                End If
                pb.Value += 1
                lblStatus.Text = iCount.ToString + "/" + iRCount.ToString
                ' (Value2 Is Nothing) = False reads as "the cell is not empty". A blank item-code
                ' cell skips the whole row, so SlNo can have gaps: filled sheet rows 2, 3 and 5
                ' give SlNo 1, 2 and 4.
                If xlRange.Cells(iCount, ICo).Value2 Is Nothing = False Then
                    Dim iRow As Integer = dgv.Rows.Add()
                    dgv.Rows(iRow).Cells("SlNo").Value = (iCount - 1)
                    ' Value2 returns numbers as Double and dates as serial numbers. ToString
                    ' therefore gives "1001" for a numeric code of 1001, and a plain number rather
                    ' than a formatted date for a date cell.
                    Dim strItemCode As String = xlRange.Cells(iCount, ICo).Value2.ToString()
                    ' PadRight followed by Substring caps the text at 50 characters without
                    ' throwing on shorter input. Trim then removes the padding and any surrounding
                    ' spaces: a 60-character code keeps its first 50, and "AB" stays "AB". Every
                    ' text field below uses the same pattern with its own width.
                    strItemCode = strItemCode.PadRight(50)
                    strItemCode = strItemCode.Substring(0, 50)
                    dgv.Rows(iRow).Cells("ItemCode").Value = strItemCode.Trim
                    If xlRange.Cells(iCount, INa).Value2 Is Nothing = False Then
                        Dim strItemName As String = xlRange.Cells(iCount, INa).Value2.ToString()
                        strItemName = strItemName.PadRight(100)
                        strItemName = strItemName.Substring(0, 100)
                        dgv.Rows(iRow).Cells("ItemName").Value = strItemName.Trim
                    Else
                        ' A missing name falls back to the already trimmed item code, so every
                        ' loaded item has a name.
                        dgv.Rows(iRow).Cells("ItemName").Value = dgv.Rows(iRow).Cells("ItemCode").Value
                    End If
                    If xlRange.Cells(iCount, Cat).Value2 Is Nothing = False Then
                        Dim strCategory As String = xlRange.Cells(iCount, Cat).Value2.ToString()
                        strCategory = strCategory.PadRight(50)
                        strCategory = strCategory.Substring(0, 50)
                        dgv.Rows(iRow).Cells("Category").Value = strCategory.Trim
                    Else
                        ' "<NONE>" is a marker, not data: export gives it category ID 1 without a
                        ' lookup. MNF and HSNCode use the same marker below.
                        dgv.Rows(iRow).Cells("Category").Value = "<NONE>"
                    End If
                    If xlRange.Cells(iCount, PRat).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("PRate").Value = xlRange.Cells(iCount, PRat).Value2.ToString()
                    Else
                        ' Blank rates become 0. Export passes every numeric cell through Val, so a
                        ' non-numeric cell also ends up as 0 there.
                        dgv.Rows(iRow).Cells("PRate").Value = 0
                    End If
                    If xlRange.Cells(iCount, SRat).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("SRate").Value = xlRange.Cells(iCount, SRat).Value2.ToString()
                    Else
                        dgv.Rows(iRow).Cells("SRate").Value = 0
                    End If
                    If xlRange.Cells(iCount, MRP1).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("MRP").Value = xlRange.Cells(iCount, MRP1).Value2.ToString()
                    Else
                        dgv.Rows(iRow).Cells("MRP").Value = 0
                    End If
                    If xlRange.Cells(iCount, Unt).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("Unit").Value = xlRange.Cells(iCount, Unt).Value2.ToString()
                    Else
                        ' "NOS" is the unit that export treats as unit ID 1 with no lookup;
                        ' SaleUnit below uses the same default.
                        dgv.Rows(iRow).Cells("Unit").Value = "NOS"
                    End If
                    If xlRange.Cells(iCount, CRat).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("CRatio").Value = xlRange.Cells(iCount, CRat).Value2.ToString()
                    Else
                        ' A missing conversion ratio defaults to 1.
                        dgv.Rows(iRow).Cells("CRatio").Value = "1"
                    End If
                    If xlRange.Cells(iCount, SUnt).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("SaleUnit").Value = xlRange.Cells(iCount, SUnt).Value2.ToString()
                    Else
                        dgv.Rows(iRow).Cells("SaleUnit").Value = "NOS"
                    End If
                    If xlRange.Cells(iCount, HSN).Value2 Is Nothing = False Then
                        Dim strHSN As String = xlRange.Cells(iCount, HSN).Value2.ToString()
                        strHSN = strHSN.PadRight(10)
                        strHSN = strHSN.Substring(0, 10)
                        ' HSN codes are capped at 10 characters, so a longer code is cut before it
                        ' is looked up or inserted.
                        dgv.Rows(iRow).Cells("HSNCode").Value = strHSN.Trim
                    Else
                        dgv.Rows(iRow).Cells("HSNCode").Value = "<NONE>"
                    End If
                    If xlRange.Cells(iCount, GPer).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("GST").Value = xlRange.Cells(iCount, GPer).Value2.ToString()
                    Else
                        ' GST and Cess stay as text here. Export converts them with Val, so "18%"
                        ' gives 18.
                        dgv.Rows(iRow).Cells("GST").Value = "0"
                    End If
                    If xlRange.Cells(iCount, Ces).Value2 Is Nothing = False Then
                        dgv.Rows(iRow).Cells("Cess").Value = xlRange.Cells(iCount, Ces).Value2.ToString()
                    Else
                        dgv.Rows(iRow).Cells("Cess").Value = "0"
                    End If
                    If xlRange.Cells(iCount, Mnf1).Value2 Is Nothing = False Then
                        Dim strMNF As String = xlRange.Cells(iCount, Mnf1).Value2.ToString()
                        strMNF = strMNF.PadRight(50)
                        strMNF = strMNF.Substring(0, 50)
                        dgv.Rows(iRow).Cells("MNF").Value = strMNF.Trim
                    Else
                        dgv.Rows(iRow).Cells("MNF").Value = "<NONE>"
                    End If
                    ' Composition, batch code and expiry have no default and stay empty when
                    ' blank. A blank batch code means no batch row, and a blank batch code or
                    ' expiry means no opening stock for the row.
                    If xlRange.Cells(iCount, Com).Value2 Is Nothing = False Then
                        Dim strCom As String = xlRange.Cells(iCount, Com).Value2.ToString()
                        strCom = strCom.PadRight(50)
                        strCom = strCom.Substring(0, 50)
                        dgv.Rows(iRow).Cells("Composition").Value = strCom.Trim
                    End If
                    If xlRange.Cells(iCount, BCo).Value2 Is Nothing = False Then
                        Dim strBC As String = xlRange.Cells(iCount, BCo).Value2.ToString()
                        strBC = strBC.PadRight(30)
                        strBC = strBC.Substring(0, 30)
                        dgv.Rows(iRow).Cells("BatchCode").Value = strBC.Trim
                    End If
                    If xlRange.Cells(iCount, EXD).Value2 Is Nothing = False Then
                        Dim strED As String = xlRange.Cells(iCount, EXD).Value2.ToString()
                        strED = strED.PadRight(20)
                        strED = strED.Substring(0, 20)
                        dgv.Rows(iRow).Cells("ExpDate").Value = strED.Trim
                    End If
                    If xlRange.Cells(iCount, SOH1).Value2 Is Nothing = False Then
                        ' A blank stock cell gives 0, and export writes no opening stock for a
                        ' quantity of 0.
                        dgv.Rows(iRow).Cells("SOH").Value = xlRange.Cells(iCount, SOH1).Value2.ToString()
                    Else
                        dgv.Rows(iRow).Cells("SOH").Value = 0
                    End If
                    If xlRange.Cells(iCount, COC).Value2 Is Nothing = False Then
                        Dim strCC As String = xlRange.Cells(iCount, COC).Value2.ToString()
                        strCC = strCC.PadRight(50)
                        strCC = strCC.Substring(0, 50)
                        dgv.Rows(iRow).Cells("CostCenter").Value = strCC.Trim
                    Else
                        ' "MAIN" is the cost center that export maps to ID 1 without a lookup.
                        dgv.Rows(iRow).Cells("CostCenter").Value = "MAIN"
                    End If
                End If
            Next
            pb.Visible = False
            lblStatus.Text = ""
            ' Each Cells(...) call in the loop creates a COM wrapper that is never stored.
            ' Collecting and waiting for finalizers releases those wrappers. The named objects are
            ' then released range first and application last, with the workbook closed before its
            ' release, so Excel can exit after Quit.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            If Marshal.IsComObject(xlRange) Then Marshal.ReleaseComObject(xlRange)
            If Marshal.IsComObject(xlWorkSheet) Then Marshal.ReleaseComObject(xlWorkSheet)
            xlWorkBook.Close()
            If Marshal.IsComObject(xlWorkBook) Then Marshal.ReleaseComObject(xlWorkBook)
            xlApp.Quit()
            If Marshal.IsComObject(xlApp) Then Marshal.ReleaseComObject(xlApp)
        Catch ex As Exception
            ' Any failure, such as a bad path or a missing sheet, is only shown in a message box.
            ' The grid keeps whatever rows it had at that point.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each dgv row into the item tables. For each row it resolves or creates the item ID,
    ''' then an optional batch, then the IDs for category, manufacturer, HSN, cost center and units,
    ''' then the item master row and opening stock. IDs for new lookup rows come from GetMaxID just
    ''' before each insert.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' One clsdbConnect instance serves every query in this run.
        Dim oDb As New clsdbConnect
        pb.Visible = True
        pb.Value = 0
        pb.Maximum = dgv.Rows.Count
        Dim iCtr As Integer = 0
        Dim strQry As String = ""
        Try
            Dim iStockHisID As Integer = 0
            ' Read once before the loop and counted up locally, so consecutive stock rows in one
            ' run get consecutive IDs.
            iStockHisID = oDb.GetMaxID("[StockHisId]", "[tblStockHistory]")
            For i = 0 To dgv.Rows.Count - 1
                Dim iItemID As Integer = 0
                Dim bIsItemExists As Boolean = False
                ' Quotes in the code are doubled so the value stays inside its SQL string literal.
                ' Every text value in this method is handled the same way.
                If oDb.isExist("SELECT [ItemCode] FROM [tblItemMaster] WHERE [ItemCode] ='" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "'") Then
                    ' An existing code keeps its stored ID. A new code takes the GetMaxID result,
                    ' which then keys the new item row and its batch and stock rows.
                    iItemID = oDb.GetItemID(dgv.Rows(i).Cells("ItemCode").Value)
                    bIsItemExists = True
                Else
                    iItemID = oDb.GetMaxID("[ItemID]", "[tblItemMaster]")
                    bIsItemExists = False
                End If
                Dim strBatchCode As String = dgv.Rows(i).Cells("BatchCode").Value
                Dim bIsBatchDuplicate As Boolean = False
                ' A blank batch cell leaves Nothing, which VB string comparison treats as equal to
                ' "", so no batch row is made. A code already in tblBatch, for this item or another,
                ' skips the row, so exporting the sheet again writes no second batch or stock.
                If strBatchCode <> "" Then
                    ' A batch is inserted only when isBatchDupicate returns False and GetBatchID
                    ' finds no batch with this code. If either check fails, the row is marked a
                    ' duplicate.
                    If oDb.isBatchDupicate(iItemID, dgv.Rows(i).Cells("BatchCode").Value) = False AndAlso oDb.GetBatchID(strBatchCode) = 0 Then
                        Dim iBatID As Integer = oDb.GetMaxID("BatchId", "tblBatch")

                        ' CRate is written from the PRate cell, ExpDate is the loaded text, and
                        ' BatchType is 'MB', the same type the stock history row uses.
                        strQry = "INSERT INTO [tblBatch] ([BatchId],[BatchType],[AN],[BatchCode],[ItemID],[PRate],[CRate],[SRate],[MRP],[Active],[ItemCode],[ItemName],[Rack],[iActive],[CRatio],[ExpDate]) VALUES (" & iBatID & ",'MB',0,'" & Replace(strBatchCode, "'", "''") & "'," & iItemID & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("MRP").Value) & ",'True','" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "','" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "','0','True'," & Val(dgv.Rows(i).Cells("CRatio").Value) & ",'" & Replace(dgv.Rows(i).Cells("ExpDate").Value, "'", "''") & "')"
                        oDb.ExecuteQuery(strQry)

                    Else
                        bIsBatchDuplicate = True
                    End If
                End If
                ' A duplicate batch skips the lookups, the item insert and the stock row alike, so
                ' a row that repeats a batch code adds nothing. A row with no batch code still
                ' continues here.
                If bIsBatchDuplicate = False Then

                    ' "<NONE>" keeps ID 1. A named category is looked up, and a result of 0
                    ' inserts a new category with ParentID 0 and lvl 0. Manufacturer, HSN, cost
                    ' center and both units follow the same look-up-or-insert pattern below.
                    Dim iCatID As Integer = 1
                    If dgv.Rows(i).Cells("Category").Value <> "<NONE>" Then
                        iCatID = oDb.GetCategoryID(dgv.Rows(i).Cells("Category").Value)
                    End If
                    If iCatID = 0 Then
                        iCatID = oDb.GetMaxID("[CategoryID]", "[tblCategories]")
                        strQry = "INSERT INTO [tblCategories] ([CategoryID],[Category],[Description],[Active],[ParentID],[Parent],[lvl]) VALUES(" & iCatID & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "''") & "','','True',0,'<PARENT>',0)"
                        oDb.ExecuteQuery(strQry)
                    End If

                    ' Same pattern for the manufacturer; a new one is stored with an empty
                    ' description and Active 'True'.
                    Dim iMnfID As Integer = 1
                    If dgv.Rows(i).Cells("MNF").Value <> "<NONE>" Then
                        iMnfID = oDb.GetMnfID(dgv.Rows(i).Cells("MNF").Value)
                    End If
                    If iMnfID = 0 Then
                        iMnfID = oDb.GetMaxID("[MnfId]", "[tblMnf]")
                        strQry = "INSERT INTO [tblMnf]([MnfId],[Mnf],[Description],[Active]) VALUES(" & iMnfID & ",'" & Replace(dgv.Rows(i).Cells("MNF").Value, "'", "''") & "','','True')"
                        oDb.ExecuteQuery(strQry)
                    End If

                    ' The GST percentage is used whole for IGST and split evenly for the central
                    ' and state parts: 18 gives IGST 18, CGST 9 and SGST 9, and 5 gives 2.5 each.
                    Dim gtGST As Double = Val(dgv.Rows(i).Cells("GST").Value)
                    Dim gtIGST As Double = gtGST
                    Dim gtCGST As Double = gtGST / 2
                    Dim gtSGST As Double = gtGST / 2

                    Dim iHSNID As Integer = 1
                    If dgv.Rows(i).Cells("HSNCode").Value <> "<NONE>" Then
                        iHSNID = oDb.GetHSNID(dgv.Rows(i).Cells("HSNCode").Value)
                    End If
                    If iHSNID = 0 Then
                        iHSNID = oDb.GetMaxID("[HSNId]", "[tblHSN]")
                        ' A new HSN code is stored with this row's GST split and Cess. An HSN code
                        ' already in tblHSN keeps its stored rates, because nothing here changes
                        ' them.
                        strQry = "INSERT INTO [tblHSN] ([HSNId],[HSNCode],[GSTPer],[IGSTPer],[SGSTPer],[CGSTPer],[CessPer],[Active]) " & _
                                " VALUES(" & iHSNID & ",'" & Replace(dgv.Rows(i).Cells("HSNCode").Value, "'", "''") & "'," & _
                                gtGST & "," & gtIGST & "," & gtSGST & "," & gtCGST & "," & _
                                Val(dgv.Rows(i).Cells("Cess").Value) & ",'True')"
                        oDb.ExecuteQuery(strQry)
                    End If

                    Dim iCCID As Integer = 1
                    ' Cost centers named "MAIN" use ID 1; any other name is looked up and inserted
                    ' when not found.
                    If dgv.Rows(i).Cells("CostCenter").Value <> "MAIN" Then
                        iCCID = oDb.GetCCID(dgv.Rows(i).Cells("CostCenter").Value)
                    End If
                    If iCCID = 0 Then
                        iCCID = oDb.GetMaxID("[CostCenterId]", "[tblCostCenter]")
                        strQry = "INSERT INTO [tblCostCenter] ([CostCenterId],[CostCenter],[Description],[Active]) VALUES (" & iCCID & ",'" & Replace(dgv.Rows(i).Cells("CostCenter").Value, "'", "''") & "','','True')"
                        oDb.ExecuteQuery(strQry)
                    End If

                    Dim iUnitID As Integer = 1
                    If dgv.Rows(i).Cells("Unit").Value <> "NOS" Then
                        iUnitID = oDb.GetUID(dgv.Rows(i).Cells("Unit").Value)
                    End If
                    If iUnitID = 0 Then
                        ' A new unit is stored with only its ID and name.
                        iUnitID = oDb.GetMaxID("[UnitId]", "[tblUnit]")
                        strQry = "INSERT INTO [tblUnit] ([UnitId],[Unit]) VALUES (" & iUnitID & ",'" & Replace(dgv.Rows(i).Cells("Unit").Value, "'", "''") & "')"
                        oDb.ExecuteQuery(strQry)
                    End If

                    ' The sale unit is resolved against the same tblUnit table with a separate
                    ' lookup. A name inserted a moment earlier as the unit is therefore looked up
                    ' again here.
                    Dim iSaleUnitID As Integer = 1
                    If dgv.Rows(i).Cells("SaleUnit").Value <> "NOS" Then
                        iSaleUnitID = oDb.GetUID(dgv.Rows(i).Cells("SaleUnit").Value)
                    End If
                    If iSaleUnitID = 0 Then
                        iSaleUnitID = oDb.GetMaxID("[UnitId]", "[tblUnit]")
                        strQry = "INSERT INTO [tblUnit] ([UnitId],[Unit]) VALUES (" & iSaleUnitID & ",'" & Replace(dgv.Rows(i).Cells("SaleUnit").Value, "'", "''") & "')"
                        oDb.ExecuteQuery(strQry)
                    End If
                    ' The item insert runs only for a code not yet in tblItemMaster. An existing
                    ' item is not updated, but a new batch and its opening stock are still
                    ' written against the ID found.
                    strQry = "INSERT INTO [tblItemMaster] ([ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[MRP],[SRate],[CRate],[PRate],[HSNId],[HSNCode],[IGST],[CGST],[SGST],[Cess],[ItemType],[ROL],[Rack],[Unit],[MnfID],[Mnf],[SIncl],[PIncl],[Active],[Expiry],[SaleUnit],[CRatio],[PRS],[Composition]) VALUES(" & iItemID & ",'" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "','" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "'," & iCatID & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "''") & "'," & Val(dgv.Rows(i).Cells("MRP").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & iHSNID & ",'" & Replace(dgv.Rows(i).Cells("HSNCode").Value, "'", "''") & "'," & gtIGST & "," & gtCGST & "," & gtSGST & "," & Val(dgv.Rows(i).Cells("Cess").Value) & ",'STOCK ITEM'" & ",0,'0','" & Replace(dgv.Rows(i).Cells("Unit").Value, "'", "''") & "'," & iMnfID & ",'" & Replace(dgv.Rows(i).Cells("MNF").Value, "'", "''") & "','True','False','True','True','" & Replace(dgv.Rows(i).Cells("SaleUnit").Value, "'", "''") & "'," & Val(dgv.Rows(i).Cells("CRatio").Value) & ",'False','" & Replace(dgv.Rows(i).Cells("Composition").Value, "'", "''") & "')"
                    ' In the item row, CRate and PRate both take the PRate cell, ItemType is
                    ' always 'STOCK ITEM' with ROL 0, and the category, HSN, manufacturer and unit
                    ' names are stored as text beside their IDs.
                    If bIsItemExists = False Then
                        oDb.Execute(strQry)
                    End If
                    ' Any nonzero quantity writes stock, so a negative SOH also gets a row.
                    If Val(dgv.Rows(i).Cells("SOH").Value) <> 0 Then
                        ' Trim turns an empty cell into "", so a blank batch code or expiry fails
                        ' here without an error. This block is reached only when the batch was not
                        ' a duplicate, so every stock row goes with a batch inserted earlier in
                        ' this same row.
                        If IsDBNull(dgv.Rows(i).Cells("BatchCode").Value) = False _
                            AndAlso Trim(dgv.Rows(i).Cells("BatchCode").Value) <> "" _
                            AndAlso IsDBNull(dgv.Rows(i).Cells("ExpDate").Value) = False _
                            AndAlso Trim(dgv.Rows(i).Cells("ExpDate").Value) <> "" Then
                            ' PValue is PRate times SOH, for example 12.5 × 40 = 500. RefId and
                            ' ItemID both take the item ID, and BatchId is 0. The date is inserted
                            ' in ISO 8601 form, which the server reads the same in any culture.
                            strQry = "INSERT INTO [tblStockHistory]([StockHisId],[ParentVoucher],[VchType],[VchDate],[RefId],[ItemID],[BatchId],[BatchType],[BatchCode],[QtyIN],[QtyOut],[FreeQtyIn],[FreeQtyOut],[PRate],[SRate],[CRate],[MRP],[CostCenterId],[VchTypeID],[PValue],[ExpDate]) " & _
                            " VALUES (" & iStockHisID & ",'Opening','Opening','" & dtpDate.Value.Date.ToString("s") & "'," & iItemID & "," & iItemID & ",0,'MB','" & Replace(dgv.Rows(i).Cells("BatchCode").Value, "'", "''") & "'," & _
                            Val(dgv.Rows(i).Cells("SOH").Value) & ",0" & ",0,0," & _
                            Val(dgv.Rows(i).Cells("PRate").Value) & "," & _
                            Val(dgv.Rows(i).Cells("SRate").Value) & "," & _
                            Val(dgv.Rows(i).Cells("PRate").Value) & "," & _
                            Val(dgv.Rows(i).Cells("MRP").Value) & "," & _
                            iCCID & ",0," & Val(dgv.Rows(i).Cells("PRate").Value) * Val(dgv.Rows(i).Cells("SOH").Value) & ",'" & Replace(dgv.Rows(i).Cells("ExpDate").Value, "'", "''") & "')"
                            oDb.ExecuteQuery(strQry)
                            ' The counter advances only after an insert, so skipped rows use up no
                            ' stock history ID.
                            iStockHisID += 1
                            Application.DoEvents()
                        End If
                    End If
                End If
                ' Progress moves once per grid row, whatever happened to the row, and DoEvents
                ' runs on every 20th row.
                pb.Value += 1
                iCtr += 1
                If iCtr = 20 Then
                    Application.DoEvents()
                    iCtr = 0
                End If
            Next
            pb.Visible = False
            MsgBox("Migration Completed")
            ' The grid is cleared only after the loop completes. A run stopped by an exception
            ' leaves all rows in place, including rows already written.
            dgv.Rows.Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnLoad1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad1.Click
        getExcelFile1()
    End Sub
    ''' <summary>
    ''' Reads sheet 2 into dgv1 as ledger rows, one for each sheet row with a ledger name, and
    ''' replaces the grid's rows. When cboAccountGroup or cboDrCr holds anything other than
    ''' "&lt;NA&gt;", its value replaces that sheet column for every row. cboState only fills state
    ''' cells that are blank.
    ''' </summary>
    Sub getExcelFile1()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Dim iCtr As Integer = 0
        Dim xlApp As New Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim xlRange As Excel.Range
        xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
        ' The ledger sheet is taken by position, so it must be the second sheet; the ledger
        ' constants give its columns.
        xlWorkSheet = xlWorkBook.Sheets(2)
        xlRange = xlWorkSheet.UsedRange
        Dim iRCount, jRCount As Integer
        iRCount = xlRange.Rows.Count
        jRCount = xlRange.Columns.Count
        pb.Maximum = iRCount
        pb.Value = 0
        pb.Visible = True
        dgv1.Rows.Clear()
        For iCount = 2 To iRCount
            iCtr += 1
            If iCtr > 20 Then
                iCtr = 0
                Application.DoEvents()
            End If
            pb.Value += 1
            If xlRange.Cells(iCount, LNa).Value2 Is Nothing = False Then
                Dim iRow As Integer = dgv1.Rows.Add()
                dgv1.Rows(iRow).Cells("SlNo1").Value = iCount - 1
                Dim strLN As String = xlRange.Cells(iCount, LNa).Value2.ToString()
                strLN = strLN.PadRight(50)
                strLN = strLN.Substring(0, 50)
                dgv1.Rows(iRow).Cells("LedgerName").Value = strLN.Trim
                If xlRange.Cells(iCount, ANa).Value2 Is Nothing = False Then
                    Dim strAN As String = xlRange.Cells(iCount, ANa).Value2.ToString()
                    strAN = strAN.PadRight(100)
                    strAN = strAN.Substring(0, 100)
                    dgv1.Rows(iRow).Cells("AliasName").Value = strAN.Trim
                Else
                    ' A missing alias falls back to the trimmed ledger name.
                    dgv1.Rows(iRow).Cells("AliasName").Value = dgv1.Rows(iRow).Cells("LedgerName").Value
                End If
                If cboAccountGroup.Text = "<NA>" Then
                    ' With no override and a blank cell, the AccountGroup grid cell is left empty.
                    If xlRange.Cells(iCount, AGr).Value2 Is Nothing = False Then
                        Dim strAG As String = xlRange.Cells(iCount, AGr).Value2.ToString()
                        strAG = strAG.PadRight(50)
                        strAG = strAG.Substring(0, 50)
                        dgv1.Rows(iRow).Cells("AccountGroup").Value = strAG.Trim
                    End If
                Else
                    dgv1.Rows(iRow).Cells("AccountGroup").Value = cboAccountGroup.Text
                End If
                ' Type comes from the sheet only when cboDrCr is "<NA>", and a blank cell becomes
                ' "Cr". Export later accepts only Dr or Cr in any letter case.
                If cboDrCr.Text = "<NA>" Then
                    If xlRange.Cells(iCount, Tpe).Value2 Is Nothing = False Then
                        dgv1.Rows(iRow).Cells("Type").Value = xlRange.Cells(iCount, Tpe).Value2.ToString()
                    Else
                        dgv1.Rows(iRow).Cells("Type").Value = "Cr"
                    End If
                Else
                    dgv1.Rows(iRow).Cells("Type").Value = cboDrCr.Text
                End If
                If xlRange.Cells(iCount, OPB).Value2 Is Nothing = False Then
                    dgv1.Rows(iRow).Cells("OpBalance").Value = xlRange.Cells(iCount, OPB).Value2.ToString()
                Else
                    ' A blank balance becomes 0, and export writes opening entries only for
                    ' positive balances.
                    dgv1.Rows(iRow).Cells("OpBalance").Value = 0
                End If
                If xlRange.Cells(iCount, Sta).Value2 Is Nothing = False Then
                    Dim strState As String = xlRange.Cells(iCount, Sta).Value2.ToString()
                    strState = strState.PadRight(30)
                    strState = strState.Substring(0, 30)
                    dgv1.Rows(iRow).Cells("State").Value = strState.Trim
                Else
                    ' A filled state cell always wins. A blank one takes cboState, or the literal
                    ' default when that combo is "<NA>".
                    If cboState.Text = "<NA>" Then
                        dgv1.Rows(iRow).Cells("State").Value = "Kerala - 32"
                    Else
                        dgv1.Rows(iRow).Cells("State").Value = cboState.Text
                    End If
                End If
                ' GSTIN, address, phone numbers and email have no defaults and stay empty when
                ' blank.
                If xlRange.Cells(iCount, TRN).Value2 Is Nothing = False Then
                    Dim strGSTIN As String = xlRange.Cells(iCount, TRN).Value2.ToString()
                    strGSTIN = strGSTIN.PadRight(20)
                    strGSTIN = strGSTIN.Substring(0, 20)
                    dgv1.Rows(iRow).Cells("GSTIN").Value = strGSTIN.Trim
                End If
                If xlRange.Cells(iCount, Adr).Value2 Is Nothing = False Then
                    Dim strAddress As String = xlRange.Cells(iCount, Adr).Value2.ToString()
                    strAddress = strAddress.PadRight(200)
                    strAddress = strAddress.Substring(0, 200)
                    dgv1.Rows(iRow).Cells("Address").Value = strAddress.Trim
                End If
                If xlRange.Cells(iCount, Mob).Value2 Is Nothing = False Then
                    Dim strMobile As String = xlRange.Cells(iCount, Mob).Value2.ToString()
                    strMobile = strMobile.PadRight(20)
                    strMobile = strMobile.Substring(0, 20)
                    dgv1.Rows(iRow).Cells("MobileNo").Value = strMobile.Trim
                End If
                If xlRange.Cells(iCount, PhN).Value2 Is Nothing = False Then
                    Dim strPhNo As String = xlRange.Cells(iCount, PhN).Value2.ToString()
                    strPhNo = strPhNo.PadRight(20)
                    strPhNo = strPhNo.Substring(0, 20)
                    dgv1.Rows(iRow).Cells("PhoneNo").Value = strPhNo.Trim
                End If
                If xlRange.Cells(iCount, EId).Value2 Is Nothing = False Then
                    Dim strEmail As String = xlRange.Cells(iCount, EId).Value2.ToString()
                    strEmail = strEmail.PadRight(30)
                    strEmail = strEmail.Substring(0, 30)
                    dgv1.Rows(iRow).Cells("EmailId").Value = strEmail.Trim
                End If
                If xlRange.Cells(iCount, LCC).Value2 Is Nothing = False Then
                    Dim strCC As String = xlRange.Cells(iCount, LCC).Value2.ToString()
                    strCC = strCC.PadRight(50)
                    strCC = strCC.Substring(0, 50)
                    dgv1.Rows(iRow).Cells("LCostCenter").Value = strCC.Trim
                Else
                    ' "MAIN" and "<NONE>" are the markers that export maps to cost center ID 1 and
                    ' area ID 1.
                    dgv1.Rows(iRow).Cells("LCostCenter").Value = "MAIN"
                End If
                If xlRange.Cells(iCount, Are).Value2 Is Nothing = False Then
                    Dim strArea As String = xlRange.Cells(iCount, Are).Value2.ToString()
                    strArea = strArea.PadRight(50)
                    strArea = strArea.Substring(0, 50)
                    dgv1.Rows(iRow).Cells("Area").Value = strArea.Trim
                Else
                    dgv1.Rows(iRow).Cells("Area").Value = "<NONE>"
                End If
            End If
        Next
        pb.Visible = False
        ' Same wrapper collection and release sequence as in getExcelFile.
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
    ''' Writes each dgv1 row as a tblLedger row after resolving its account group, area and cost
    ''' center. For a positive opening balance it also adds a pair of tblAccounts entries against
    ''' ledger 1.
    ''' </summary>
    Private Sub btnExport1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport1.Click
        Try
            Dim oDb As New clsdbConnect
            pb.Visible = True
            pb.Value = 0
            pb.Maximum = dgv1.Rows.Count
            Dim iCtr As Integer = 0
            Dim iAccountID As Integer = 0
            Dim iLedgerID As Integer = 0
            ' Both counters are read once. iAccountID moves by two for each opening balance
            ' written, and iLedgerID by one for each ledger insert that Execute reports as done.
            iAccountID = oDb.GetMaxID("[AccountID]", "[tblAccounts]")
            iLedgerID = oDb.GetMaxID("[LedgerID]", "[tblLedger]")
            For i = 0 To dgv1.Rows.Count - 1
                Dim agid As Integer = 0
                ' CUSTOMER and SUPPLIER groups are not looked up: CUSTOMER is fixed at 10 and
                ' SUPPLIER at 11. Any other name is looked up, and a result of 0 skips the row
                ' with no message.
                If dgv1.Rows(i).Cells("AccountGroup").Value = "CUSTOMER" Then
                    agid = 10
                ElseIf dgv1.Rows(i).Cells("AccountGroup").Value = "SUPPLIER" Then
                    agid = 11
                Else
                    agid = oDb.GetAccountGroupID(dgv1.Rows(i).Cells("AccountGroup").Value)
                End If
                If agid = 0 Then
                Else
                    Dim sType As String = dgv1.Rows(i).Cells("Type").Value
                    Dim bIsValidType As Boolean = False
                    Dim sDrCr As String = "Cr"
                    ' Only "DR" or "CR" after upper-casing are accepted, and sDrCr is normalized
                    ' to "Dr" or "Cr" for the insert. Any other text leaves bIsValidType False,
                    ' and the row is skipped without a message.
                    If sType.ToUpper = "DR" Then
                        bIsValidType = True
                        sDrCr = "Dr"
                    End If
                    If sType.ToUpper = "CR" Then
                        bIsValidType = True
                        sDrCr = "Cr"
                    End If
                    If bIsValidType = True Then

                        ' "<NONE>" keeps area ID 1. Any other area name is looked up, and a new
                        ' area row is inserted when the lookup returns 0.
                        Dim iAreaID As Integer = 1
                        If dgv1.Rows(i).Cells("Area").Value <> "<NONE>" Then
                            iAreaID = oDb.GetAreaID(dgv1.Rows(i).Cells("Area").Value)
                        End If
                        If iAreaID = 0 Then
                            iAreaID = oDb.GetMaxID("[AreaID]", "[tblArea]")
                            Dim Strqry As String = "INSERT INTO [tblArea] ([AreaID],[Area],[Description],[Active]) VALUES(" & iAreaID & ",'" & Replace(dgv1.Rows(i).Cells("Area").Value, "'", "''") & "','','True')"
                            oDb.ExecuteQuery(Strqry)
                        End If

                        Dim iCCID As Integer = 1
                        If dgv1.Rows(i).Cells("LCostCenter").Value <> "MAIN" Then
                            iCCID = oDb.GetCCID(dgv1.Rows(i).Cells("LCostCenter").Value)
                        End If
                        If iCCID = 0 Then
                            iCCID = oDb.GetMaxID("[CostCenterId]", "[tblCostCenter]")
                            Dim Strqry As String = "INSERT INTO [tblCostCenter] ([CostCenterId],[CostCenter],[Description],[Active]) VALUES (" & iCCID & ",'" & Replace(dgv1.Rows(i).Cells("LCostCenter").Value, "'", "''") & "','','True')"
                            oDb.ExecuteQuery(Strqry)
                        End If
                        ' LedgerName and AliasName are stored in upper case. Country is fixed to
                        ' 'India', the price list to '<NONE>', and the credit fields to 0.
                        ' CostCenterIds holds the cost center ID as quoted text.
                        Dim strSQL As String = "INSERT INTO [tblLedger]([LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance],[CreditLimit],[CreditDays],[DiscountPer],[Address],[PhoneNo],[MobileNo],[EmailId],[GSTIN],[AreaID],[Area],[Description],[Active],[Country],[State],[PriceListId],[PriceList],[Points],[CS],[CostCenterIds])" & _
                                               " VALUES (" & iLedgerID & ",'" & Replace(dgv1.Rows(i).Cells("LedgerName").Value.ToString.ToUpper, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("AliasName").Value.ToString.ToUpper, "'", "''") & "'," & agid & ",'" & Replace(dgv1.Rows(i).Cells("AccountGroup").Value, "'", "''") & "','" & sDrCr & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & ",0,0,0" & ",'" & Replace(dgv1.Rows(i).Cells("Address").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("PhoneNo").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("MobileNo").Value, "'", "''") & "'" & ",'" & Replace(dgv1.Rows(i).Cells("EmailId").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("GSTIN").Value, "'", "''") & "'" & "," & iAreaID & ",'" & Replace(dgv1.Rows(i).Cells("Area").Value, "'", "''") & "'," & "'','True','India','" & Replace(dgv1.Rows(i).Cells("State").Value, "'", "''") & "',0,'<NONE>',0,'False','" & iCCID & "')"
                        ' A failed insert leaves iLedgerID unchanged, so the next ledger reuses
                        ' that ID, and no opening entries are written for this row.
                        If (oDb.Execute(strSQL)) Then
                            ' Only positive balances produce entries; a zero or negative balance
                            ' writes the ledger alone.
                            If Val(dgv1.Rows(i).Cells("OpBalance").Value) > 0 Then
                                ' Ledger ID 1 is the fixed other side of every opening balance.
                                Dim iOpLedgerID As Integer = 1
                                Dim sLedgerName As String = dgv1.Rows(i).Cells("LedgerName").Value
                                Dim sParticulars As String = "Opening Balance"
                                Dim sParticulars1 As String = "To " & sLedgerName
                                Dim strDr As String = "[AmountD]"
                                Dim strCr As String = "[AmountC]"
                                ' The amount column for each row depends on the type. For Cr, the
                                ' first row puts the balance in AmountD and the second in AmountC,
                                ' and for Dr the two swap. Example: a Cr balance of 500 gives row
                                ' one (DrLID 1, CrLID the ledger) with AmountD 500, and row two
                                ' (DrLID the ledger, CrLID 1) with AmountC 500.
                                If (sDrCr.ToUpper = "CR") Then
                                Else
                                    strDr = "[AmountC]"
                                    strCr = "[AmountD]"
                                End If
                                ' VchId takes the ledger ID, and TrDate is dtpDate in the sortable
                                ' "s" format. Particulars is "To " plus the ledger name, and
                                ' Particulars1 holds the bare name.
                                strSQL = "INSERT INTO [tblAccounts]  ([AccountID],[VchNo],[TrType],[ParentVoucher],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & strDr & ",[VchId],[Set],[CostCenterId],[VchTypeId],[RefId],[SalesManID],[Narration],[Particulars2],[BillNarration]) VALUES(" & iAccountID & ",'','OpeningBalance','OpeningBalance','" & dtpDate.Value.Date.ToString("s") & "'," & iOpLedgerID & ",'Dr'," & iLedgerID & ",'" & Replace(sParticulars1, "'", "''") & "','" & Replace(sLedgerName, "'", "''") & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & "," & iLedgerID & ",0," & iCCID & ",0,0,1,'','','')"
                                oDb.ExecuteQuery(strSQL)
                                iAccountID += 1
                                ' Second row of the pair: the ledger and ledger 1 are swapped and
                                ' Particulars is "Opening Balance". iAccountID advances after each
                                ' row, so the pair takes two consecutive IDs.
                                strSQL = "INSERT INTO [tblAccounts]  ([AccountID],[VchNo],[TrType],[ParentVoucher],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & strCr & ",[VchId],[Set],[CostCenterId],[VchTypeId],[RefId],[SalesManID],[Narration],[Particulars2],[BillNarration]) VALUES(" & iAccountID & ",'','OpeningBalance','OpeningBalance','" & dtpDate.Value.Date.ToString("s") & "'," & iLedgerID & ",'Cr'," & iOpLedgerID & ",'" & Replace(sParticulars, "'", "''") & "','" & Replace(sLedgerName, "'", "''") & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & "," & iLedgerID & ",0," & iCCID & ",0,0,1,'','','')"
                                oDb.ExecuteQuery(strSQL)
                                iAccountID += 1
                                Application.DoEvents()
                            End If
                            iLedgerID += 1
                        End If
                    End If
                End If
                pb.Value += 1
                iCtr += 1
                If iCtr = 20 Then
                    Application.DoEvents()
                    iCtr = 0
                End If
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
    ''' Sets every option combo to its first entry, then lists company codes from the setup
    ''' database. Setting cboCompany.SelectedIndex raises SelectedIndexChanged, which loads that
    ''' company's name and financial year. With no companies, setting index 0 throws and only the
    ''' message is shown.
    ''' </summary>
    Private Sub DataMigration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboAccountGroup.SelectedIndex = 0
        cboDrCr.SelectedIndex = 0
        cboBaseGroup.SelectedIndex = 0
        cboState.SelectedIndex = 0

        Try
            Dim obcl As New clsServerConnect
            Dim strQry As String
            ' Sorting by CompanyID makes the lowest-ID company the one selected at start-up.
            strQry = "SELECT [CompanyCode],[CompanyName] FROM [TPPSETUP].[dbo].[tblCompany] ORDER BY [CompanyID]"
            Dim dtb As DataTable = obcl.GetDataTable(strQry)
            For Each dr As DataRow In dtb.Rows
                cboCompany.Items.Add(dr("CompanyCode").ToString)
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
    ''' Reads sheet 3 into dgv2, taking column 1 as the account group name and column 2 as its base
    ''' group. Any cboBaseGroup value other than "&lt;NA&gt;" overrides column 2 for every row.
    ''' Otherwise a blank column-2 cell stores "&lt;NA&gt;" itself, and btnExport2_Click skips such
    ''' rows.
    ''' </summary>
    Sub getExcelFile2()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file")
            Exit Sub
        End If
        Dim xlApp As New Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim xlRange As Excel.Range
        xlWorkBook = xlApp.Workbooks.Open(txtPath.Text)
        xlWorkSheet = xlWorkBook.Sheets(3)
        xlRange = xlWorkSheet.UsedRange
        Dim iRCount, jRCount As Integer
        iRCount = xlRange.Rows.Count
        jRCount = xlRange.Columns.Count
        pb.Maximum = iRCount
        pb.Value = 0
        pb.Visible = True
        dgv2.Rows.Clear()
        For iCount = 2 To iRCount
            pb.Value += 1
            If xlRange.Cells(iCount, 1).Value2 Is Nothing = False Then
                Dim iRow As Integer = dgv2.Rows.Add()
                dgv2.Rows(iRow).Cells("SlNo2").Value = (iCount - 1)
                Dim strLN As String = xlRange.Cells(iCount, 1).Value2.ToString()
                strLN = strLN.PadRight(50)
                strLN = strLN.Substring(0, 50)
                dgv2.Rows(iRow).Cells("AccountGroup1").Value = strLN.Trim
                If cboBaseGroup.Text = "<NA>" Then
                    If xlRange.Cells(iCount, 2).Value2 Is Nothing = False Then
                        dgv2.Rows(iRow).Cells("BaseGroup").Value = xlRange.Cells(iCount, 2).Value2.ToString()
                    Else
                        dgv2.Rows(iRow).Cells("BaseGroup").Value = cboBaseGroup.Text
                    End If
                Else
                    dgv2.Rows(iRow).Cells("BaseGroup").Value = cboBaseGroup.Text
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
    ''' Inserts each dgv2 row that has a base group as a new account group.
    ''' </summary>
    Private Sub btnExport2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport2.Click
        Try
            Dim oDb As New clsdbConnect
            pb.Visible = True
            pb.Value = 0
            pb.Maximum = dgv2.Rows.Count
            For i = 0 To dgv2.Rows.Count - 1
                Dim sbg As String = dgv2.Rows(i).Cells("BaseGroup").Value
                ' Both "<NA>" and "" skip the row. An empty cell also counts as equal to "" in VB
                ' string comparison, so it is skipped too.
                If sbg <> "<NA>" AndAlso sbg <> "" Then
                    ' The ID comes from GetMaxID for each row and is raised to 101 when it is 100
                    ' or lower: a result of 12 becomes 101, and 150 is used as is. New groups
                    ' therefore stay clear of IDs 10 and 11, which btnExport1_Click uses for
                    ' CUSTOMER and SUPPLIER.
                    Dim agid As Integer = oDb.GetMaxID("AccountGroupID", "tblAccountGroup")
                    If (agid > 100) Then
                    Else
                        agid = 101
                    End If
                    Dim strSQL As String = "INSERT INTO [tblAccountGroup] ([AccountGroupID],[AccountGroup],[BaseGroup],[Active]) " & _
                       " VALUES(" & agid & ",'" & Replace(dgv2.Rows(i).Cells("AccountGroup1").Value, "'", "''") & "','" & Replace(dgv2.Rows(i).Cells("BaseGroup").Value, "'", "''") & "','True')"
                    ' The result of Execute is not checked; the next row reads a fresh ID from
                    ' GetMaxID.
                    oDb.Execute(strSQL)
                End If
                pb.Value += 1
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
    ''' Only .xls and .xlsx files are offered, and a cancelled dialog leaves the current path
    ''' unchanged.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim fileSelected As New OpenFileDialog
        fileSelected.Filter = "XL Files|*.xls;*.xlsx"
        fileSelected.Title = "Select a XL File"
        If fileSelected.ShowDialog() = DialogResult.OK Then
            txtPath.Text = fileSelected.FileName
        End If
    End Sub

    Private Sub cboCompany_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCompany.SelectedIndexChanged
        Dim obcl As New clsServerConnect
        Dim strQry As String
        ' The database name is TPP plus the chosen code, with ] doubled so the code stays inside
        ' the bracketed name.
        strQry = "SELECT [CompanyId],[CompanyCode],[CompanyName],[FyStartDate],[FyEndDate],[BatchCode] " & _
                 " FROM [TPP" & Replace(cboCompany.Text, "]", "]]") & "].[dbo].[tblCompanyMaster]"
        Dim dtb As New DataTable
        dtb = obcl.GetDataTable(strQry)
        Dim CompanyName As String = "DEMO COMPANY"
        Dim dtPeriodFrom As DateTime = Now
        Dim dtPeriodTo As DateTime = Now
        ' The last row read wins. With no rows, the title shows "DEMO COMPANY" and the current
        ' date for both ends of the period.
        For Each dr As DataRow In dtb.Rows
            CompanyName = dr("CompanyName")
            dtPeriodFrom = dr("FyStartDate")
            dtPeriodTo = dr("FyEndDate")
        Next
        Me.Text = "DMT (PHARMACY) [" & CompanyName & "] From [" & dtPeriodFrom.ToString("dd-MMM-yyyy") & "] To [" & dtPeriodTo.ToString("dd-MMM-yyyy") & "]"
        ' The financial-year start becomes dtpDate's value. Every opening stock row and opening
        ' balance entry uses that value as its date, and DatabaseName is set to the same
        ' TPP-prefixed name.
        dtpDate.Value = dtPeriodFrom
        DatabaseName = "TPP" & cboCompany.Text
    End Sub
End Class
