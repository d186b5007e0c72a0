' Loads three sheets of a chosen workbook through Excel interop into three grids, then writes each
' grid into the selected company's database. Sheet 1 holds items, sheet 2 holds ledgers and sheet
' 3 holds account groups. Each sheet has a Load button that fills its grid and an Export button
' that turns the grid rows into INSERT statements run through clsdbConnect. The grids are the only
' hand-off between the two steps, so a sheet must be loaded before it is exported, and any edits
' made in a grid are what get written. The company combo, filled on form load, sets the opening
' date used on stock and voucher rows, the batch and MRP check boxes, and DatabaseName.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' Form holding the column constants for the item and ledger sheets plus the load and export
''' handlers. The account group sheet is read with literal columns 1 and 2 instead of constants.
''' </summary>
Public Class DataMigration
    ' COLUMN NAMES OF THE EXCEL SHEET 
    ' DEFINING INTEGER WILL REQUIRE CHANGE WHEN EXCEL SHEET COLUMN CHANGED
    'ITEM IS SHEET INDEX 1
    Public Const ICo As Integer = 1 ' ITEM CODE
    ''' <summary>
    ''' Each item column is the one before it plus one, so inserting a sheet column means shifting
    ''' every constant after it.
    ''' </summary>
    Public Const INa As Integer = ICo + 1 ' ITEM NAME
    Public Const Cat As Integer = INa + 1 ' CATEGORY
    Public Const PRat As Integer = Cat + 1 ' PRATE
    Public Const SRat As Integer = PRat + 1 ' SRATE
    Public Const MRP1 As Integer = SRat + 1 ' MRP
    Public Const Unt As Integer = MRP1 + 1 ' UNIT
    Public Const HSN As Integer = Unt + 1 '  HSN CODE
    Public Const GPer As Integer = HSN + 1 '  GST(%)
    Public Const Ces As Integer = GPer + 1 '  CESS(%)
    Public Const Mnf1 As Integer = Ces + 1 '  MANUFACTURER
    Public Const SOH1 As Integer = Mnf1 + 1 '  OPENING STOCK
    Public Const BCT As Integer = SOH1 + 1 '  BATCH TYPE
    Public Const BCo As Integer = BCT + 1 '  Batch Code
    Public Const PNo As Integer = BCo + 1 '  PLU no
    Public Const Des As Integer = PNo + 1 ' DESCRIPTION

    'LEDGER IS SHEET INDEX 2
    Public Const LNa As Integer = 1 '  Ledger Name
    Public Const ANa As Integer = 2 '  Alias Name
    Public Const AGr As Integer = 3 '  Account Group
    Public Const Tpe As Integer = 4 '  Type
    Public Const OPB As Integer = 5 '  Opening Balance
    Public Const TRN As Integer = 6 '  GSTIN
    Public Const Adr As Integer = 7 '  Address
    Public Const Mob As Integer = 8 '  MobileNo  
    Public Const PhN As Integer = 9 '  PhoneNo  
    Public Const EId As Integer = 10 '  EMailId  


    ''' <summary>
    ''' Load button for sheet 1 (items); getExcelFile does all the work.
    ''' </summary>
    Private Sub btnLoad_Click(sender As System.Object, e As System.EventArgs) Handles btnLoad.Click
        getExcelFile()
    End Sub
    ''' <summary>
    ''' Reads sheet 1 from row 2 onward into dgv, treating row 1 as headers, and adds one grid row
    ''' per sheet row whose item code is not blank. Text fields are cut to a fixed width and most
    ''' blank fields get defaults, so the export finds a value in nearly every cell; BatchCode,
    ''' PLUNo and Description stay empty when blank. Any exception in the read is shown in a message
    ''' box.
    ''' </summary>
    Sub getExcelFile()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file") : Exit Sub
        End If
        Try
            Dim count As Integer = 0
            Dim oXL As Microsoft.Office.Interop.Excel.Application
            Dim oWB As Microsoft.Office.Interop.Excel.Workbook
            Dim oSheet As Microsoft.Office.Interop.Excel._Worksheet
            Dim oRange As Microsoft.Office.Interop.Excel.Range
            oXL = New Microsoft.Office.Interop.Excel.Application()
            ' The path comes from txtPath, set by btnBrowse or typed by hand.
            oWB = oXL.Workbooks.Open(txtPath.Text)
            oSheet = oWB.Sheets(1)
            oRange = oSheet.UsedRange
            Dim rw As Integer = oRange.Rows.Count
            Dim cl As Integer = oRange.Columns.Count
            ' The loop runs from 2 to rw, making rw - 1 steps, so the bar stops one short of
            ' Maximum; for example, rw = 101 gives 100 steps on a maximum of 101.
            pb.Maximum = rw
            pb.Value = 0
            lblStatus.Text = ""
            pb.Visible = True
            ' Clearing first makes a reload replace the grid rather than append to it.
            dgv.Rows.Clear()
            For i As Integer = 2 To rw 'START FROM ROW 2    
                count += 1
                ' count reaches 11 before it resets, so messages are pumped every 11 rows, which
                ' keeps the form and progress bar painting during a long read.
                If count > 10 Then
                    count = 0 : Application.DoEvents()
                End If
                pb.Value += 1 : lblStatus.Text = i.ToString + "/" + rw.ToString
                '1. ItemCode -- Text
                If oRange.Cells(i, ICo).Value2 IsNot Nothing Then
                    Dim r As Integer = dgv.Rows.Add()
                    ' SlNo is the sheet row less the header, so row 2 shows 1 and skipped rows
                    ' leave gaps in the numbering.
                    dgv.Rows(r).Cells("SlNo").Value = i - 1
                    Dim s As String = oRange.Cells(i, ICo).Value2.ToString
                    ' Padding and then cutting caps the length at 50 without throwing on short
                    ' text. For example, "A12" pads to 50 and trims back to "A12", while a
                    ' 60-character code keeps only its first 50.
                    s = s.PadRight(50) : s = s.Substring(0, 50)
                    dgv.Rows(r).Cells("ItemCode").Value = s.Trim
                    '2. ItemName
                    If oRange.Cells(i, INa).Value2 IsNot Nothing Then
                        Dim sName As String = oRange.Cells(i, INa).Value2.ToString
                        sName = sName.PadRight(100) : sName = sName.Substring(0, 100)
                        dgv.Rows(r).Cells("ItemName").Value = sName.Trim
                    Else
                        ' A missing name falls back to the item code already stored in this row.
                        dgv.Rows(r).Cells("ItemName").Value = dgv.Rows(r).Cells("ItemCode").Value
                    End If
                    '3. Category
                    If oRange.Cells(i, Cat).Value2 IsNot Nothing Then
                        Dim sCategory As String = oRange.Cells(i, Cat).Value2.ToString
                        sCategory = sCategory.PadRight(50) : sCategory = sCategory.Substring(0, 50)
                        dgv.Rows(r).Cells("Category").Value = sCategory.Trim
                    Else
                        ' <NONE> is a marker the export checks so that it keeps category ID 1
                        ' instead of looking one up.
                        dgv.Rows(r).Cells("Category").Value = "<NONE>"
                    End If
                    '4. P.Rate
                    If oRange.Cells(i, PRat).Value2 IsNot Nothing Then
                        ' Rates are stored as the cell's text and blank cells get 0; the export
                        ' turns them into numbers with Val, so "12.5" becomes 12.5.
                        dgv.Rows(r).Cells("PRate").Value = oRange.Cells(i, PRat).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("PRate").Value = 0
                    End If
                    '5. S.Rate
                    If oRange.Cells(i, SRat).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("SRate").Value = oRange.Cells(i, SRat).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("SRate").Value = 0
                    End If
                    '6. MRP
                    If oRange.Cells(i, MRP1).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("MRP").Value = oRange.Cells(i, MRP1).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("MRP").Value = 0
                    End If
                    '7. Unit
                    If oRange.Cells(i, Unt).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("Unit").Value = oRange.Cells(i, Unt).Value2.ToString
                    Else
                        ' A blank unit becomes BASIC, which the export writes straight into the
                        ' item's Unit column.
                        dgv.Rows(r).Cells("Unit").Value = "BASIC"
                    End If
                    '8. HSNCode
                    If oRange.Cells(i, HSN).Value2 IsNot Nothing Then
                        Dim sHSN As String = oRange.Cells(i, HSN).Value2.ToString
                        sHSN = sHSN.PadRight(10) : sHSN = sHSN.Substring(0, 10)
                        dgv.Rows(r).Cells("HSNCode").Value = sHSN.Trim
                    Else
                        ' The HSN code is cut to 10 characters; <NONE> makes the export keep HSN
                        ' ID 1.
                        dgv.Rows(r).Cells("HSNCode").Value = "<NONE>"
                    End If
                    '9. GST
                    If oRange.Cells(i, GPer).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("GST").Value = oRange.Cells(i, GPer).Value2.ToString
                    Else
                        ' A blank GST cell gives "0", which makes IGST, CGST and SGST all 0 at
                        ' export.
                        dgv.Rows(r).Cells("GST").Value = "0"
                    End If
                    '10. Cess
                    If oRange.Cells(i, Ces).Value2 IsNot Nothing Then
                        dgv.Rows(r).Cells("Cess").Value = oRange.Cells(i, Ces).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("Cess").Value = "0"
                    End If
                    '11 Manufacture
                    If oRange.Cells(i, Mnf1).Value2 IsNot Nothing Then
                        Dim sMnf As String = oRange.Cells(i, Mnf1).Value2.ToString
                        sMnf = sMnf.PadRight(50) : sMnf = sMnf.Substring(0, 50)
                        dgv.Rows(r).Cells("MNF").Value = sMnf.Trim
                    Else
                        dgv.Rows(r).Cells("MNF").Value = "<NONE>"
                    End If
                    '12. Stock On Hand (OPENING STOCK)
                    If oRange.Cells(i, SOH1).Value2 IsNot Nothing Then
                        ' Opening stock keeps its sign; at export a positive value is written as
                        ' stock in and a negative one as stock out.
                        dgv.Rows(r).Cells("SOH").Value = oRange.Cells(i, SOH1).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("SOH").Value = 0
                    End If
                    '13. Barcode Type (Batch Type)  0 or 1 or 2
                    If oRange.Cells(i, BCT).Value2 IsNot Nothing Then
                        ' The barcode type is kept as text. The export maps 1 to MNF, 2 to WS and
                        ' anything else, including this default 0, to Normal.
                        dgv.Rows(r).Cells("BarcodeType").Value = oRange.Cells(i, BCT).Value2.ToString
                    Else
                        dgv.Rows(r).Cells("BarcodeType").Value = 0
                    End If
                    '14 Batch Code
                    If oRange.Cells(i, BCo).Value2 IsNot Nothing Then
                        ' The batch code is cut to 30 characters. Leaving the cell empty when
                        ' blank is what makes the export skip batch handling for the row.
                        Dim sBatch As String = oRange.Cells(i, BCo).Value2.ToString
                        sBatch = sBatch.PadRight(30) : sBatch = sBatch.Substring(0, 30)
                        dgv.Rows(r).Cells("BatchCode").Value = sBatch.Trim
                    End If
                    '15 PLU no
                    If oRange.Cells(i, PNo).Value2 IsNot Nothing Then
                        ' The PLU number is read for every row but is only written to the item
                        ' when its batch type is WS.
                        dgv.Rows(r).Cells("PLUNo").Value = oRange.Cells(i, PNo).Value2.ToString
                    End If
                    '16 Description
                    If oRange.Cells(i, Des).Value2 IsNot Nothing Then
                        Dim sDesc As String = oRange.Cells(i, Des).Value2.ToString
                        ' The description is cut to 200 characters and stays empty when blank.
                        sDesc = sDesc.PadRight(200) : sDesc = sDesc.Substring(0, 200)
                        dgv.Rows(r).Cells("Description").Value = sDesc.Trim
                    End If

                End If
            Next
            pb.Visible = False : lblStatus.Text = ""
            ' Cleanup forces a collection, releases the range and sheet, closes the workbook, and
            ' only then quits Excel, releasing each COM reference so the Excel process can end.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            If Marshal.IsComObject(oRange) Then Marshal.ReleaseComObject(oRange) 'RELEASE
            If Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet) 'RELEASE
            ' The workbook belongs to oXL, so it is closed before that instance quits.
            oWB.Close() 'CLOSE WORKBOOK
            If Marshal.IsComObject(oWB) Then Marshal.ReleaseComObject(oWB) 'RELEASE 
            oXL.Quit()
            If Marshal.IsComObject(oXL) Then Marshal.ReleaseComObject(oXL) 'RELEASE
        Catch ex As Exception
            ' A failure anywhere in the read is shown as a message; rows already added stay in the
            ' grid.
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Writes each dgv row into the item, batch, category, manufacturer, HSN and stock history
    ''' tables. For each row it finds or creates the item ID and handles the batch code. Unless the
    ''' row is skipped, it then resolves category, manufacturer and HSN IDs (creating missing ones),
    ''' inserts the item if it is new, and records opening stock. All SQL is built by concatenation,
    ''' with apostrophes in text values doubled or removed.
    ''' </summary>
    Private Sub btnExport_Click(sender As System.Object, e As System.EventArgs) Handles btnExport.Click

        Dim cn As New clsdbConnect

        pb.Visible = True
        pb.Value = 0 : pb.Maximum = dgv.Rows.Count
        Dim count As Integer = 0

        ' StockHisID is read once and then raised by one for each stock row this loop writes, so
        ' the IDs from one run are consecutive from that starting value.
        Dim StockHisID As Integer = cn.GetMaxID("[StockHisId]", "[tblStockHistory]")

        Dim sqlItem As String = ""
        For i As Integer = 0 To dgv.Rows.Count - 1

            Dim ItemID As Integer = 0, IsExist As Boolean = False
            ' An existing item code reuses its ID and later skips the item INSERT, but its batch,
            ' category, HSN and stock rows are still processed. A new code takes the result of
            ' cn.GetMaxID as its ID.
            If cn.isExist("SELECT [ItemCode] FROM [tblItemMaster] WHERE [ItemCode] ='" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "'") Then
                ItemID = cn.GetItemID(dgv.Rows(i).Cells("ItemCode").Value)
                IsExist = True
            Else
                ItemID = cn.GetMaxID("[ItemID]", "[tblItemMaster]")
                IsExist = False
            End If
            '------------------BATCHTYPE---------------------------
            Dim BatchCode As String = dgv.Rows(i).Cells("BatchCode").Value
            Dim BatchType As String = "Normal"
            ' Val reads the cell text as a number; for example, "2" gives 2, which selects WS
            ' below, and text that is not a number gives 0, which leaves Normal.
            If Val(dgv.Rows(i).Cells("BarcodeType").Value) = 1 Then
                BatchType = "MNF"
            End If
            If Val(dgv.Rows(i).Cells("BarcodeType").Value) = 2 Then
                BatchType = "WS"
            End If
            Dim IsSkip As Boolean = False
            ' Only a non-blank batch code is looked up; the result decides between creating a new
            ' batch and deciding whether to skip the whole row.
            If BatchCode <> "" Then
                Dim BatchID As Integer = cn.GetBatchID(dgv.Rows(i).Cells("BatchCode").Value)
                ' A result of 0 is taken to mean no batch has this code. A new tblBatch row is
                ' then written with an ID from GetMaxID, CRate set equal to PRate, and the item's
                ' code and name.
                If BatchID = 0 Then
                    BatchID = cn.GetMaxID("BatchId", "tblBatch")
                    sqlItem = "INSERT INTO [tblBatch] ([BatchId],[BatchType],[AN],[BatchCode],[ItemID],[PRate],[CRate],[SRate],[MRP],[Active],[ItemCode],[ItemName],[Rack],[ExpDate],[iActive])" & _
                        " VALUES (" & BatchID & ",'" & BatchType & "',0,'" & Replace(BatchCode, "'", "''") & "'," & ItemID & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("MRP").Value) & ",'True',N'" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "',N'" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "','0','','True')"
                    cn.ExecuteQuery(sqlItem)
                Else
                    'If not Exists Batch for id only- skip ;if exist- check if bacthcode is already assigned for another Item or not
                    If chkMMRP.Checked Then
                        If Not cn.isBatchDupicate(ItemID, dgv.Rows(i).Cells("BatchCode").Value) Then

                        Else
                            MsgBox("Batchcode assigned for another Item;Skip this Item")
                            IsSkip = True
                        End If
                    Else
                        MsgBox("Batchcode already exist;Skip this Item")
                        IsSkip = True
                    End If
                End If
            End If
            '--------------END--------------------------------------
            If Not IsSkip Then
                ' A category of <NONE> keeps ID 1; a named category is looked up, and a result of
                ' 0 creates a new row with an ID from GetMaxID. Apostrophes are removed from the
                ' name for both the lookup and the insert, while the item row later stores the
                ' name with apostrophes doubled.
                Dim CategoryID As Integer = 1
                If dgv.Rows(i).Cells("Category").Value <> "<NONE>" Then
                    CategoryID = cn.GetCategoryID(Replace(dgv.Rows(i).Cells("Category").Value, "'", ""))
                End If
                If CategoryID = 0 Then
                    CategoryID = cn.GetMaxID("[CategoryID]", "[tblCategories]")
                    sqlItem = "INSERT INTO [tblCategories] ([CategoryID],[Category],[Description],[Active]) VALUES(" & CategoryID & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "") & "','','True')"
                    cn.ExecuteQuery(sqlItem)
                End If
                '--------------------------------------------------------------
                Dim MnfID As Integer = 1
                ' Manufacturers follow the same rule as categories: ID 1 for <NONE>, a lookup
                ' otherwise, and a new tblMnf row when the lookup returns 0.
                If dgv.Rows(i).Cells("MNF").Value <> "<NONE>" Then
                    MnfID = cn.GetMnfID(Replace(dgv.Rows(i).Cells("Mnf").Value, "'", ""))
                End If
                If MnfID = 0 Then
                    MnfID = cn.GetMaxID("[MnfId]", "[tblMnf]")
                    sqlItem = "INSERT INTO [tblMnf]([MnfId],[Mnf],[Description],[Active]) VALUES(" & MnfID & ",'" & Replace(dgv.Rows(i).Cells("Mnf").Value, "'", "") & "','','True')"
                    cn.ExecuteQuery(sqlItem)
                End If
                '----------------------------------------------------------------------------
                Dim TotalGST As Double = Val(dgv.Rows(i).Cells("GST").Value), IGSTPer As Double = TotalGST, CGSTPer As Double = TotalGST / 2, SGSTPer As Double = TotalGST / 2

                ' HSN follows the same pattern: 1 for <NONE>, a lookup otherwise, and a new row
                ' when the lookup gives 0. A newly created HSN row takes this row's GST and Cess
                ' rates, while an existing HSN row is left as stored; the item itself still gets
                ' this row's rates.
                Dim HSNID As Integer = 1
                If dgv.Rows(i).Cells("HSNCode").Value <> "<NONE>" Then
                    HSNID = cn.GetHSNID(dgv.Rows(i).Cells("HSNCode").Value)
                End If
                If HSNID = 0 Then
                    HSNID = cn.GetMaxID("[HSNId]", "[tblHSN]")
                    sqlItem = "INSERT INTO [tblHSN] ([HSNId],[HSNCode],[GSTPer],[IGSTPer],[SGSTPer],[CGSTPer],[CessPer],[CCessPer],[Description],[Active],[Slab]) " & _
                              " VALUES(" & HSNID & ",'" & Replace(dgv.Rows(i).Cells("HSNCode").Value, "'", "''") & "'," & TotalGST & "," & IGSTPer & "," & SGSTPer & "," & CGSTPer & "," & Val(dgv.Rows(i).Cells("Cess").Value) & ",0,'','True','False')"

                    cn.ExecuteQuery(sqlItem)
                End If
                '-------------------------------------------------------------------------
                Dim ItemBatchCode As String = ""
                ' The batch code goes onto the item only for MNF and WS types, and the PLU number
                ' only for WS. Normal items get empty strings in both columns.
                If BatchType <> "Normal" Then
                    ItemBatchCode = dgv.Rows(i).Cells("BatchCode").Value
                End If
                Dim ItemPLUNo As String = ""
                If BatchType = "WS" Then
                    ItemPLUNo = dgv.Rows(i).Cells("PLUNO").Value
                End If

                '-PREPARE ITEM QUERY & INSERT
                sqlItem = "INSERT INTO [tblItemMaster] ([ItemID],[ItemCode],[ItemName],[CategoryID],[Category],[MRP],[SRate],[CRate],[PRate],[Unit],[HSNId],[HSNCode],[IGST],[CGST],[SGST],[Cess],[CCess],[ItemType],[RawMaterial],[ROL],[Rack],[MnfID],[Mnf],[BarCodeType],[BatchCode],[PLUNo],[Description],[SIncl],[PIncl],[Active],[Expiry],[Slab]) " & _
                        "VALUES(" & ItemID & ",N'" & Replace(dgv.Rows(i).Cells("ItemCode").Value, "'", "''") & "',N'" & Replace(dgv.Rows(i).Cells("ItemName").Value, "'", "''") & "'," & CategoryID & ",'" & Replace(dgv.Rows(i).Cells("Category").Value, "'", "''") & "'," & Val(dgv.Rows(i).Cells("MRP").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & ",'" & Replace(dgv.Rows(i).Cells("Unit").Value, "'", "''") & "'," & HSNID & ",'" & Replace(dgv.Rows(i).Cells("HSNCode").Value, "'", "''") & "'," & IGSTPer & "," & CGSTPer & "," & SGSTPer & "," & Val(dgv.Rows(i).Cells("Cess").Value) & ",0,'STOCK ITEM'" & _
                        ",'False',0,'0'," & MnfID & ",'" & Replace(dgv.Rows(i).Cells("MNF").Value, "'", "''") & "','" & BatchType & "','" & Replace(ItemBatchCode, "'", "''") & "','" & Replace(ItemPLUNo, "'", "''") & "',N'" & Replace(dgv.Rows(i).Cells("Description").Value, "'", "''") & "','True','False','True','False','False')"
                ' The statement is built for every row but is run only for new item codes, so an
                ' existing item's master row is not changed by this export.
                If IsExist = False Then
                    cn.Execute(sqlItem)
                End If
                'VOUCHER INSERT
                If Val(dgv.Rows(i).Cells("SOH").Value) <> 0 Then
                    Dim OutQty As Double = 0, QtyIN As Double = 0
                    ' The sign of SOH picks the column, and Math.Abs stores a positive quantity:
                    ' -5 gives QtyIN 0 and QtyOut 5, while 5 gives QtyIN 5 and QtyOut 0. PValue
                    ' keeps the sign; for example, PRate 10 with SOH -5 gives -50.
                    If Val(dgv.Rows(i).Cells("SOH").Value) > 0 Then
                        QtyIN = Val(dgv.Rows(i).Cells("SOH").Value)
                    End If
                    If Val(dgv.Rows(i).Cells("SOH").Value) < 0 Then
                        OutQty = Val(dgv.Rows(i).Cells("SOH").Value)
                    End If
                    ' The date is written as ISO 8601 text, which the database reads the same in
                    ' any culture. RefId and ItemID both carry the item ID, and BatchId is always 0.
                    sqlItem = "INSERT INTO [tblStockHistory]([StockHisId],[VchType],[VchDate],[RefId],[ItemID],[BatchId],[BatchType],[BatchCode],[QtyIN],[QtyOut],[FreeQtyIn],[FreeQtyOut],[PRate],[SRate],[CRate],[MRP],[PValue]) " & _
                               " VALUES (" & StockHisID & ",'Opening','" & dtpDate.Value.Date.ToString("s") & "'," & ItemID & "," & ItemID & ",0,'" & BatchType & "','" & Replace(dgv.Rows(i).Cells("BatchCode").Value, "'", "''") & "'," & Math.Abs(QtyIN) & "," & Math.Abs(OutQty) & ",0,0," & _
                               Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("SRate").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) & "," & Val(dgv.Rows(i).Cells("MRP").Value) & "," & Val(dgv.Rows(i).Cells("PRate").Value) * Val(dgv.Rows(i).Cells("SOH").Value) & ")"
                    ' The ID is raised only after a stock row is written, so rows without stock
                    ' use no ID.
                    cn.ExecuteQuery(sqlItem) : StockHisID += 1 : Application.DoEvents()
                End If
            End If

            ' Messages are pumped every 20 rows as well as after each stock insert.
            pb.Value += 1 : count += 1
            If count = 20 Then
                Application.DoEvents() : count = 0
            End If
        Next
        pb.Visible = False
        MsgBox("Migration Completed")
        ' Clearing the grid means a second click without reloading writes nothing.
        dgv.Rows.Clear()
    End Sub
    ''' <summary>
    ''' Load button for sheet 2 (ledgers).
    ''' </summary>
    Private Sub btnLoad1_Click(sender As System.Object, e As System.EventArgs) Handles btnLoad1.Click
        getExcelFile1()
    End Sub

    ''' <summary>
    ''' Reads sheet 2 from row 2 into dgv1, adding one grid row per non-blank ledger name.
    ''' cboAccountGroup and cboDrCr can force the group and the Dr/Cr type for every row; at
    ''' &lt;NA&gt;, the sheet's own columns are used.
    ''' </summary>
    Sub getExcelFile1()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file") : Exit Sub
        End If
        Dim oXL As Microsoft.Office.Interop.Excel.Application
        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim oRange As Microsoft.Office.Interop.Excel.Range
        oXL = New Microsoft.Office.Interop.Excel.Application()
        oWB = oXL.Workbooks.Open(txtPath.Text)
        oSheet = oWB.Sheets(2)
        oRange = oSheet.UsedRange
        Dim rw As Integer = oRange.Rows.Count
        Dim cl As Integer = oRange.Columns.Count
        pb.Maximum = rw
        pb.Value = 0
        pb.Visible = True
        dgv1.Rows.Clear()
        For i As Integer = 2 To rw 'START FROM ROW 2
            pb.Value += 1
            '1. Ledger Name -- Text (must)
            If oRange.Cells(i, LNa).Value2 IsNot Nothing Then
                Dim r As Integer = dgv1.Rows.Add()
                dgv1.Rows(r).Cells("SlNo1").Value = i - 1
                Dim sName As String = oRange.Cells(i, LNa).Value2.ToString
                ' The name is capped at 50 characters and the alias at 100; a blank alias copies
                ' the name.
                sName = sName.PadRight(50) : sName = sName.Substring(0, 50)
                dgv1.Rows(r).Cells("LedgerName").Value = sName.Trim
                '2. Alias Name (o/p)
                If oRange.Cells(i, ANa).Value2 IsNot Nothing Then
                    Dim sAlias As String = oRange.Cells(i, ANa).Value2.ToString
                    sAlias = sAlias.PadRight(100) : sAlias = sAlias.Substring(0, 100)
                    dgv1.Rows(r).Cells("AliasName").Value = sAlias.Trim
                Else
                    dgv1.Rows(r).Cells("AliasName").Value = dgv1.Rows(r).Cells("LedgerName").Value
                End If

                '3. AccountGroup (OPTIONAL) Ledger Group(Any of CustomerS/Supplier)-- Text otherwise leave line blank; must Group- customer or supplier
                If cboAccountGroup.Text = "<NA>" Then
                    If oRange.Cells(i, AGr).Value2 IsNot Nothing Then
                        Dim sGroup As String = oRange.Cells(i, AGr).Value2.ToString
                        sGroup = sGroup.PadRight(50) : sGroup = sGroup.Substring(0, 50)
                        dgv1.Rows(r).Cells("AccountGroup").Value = sGroup.Trim
                    End If
                Else
                    dgv1.Rows(r).Cells("AccountGroup").Value = cboAccountGroup.Text
                End If
                '4. Type  (DEFAULT Cr)'
                If cboDrCr.Text = "<NA>" Then
                    If oRange.Cells(i, Tpe).Value2 IsNot Nothing Then
                        dgv1.Rows(r).Cells("Type").Value = oRange.Cells(i, Tpe).Value2.ToString
                    Else
                        dgv1.Rows(r).Cells("Type").Value = "Cr"
                    End If
                Else
                    dgv1.Rows(r).Cells("Type").Value = cboDrCr.Text
                End If
                '5. Op.Balance 
                If oRange.Cells(i, OPB).Value2 IsNot Nothing Then
                    ' The opening balance is kept as text; the export reads it with Val, and a
                    ' blank cell gives 0.
                    dgv1.Rows(r).Cells("OpBalance").Value = oRange.Cells(i, OPB).Value2.ToString
                Else
                    dgv1.Rows(r).Cells("OpBalance").Value = 0
                End If
                '6. GSTIN
                If oRange.Cells(i, TRN).Value2 IsNot Nothing Then
                    ' GSTIN, mobile and phone numbers are capped at 20 characters, email at 30,
                    ' and the address at 200. Each stays empty when its cell is blank.
                    Dim sGSTIN As String = oRange.Cells(i, TRN).Value2.ToString
                    sGSTIN = sGSTIN.PadRight(20) : sGSTIN = sGSTIN.Substring(0, 20)
                    dgv1.Rows(r).Cells("GSTIN").Value = sGSTIN.Trim
                End If
                '7. Address
                If oRange.Cells(i, Adr).Value2 IsNot Nothing Then
                    Dim sAddress As String = oRange.Cells(i, Adr).Value2.ToString
                    sAddress = sAddress.PadRight(200) : sAddress = sAddress.Substring(0, 200)
                    dgv1.Rows(r).Cells("Address").Value = sAddress.Trim 'get address up to 200 chars
                End If
                '8. MobileNo
                If oRange.Cells(i, Mob).Value2 IsNot Nothing Then
                    Dim sMobile As String = oRange.Cells(i, Mob).Value2.ToString
                    sMobile = sMobile.PadRight(20) : sMobile = sMobile.Substring(0, 20)
                    dgv1.Rows(r).Cells("MobileNo").Value = sMobile.Trim
                End If
                '9. PhoneNo
                If oRange.Cells(i, PhN).Value2 IsNot Nothing Then
                    Dim sPhone As String = oRange.Cells(i, PhN).Value2.ToString
                    sPhone = sPhone.PadRight(20) : sPhone = sPhone.Substring(0, 20)
                    dgv1.Rows(r).Cells("PhoneNo").Value = sPhone.Trim
                End If
                '10. EmailId
                If oRange.Cells(i, EId).Value2 IsNot Nothing Then
                    Dim sEmail As String = oRange.Cells(i, EId).Value2.ToString
                    sEmail = sEmail.PadRight(30) : sEmail = sEmail.Substring(0, 30)
                    dgv1.Rows(r).Cells("EmailId").Value = sEmail.Trim
                End If
            End If
        Next
        ' Same release order as the item loader: collect, release range and sheet, close the
        ' workbook, then quit Excel.
        pb.Visible = False
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If Marshal.IsComObject(oRange) Then Marshal.ReleaseComObject(oRange) 'RELEASE
        If Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet) 'RELEASE
        oWB.Close() 'CLOSE WORKBOOK
        If Marshal.IsComObject(oWB) Then Marshal.ReleaseComObject(oWB) 'RELEASE 
        oXL.Quit()
        If Marshal.IsComObject(oXL) Then Marshal.ReleaseComObject(oXL) 'RELEASE
    End Sub

    ''' <summary>
    ''' Inserts each dgv1 row into tblLedger and, for a positive opening balance, adds two
    ''' tblAccounts rows. A row is written only when its account group resolves to a non-zero ID and
    ''' its type is Dr or Cr; other rows are passed over without a message and use no ledger ID.
    ''' </summary>
    Private Sub btnExport1_Click(sender As System.Object, e As System.EventArgs) Handles btnExport1.Click
        Try
            Dim cn As New clsdbConnect
            pb.Visible = True
            pb.Value = 0 : pb.Maximum = dgv1.Rows.Count
            Dim count As Integer = 0
            '------------------ACCOUNTS-------------
            Dim AccountID As Integer = cn.GetMaxID("[AccountID]", "[tblAccounts]")

            Dim MaxLedgerID As Integer = cn.GetMaxID("[LedgerID]", "[tblLedger]")

            Dim sqlLedger As String = "", sqlAccount As String = ""
            For i As Integer = 0 To dgv1.Rows.Count - 1
                Dim AccountGroupID As Integer = 0

                ' CUSTOMER and SUPPLIER map straight to IDs 10 and 11, but only on an exact
                ' upper-case match. Any other name, including "Customer", goes through
                ' cn.GetAccountGroupID, and a result of 0 skips the row.
                If dgv1.Rows(i).Cells("AccountGroup").Value = "CUSTOMER" Then
                    AccountGroupID = 10
                ElseIf dgv1.Rows(i).Cells("AccountGroup").Value = "SUPPLIER" Then
                    AccountGroupID = 11
                Else
                    AccountGroupID = cn.GetAccountGroupID(dgv1.Rows(i).Cells("AccountGroup").Value)
                End If
                If AccountGroupID <> 0 Then
                    Dim LedgerType As String = dgv1.Rows(i).Cells("Type").Value
                    Dim IsCrDrSet As Boolean = False
                    Dim CrDr As String = "Cr"
                    ' ToUpper lets dr, Dr and DR all match. A value such as Debit matches neither
                    ' test, so IsCrDrSet stays false and the row is skipped.
                    If LedgerType.ToUpper = "DR" Then
                        IsCrDrSet = True : CrDr = "Dr"
                    End If
                    If LedgerType.ToUpper = "CR" Then
                        IsCrDrSet = True : CrDr = "Cr"
                    End If
                    'LEDGER----OPENING BALANCE
                    If IsCrDrSet = True Then
                        ' Ledger and alias names are stored in upper case. Credit limit, credit
                        ' days and discount are 0, and area, price list, country and state take
                        ' fixed values.
                        sqlLedger = "INSERT INTO [tblLedger]([LedgerID],[LedgerName],[AliasName],[AccountGroupID],[AccountGroup],[Type],[OpBalance],[CreditLimit],[CreditDays],[DiscountPer],[Address],[PhoneNo],[MobileNo],[EmailId]," & _
                                             "[GSTIN],[AreaID],[Area],[Description],[Active],[PriceListId],[PriceList],[CS],[Country],[State]) " & _
                                             "VALUES (" & MaxLedgerID & ",'" & Replace(dgv1.Rows(i).Cells("LedgerName").Value.ToString.ToUpper, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("AliasName").Value.ToString.ToUpper, "'", "''") & "'," & AccountGroupID & ",'" & Replace(dgv1.Rows(i).Cells("AccountGroup").Value, "'", "''") & "','" & CrDr & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & ",0,0,0" & _
                                             ",'" & Replace(dgv1.Rows(i).Cells("Address").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("PhoneNo").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("MobileNo").Value, "'", "''") & "'" & _
                                             ",'" & Replace(dgv1.Rows(i).Cells("EmailId").Value, "'", "''") & "','" & Replace(dgv1.Rows(i).Cells("GSTIN").Value, "'", "''") & "',1,'<NONE>','','True',0,'<NONE>','False','India','Kerala - 32')"
                        ' MaxLedgerID advances only when cn.Execute returns non-zero, so an insert
                        ' that returns 0 leaves that ID free for the next row.
                        If cn.Execute(sqlLedger) <> 0 Then
                            ' Only a positive balance gets voucher rows; a zero or negative
                            ' balance is recorded only in the ledger's OpBalance.
                            If Val(dgv1.Rows(i).Cells("OpBalance").Value) > 0 Then
                                'Opening Balance (LEDGER) Inserted
                                '-------------ENTRY FOR NEW LEDGER----UPDATE---OPENING BALANCE VOUCH
                                Dim DrLedger As Integer = 1  'Opening Balance is an asset
                                ' Ledger 1 is the other side of every opening entry. Both voucher
                                ' rows reference ledger 1 and the new ledger, and both carry VchId
                                ' equal to the new ledger's ID.
                                Dim CrLedger As Integer = MaxLedgerID
                                Dim LedgerName As String = dgv1.Rows(i).Cells("LedgerName").Value
                                Dim Particulars As String = "Opening Balance"
                                Dim Particulars1 As String = "To " & LedgerName
                                Dim Particulars2 As String = ""
                                Dim AmountDr As String = "[AmountD]"
                                Dim AmountCr As String = "[AmountC]"
                                ' The amount column names are swapped, not the ledgers. For a Cr
                                ' ledger, the first row (DrLID 1) fills AmountD and the second
                                ' (DrLID the new ledger) fills AmountC; for a Dr ledger, the first
                                ' row fills AmountC and the second AmountD.
                                If CrDr.ToUpper = "DR" Then
                                    'REVERSE THE CR DR ENTRY
                                    AmountDr = "[AmountC]"
                                    AmountCr = "[AmountD]"
                                End If
                                ' The first row puts ledger 1 in DrLID with "To <name>" as
                                ' Particulars. The amount is Val of the balance text, so "2500.50"
                                ' gives 2500.5.
                                sqlAccount = "INSERT INTO [tblAccounts] ([AccountID],[VchNo],[TrType],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & AmountDr & ",[VchId],[Set],[SalesManID],[Narration],[Particulars2]) VALUES(" & AccountID & ",'" & "" & "','" & "OpeningBalance" & "','" & dtpDate.Value.Date.ToString("s") & "'," & DrLedger & ",'Dr'," & CrLedger & ",'" & Replace(Particulars1, "'", "''") & "','" & Replace(LedgerName, "'", "''") & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & "," & MaxLedgerID & ",0,1,'','')"
                                'Execute Sql for Dr Side
                                cn.ExecuteQuery(sqlAccount) : AccountID += 1

                                'Prepare for Credit Side
                                sqlAccount = "INSERT INTO [tblAccounts] ([AccountID],[VchNo],[TrType],[TrDate],[DrLID],[DrCr],[CrLID],[Particulars],[Particulars1]," & AmountCr & ",[VchId],[Set],[SalesManID],[Narration],[Particulars2]) VALUES(" & AccountID & ",'" & "" & "','" & "OpeningBalance" & "','" & dtpDate.Value.Date.ToString("s") & "'," & CrLedger & ",'Cr'," & DrLedger & ",'" & Particulars & "','" & Replace(LedgerName, "'", "''") & "'," & Val(dgv1.Rows(i).Cells("OpBalance").Value) & "," & MaxLedgerID & ",0,1,'','')"
                                'Execute Sql for Cr Side
                                cn.ExecuteQuery(sqlAccount) : AccountID += 1

                                Application.DoEvents()
                            End If
                            ' The ledger ID advances inside the success branch, after any voucher
                            ' rows that referenced it.
                            MaxLedgerID += 1
                        End If
                    End If
                End If

                pb.Value += 1
                count += 1
                If count = 20 Then
                    Application.DoEvents()
                    count = 0
                End If
            Next
            pb.Visible = False
            MsgBox("Migration Completed")
            dgv1.Rows.Clear()
        Catch ex As Exception
            ' An exception ends the whole loop; rows already written stay in the database and the
            ' grid is not cleared.
            MsgBox(ex.Message)
            pb.Visible = False
        End Try
    End Sub

    Function VoucherInsert(ByVal ID As Integer, ByVal Ledger As String, ByVal DrCr As String, ByVal OpBalance As Double) As Boolean

    End Function

    ''' <summary>
    ''' Selecting index 0 picks the first entry of each option combo. Filling cboCompany and then
    ''' setting its index to 0 raises SelectedIndexChanged, which loads the first company's
    ''' settings. If no companies come back, setting the index throws and the message is shown.
    ''' </summary>
    Private Sub DataMigration_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        cboAccountGroup.SelectedIndex = 0
        cboDrCr.SelectedIndex = 0
        cboBaseGroup.SelectedIndex = 0
        '-GET COMPANIES - Combo (loop)
        Try
            Dim conn As New clsServerConnect
            ' Company codes are listed in CompanyID order; only the code goes into the combo, and
            ' it later forms part of the company database name.
            Dim sql As String = "SELECT [CompanyCode],[CompanyName] FROM [TSGSETUP].[dbo].[tblCompany] ORDER BY [CompanyID]"
            Dim dt As DataTable = conn.GetDataTable(sql)
            For Each row As DataRow In dt.Rows
                cboCompany.Items.Add(row("CompanyCode").ToString)
            Next
            cboCompany.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Load button for sheet 3 (account groups).
    ''' </summary>
    Private Sub btnLoad2_Click(sender As System.Object, e As System.EventArgs) Handles btnLoad2.Click
        getExcelFile2()
    End Sub
    ''' <summary>
    ''' Reads sheet 3 from row 2 into dgv2. Column 1 is the account group name, cut to 50
    ''' characters, and rows where it is blank are skipped; column 2 is the base group.
    ''' </summary>
    Sub getExcelFile2()
        If txtPath.Text = "" Then
            MsgBox("Select Data Migration XL file") : Exit Sub
        End If
        Dim oXL As Microsoft.Office.Interop.Excel.Application
        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel._Worksheet
        Dim oRange As Microsoft.Office.Interop.Excel.Range
        oXL = New Microsoft.Office.Interop.Excel.Application()
        oWB = oXL.Workbooks.Open(txtPath.Text)
        oSheet = oWB.Sheets(3)
        oRange = oSheet.UsedRange
        Dim rw As Integer = oRange.Rows.Count
        Dim cl As Integer = oRange.Columns.Count
        pb.Maximum = rw
        pb.Value = 0
        pb.Visible = True
        dgv2.Rows.Clear()
        For i As Integer = 2 To rw 'START FROM ROW 2
            pb.Value += 1
            '1. account Group Name -- Text (must)
            If oRange.Cells(i, 1).Value2 IsNot Nothing Then
                Dim r As Integer = dgv2.Rows.Add()
                dgv2.Rows(r).Cells("SlNo2").Value = i - 1
                Dim s As String = oRange.Cells(i, 1).Value2.ToString
                s = s.PadRight(50) : s = s.Substring(0, 50)
                dgv2.Rows(r).Cells("AccountGroup1").Value = s.Trim

                '2 Base Group
                If cboBaseGroup.Text = "<NA>" Then
                    If oRange.Cells(i, 2).Value2 IsNot Nothing Then
                        dgv2.Rows(r).Cells("BaseGroup").Value = oRange.Cells(i, 2).Value2.ToString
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
        If Marshal.IsComObject(oRange) Then Marshal.ReleaseComObject(oRange) 'RELEASE
        If Marshal.IsComObject(oSheet) Then Marshal.ReleaseComObject(oSheet) 'RELEASE
        oWB.Close() 'CLOSE WORKBOOK
        If Marshal.IsComObject(oWB) Then Marshal.ReleaseComObject(oWB) 'RELEASE 
        oXL.Quit()
        If Marshal.IsComObject(oXL) Then Marshal.ReleaseComObject(oXL) 'RELEASE
    End Sub

    ''' <summary>
    ''' Inserts each dgv2 row whose base group is neither &lt;NA&gt; nor empty into tblAccountGroup;
    ''' other rows only advance the progress bar.
    ''' </summary>
    Private Sub btnExport2_Click(sender As System.Object, e As System.EventArgs) Handles btnExport2.Click
        Try
            Dim cn As New clsdbConnect
            pb.Visible = True
            pb.Value = 0 : pb.Maximum = dgv2.Rows.Count

            '------------------ACCOUNTS-------------
            Dim sqlAccountGroup As String = ""
            For i As Integer = 0 To dgv2.Rows.Count - 1
                Dim BaseGroup As String = dgv2.Rows(i).Cells("BaseGroup").Value
                If BaseGroup = "<NA>" Then

                Else
                    If BaseGroup = "" Then

                    Else
                        ' The ID is read for each row, and results of 100 or less are raised to
                        ' 101; for example, a result of 12 gives 101, so groups inserted here get
                        ' IDs of 101 or above.
                        Dim AccountGroupID As Integer = cn.GetMaxID("AccountGroupID", "tblAccountGroup")
                        If AccountGroupID <= 100 Then AccountGroupID = 101
                        sqlAccountGroup = "INSERT INTO [tblAccountGroup] ([AccountGroupID],[AccountGroup],[BaseGroup],[Active]) " & _
                              " VALUES(" & AccountGroupID & ",'" & Replace(dgv2.Rows(i).Cells("AccountGroup1").Value, "'", "''") & "','" & Replace(dgv2.Rows(i).Cells("BaseGroup").Value, "'", "''") & "','True')"
                        cn.Execute(sqlAccountGroup)
                    End If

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
    ''' Limits the choice to .xls and .xlsx files; cancelling leaves the current path unchanged.
    ''' </summary>
    Private Sub btnBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnBrowse.Click
        Dim open As New OpenFileDialog
        open.Filter = "XL Files|*.xls;*.xlsx"
        open.Title = "Select a XL File"
        If open.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtPath.Text = open.FileName
        End If
    End Sub

    ''' <summary>
    ''' Loads the chosen company's settings from a database named with a fixed prefix plus the
    ''' company code. Any ] in the code is doubled so the bracketed name stays intact.
    ''' </summary>
    Private Sub cboCompany_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboCompany.SelectedIndexChanged
        Dim conn As New clsServerConnect
        Dim sqlCompany As String = "SELECT [CompanyId],[CompanyCode],[CompanyName],[FyStartDate],[FyEndDate],[BatchCode],[MMRP],[Expiry] FROM [BRARIMEX" & Replace(cboCompany.Text, "]", "]]") & "].[dbo].[tblCompanyMaster]"
        Dim dt As New DataTable
        dt = conn.GetDataTable(sqlCompany)
        ' These defaults remain when no row comes back; if several rows come back, the last one's
        ' values are kept.
        Dim company As String = "DEMO COMPANY"
        Dim FromDate As DateTime = Now
        Dim ToDate As DateTime = Now
        For Each row As DataRow In dt.Rows
            company = row("CompanyName")
            FromDate = row("FyStartDate")
            ToDate = row("FyEndDate")
            ' A DBNull column leaves its check box as it was; chkMMRP decides whether an existing
            ' batch code may be reused during item export.
            If Not IsDBNull(row("BatchCode")) Then
                chkBatchCode.Checked = row("BatchCode")
            End If
            If Not IsDBNull(row("MMRP")) Then
                chkMMRP.Checked = row("MMRP")
            End If
            If Not IsDBNull(row("Expiry")) Then
                chkExpiry.Checked = row("Expiry")
            End If


        Next
        Text = "DMT (STANDARD) [" & company & "] From [" & FromDate.ToString("dd-MMM-yyyy") & "] To [" & ToDate.ToString("dd-MMM-yyyy") & "]"
        ' The date picker starts at the financial-year start, so opening stock and voucher rows
        ' are dated then unless the user changes it.
        dtpDate.Value = FromDate
        DatabaseName = "BRARIMEX" & cboCompany.Text
    End Sub


    ''' <summary>
    ''' Sets BarcodeType on every loaded item row to nudBT's value, overriding what the sheet gave.
    ''' The value is a Decimal, which Val still reads as 0, 1 or 2 at export.
    ''' </summary>
    Private Sub btnBTUpdateAll_Click(sender As System.Object, e As System.EventArgs) Handles btnBTUpdateAll.Click
        For i As Integer = 0 To dgv.Rows.Count - 1
            dgv.Rows(i).Cells("BarcodeType").Value = nudBT.Value
        Next
    End Sub
End Class
