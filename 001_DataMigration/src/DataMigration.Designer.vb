<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataMigration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim dgvCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataMigration))
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.pb = New System.Windows.Forms.ProgressBar()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboState = New System.Windows.Forms.ComboBox()
        Me.cboDrCr = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboAccountGroup = New System.Windows.Forms.ComboBox()
        Me.btnExport1 = New System.Windows.Forms.Button()
        Me.btnLoad1 = New System.Windows.Forms.Button()
        Me.dgv1 = New System.Windows.Forms.DataGridView()
        Me.SlNo1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LedgerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AliasName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AccountGroup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OpBalance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.State = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GSTIN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Address = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MobileNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PhoneNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EmailId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LCostCenter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Area = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboBaseGroup = New System.Windows.Forms.ComboBox()
        Me.btnExport2 = New System.Windows.Forms.Button()
        Me.btnLoad2 = New System.Windows.Forms.Button()
        Me.dgv2 = New System.Windows.Forms.DataGridView()
        Me.SlNo2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AccountGroup1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BaseGroup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpDate = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblBackupCompany = New System.Windows.Forms.Label()
        Me.cboCompany = New System.Windows.Forms.ComboBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.SlNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ItemCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ItemName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Category = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PRate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SRate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MRP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Unit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CRatio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SaleUnit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HSNCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GST = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Cess = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MNF = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Composition = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BatchCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ExpDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SOH = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CostCenter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.dgv1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(261, 7)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(75, 25)
        Me.btnLoad.TabIndex = 1
        Me.btnLoad.Text = "Load"
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'pb
        '
        Me.pb.Location = New System.Drawing.Point(247, 514)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(500, 15)
        Me.pb.TabIndex = 2
        Me.pb.Visible = False
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(632, 7)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 25)
        Me.btnExport.TabIndex = 3
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(7, 38)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(980, 470)
        Me.TabControl1.TabIndex = 4
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.dgv)
        Me.TabPage1.Controls.Add(Me.btnExport)
        Me.TabPage1.Controls.Add(Me.btnLoad)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(972, 444)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Item"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(130, Byte), Integer))
        dgvCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dgvCellStyle2.BackColor = System.Drawing.SystemColors.Control
        dgvCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        dgvCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        dgvCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        dgvCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        dgvCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv.ColumnHeadersDefaultCellStyle = dgvCellStyle2
        Me.dgv.ColumnHeadersHeight = 25
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SlNo, Me.ItemCode, Me.ItemName, Me.Category, Me.PRate, Me.SRate, Me.MRP, Me.Unit, Me.CRatio, Me.SaleUnit, Me.HSNCode, Me.GST, Me.Cess, Me.MNF, Me.Composition, Me.BatchCode, Me.ExpDate, Me.SOH, Me.CostCenter})
        Me.dgv.EnableHeadersVisualStyles = False
        Me.dgv.Location = New System.Drawing.Point(6, 42)
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.Size = New System.Drawing.Size(960, 400)
        Me.dgv.TabIndex = 2
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.cboState)
        Me.TabPage2.Controls.Add(Me.cboDrCr)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.cboAccountGroup)
        Me.TabPage2.Controls.Add(Me.btnExport1)
        Me.TabPage2.Controls.Add(Me.btnLoad1)
        Me.TabPage2.Controls.Add(Me.dgv1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(972, 444)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Ledger"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(657, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "State :"
        '
        'cboState
        '
        Me.cboState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboState.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboState.FormattingEnabled = True
        Me.cboState.Items.AddRange(New Object() {"<NA>", "Jammu and Kashmir - 1", "Himachal Pradesh - 2", "Punjab - 3", "Chandigarh - 4", "Uttarakhand - 5", "Haryana - 6", "Delhi - 7", "Rajasthan - 8", "Uttar Pradesh - 9", "Bihar - 10", "Sikkim - 11", "Arunachal Pradesh - 12", "Nagaland - 13", "Manipur - 14", "Mizoram - 15", "Tripura - 16", "Meghalaya - 17", "Assam - 18", "West Bengal - 19", "Jharkhand - 20", "Odisha - 21", "Chattisgarh - 22", "Madhya Pradesh - 23", "Gujarat - 24", "Daman and diu - 25", "Dadra and nagar haveli - 26", "Maharashtra - 27", "Andhra pradesh(before division) - 28", "Karnataka" & Global.Microsoft.VisualBasic.ChrW(9) & "- 29", "Goa - 30", "Lakshwadeep - 31", "Kerala - 32", "Tamil nadu - 33", "Puducherry - 34", "Andaman and nicobar islands - 35", "Telangana - 36", "Andhra pradesh (new) - 37"})
        Me.cboState.Location = New System.Drawing.Point(699, 10)
        Me.cboState.Name = "cboState"
        Me.cboState.Size = New System.Drawing.Size(100, 23)
        Me.cboState.TabIndex = 15
        '
        'cboDrCr
        '
        Me.cboDrCr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDrCr.FormattingEnabled = True
        Me.cboDrCr.Items.AddRange(New Object() {"<NA>", "Cr", "Dr"})
        Me.cboDrCr.Location = New System.Drawing.Point(527, 10)
        Me.cboDrCr.Name = "cboDrCr"
        Me.cboDrCr.Size = New System.Drawing.Size(70, 21)
        Me.cboDrCr.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(317, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Account Group :"
        '
        'cboAccountGroup
        '
        Me.cboAccountGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccountGroup.FormattingEnabled = True
        Me.cboAccountGroup.Items.AddRange(New Object() {"<NA>", "CUSTOMER", "SUPPLIER"})
        Me.cboAccountGroup.Location = New System.Drawing.Point(405, 10)
        Me.cboAccountGroup.Name = "cboAccountGroup"
        Me.cboAccountGroup.Size = New System.Drawing.Size(120, 21)
        Me.cboAccountGroup.TabIndex = 5
        '
        'btnExport1
        '
        Me.btnExport1.Location = New System.Drawing.Point(838, 8)
        Me.btnExport1.Name = "btnExport1"
        Me.btnExport1.Size = New System.Drawing.Size(75, 25)
        Me.btnExport1.TabIndex = 4
        Me.btnExport1.Text = "Export"
        Me.btnExport1.UseVisualStyleBackColor = True
        '
        'btnLoad1
        '
        Me.btnLoad1.Location = New System.Drawing.Point(188, 8)
        Me.btnLoad1.Name = "btnLoad1"
        Me.btnLoad1.Size = New System.Drawing.Size(75, 25)
        Me.btnLoad1.TabIndex = 2
        Me.btnLoad1.Text = "Load"
        Me.btnLoad1.UseVisualStyleBackColor = True
        '
        'dgv1
        '
        Me.dgv1.AllowUserToAddRows = False
        Me.dgv1.AllowUserToDeleteRows = False
        Me.dgv1.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.dgv1.ColumnHeadersHeight = 24
        Me.dgv1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgv1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SlNo1, Me.LedgerName, Me.AliasName, Me.AccountGroup, Me.Type, Me.OpBalance, Me.State, Me.GSTIN, Me.Address, Me.MobileNo, Me.PhoneNo, Me.EmailId, Me.LCostCenter, Me.Area})
        Me.dgv1.EnableHeadersVisualStyles = False
        Me.dgv1.Location = New System.Drawing.Point(6, 40)
        Me.dgv1.Name = "dgv1"
        Me.dgv1.ReadOnly = True
        Me.dgv1.RowHeadersVisible = False
        Me.dgv1.Size = New System.Drawing.Size(960, 400)
        Me.dgv1.TabIndex = 1
        '
        'SlNo1
        '
        Me.SlNo1.Frozen = True
        Me.SlNo1.HeaderText = "SlNo"
        Me.SlNo1.Name = "SlNo1"
        Me.SlNo1.ReadOnly = True
        Me.SlNo1.Width = 50
        '
        'LedgerName
        '
        Me.LedgerName.Frozen = True
        Me.LedgerName.HeaderText = "Ledger Name"
        Me.LedgerName.Name = "LedgerName"
        Me.LedgerName.ReadOnly = True
        Me.LedgerName.Width = 200
        '
        'AliasName
        '
        Me.AliasName.HeaderText = "Alias Name"
        Me.AliasName.Name = "AliasName"
        Me.AliasName.ReadOnly = True
        Me.AliasName.Width = 150
        '
        'AccountGroup
        '
        Me.AccountGroup.HeaderText = "Account Group"
        Me.AccountGroup.Name = "AccountGroup"
        Me.AccountGroup.ReadOnly = True
        Me.AccountGroup.Width = 120
        '
        'Type
        '
        Me.Type.HeaderText = "Type"
        Me.Type.Name = "Type"
        Me.Type.ReadOnly = True
        Me.Type.Width = 70
        '
        'OpBalance
        '
        Me.OpBalance.HeaderText = "Op.Balance"
        Me.OpBalance.Name = "OpBalance"
        Me.OpBalance.ReadOnly = True
        '
        'State
        '
        Me.State.HeaderText = "State"
        Me.State.Name = "State"
        Me.State.ReadOnly = True
        '
        'GSTIN
        '
        Me.GSTIN.HeaderText = "GSTIN"
        Me.GSTIN.Name = "GSTIN"
        Me.GSTIN.ReadOnly = True
        '
        'Address
        '
        Me.Address.HeaderText = "Address"
        Me.Address.Name = "Address"
        Me.Address.ReadOnly = True
        '
        'MobileNo
        '
        Me.MobileNo.HeaderText = "Mobile No"
        Me.MobileNo.Name = "MobileNo"
        Me.MobileNo.ReadOnly = True
        '
        'PhoneNo
        '
        Me.PhoneNo.HeaderText = "Phone No"
        Me.PhoneNo.Name = "PhoneNo"
        Me.PhoneNo.ReadOnly = True
        '
        'EmailId
        '
        Me.EmailId.HeaderText = "E - mail"
        Me.EmailId.Name = "EmailId"
        Me.EmailId.ReadOnly = True
        '
        'LCostCenter
        '
        Me.LCostCenter.HeaderText = "Cost Center"
        Me.LCostCenter.Name = "LCostCenter"
        Me.LCostCenter.ReadOnly = True
        '
        'Area
        '
        Me.Area.HeaderText = "Area"
        Me.Area.Name = "Area"
        Me.Area.ReadOnly = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.cboBaseGroup)
        Me.TabPage3.Controls.Add(Me.btnExport2)
        Me.TabPage3.Controls.Add(Me.btnLoad2)
        Me.TabPage3.Controls.Add(Me.dgv2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(972, 444)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Account Group"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(185, 12)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Base Group :"
        '
        'cboBaseGroup
        '
        Me.cboBaseGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaseGroup.FormattingEnabled = True
        Me.cboBaseGroup.Items.AddRange(New Object() {"<NA>", "Current Asset", "Current Liability", "Direct Expense", "Direct Income", "Fixed Asset", "Indirect Expense", "Indirect Income", "Long Term Liability"})
        Me.cboBaseGroup.Location = New System.Drawing.Point(257, 8)
        Me.cboBaseGroup.Name = "cboBaseGroup"
        Me.cboBaseGroup.Size = New System.Drawing.Size(150, 21)
        Me.cboBaseGroup.Sorted = True
        Me.cboBaseGroup.TabIndex = 7
        '
        'btnExport2
        '
        Me.btnExport2.Location = New System.Drawing.Point(490, 6)
        Me.btnExport2.Name = "btnExport2"
        Me.btnExport2.Size = New System.Drawing.Size(75, 25)
        Me.btnExport2.TabIndex = 6
        Me.btnExport2.Text = "Export"
        Me.btnExport2.UseVisualStyleBackColor = True
        '
        'btnLoad2
        '
        Me.btnLoad2.Location = New System.Drawing.Point(58, 6)
        Me.btnLoad2.Name = "btnLoad2"
        Me.btnLoad2.Size = New System.Drawing.Size(75, 25)
        Me.btnLoad2.TabIndex = 5
        Me.btnLoad2.Text = "Load"
        Me.btnLoad2.UseVisualStyleBackColor = True
        '
        'dgv2
        '
        Me.dgv2.AllowUserToAddRows = False
        Me.dgv2.AllowUserToDeleteRows = False
        Me.dgv2.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.dgv2.ColumnHeadersHeight = 22
        Me.dgv2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgv2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SlNo2, Me.AccountGroup1, Me.BaseGroup})
        Me.dgv2.EnableHeadersVisualStyles = False
        Me.dgv2.Location = New System.Drawing.Point(6, 39)
        Me.dgv2.Name = "dgv2"
        Me.dgv2.ReadOnly = True
        Me.dgv2.RowHeadersVisible = False
        Me.dgv2.Size = New System.Drawing.Size(960, 400)
        Me.dgv2.TabIndex = 2
        '
        'SlNo2
        '
        Me.SlNo2.Frozen = True
        Me.SlNo2.HeaderText = "SlNo"
        Me.SlNo2.Name = "SlNo2"
        Me.SlNo2.ReadOnly = True
        Me.SlNo2.Width = 50
        '
        'AccountGroup1
        '
        Me.AccountGroup1.Frozen = True
        Me.AccountGroup1.HeaderText = "Account Group"
        Me.AccountGroup1.Name = "AccountGroup1"
        Me.AccountGroup1.ReadOnly = True
        Me.AccountGroup1.Width = 200
        '
        'BaseGroup
        '
        Me.BaseGroup.HeaderText = "Base Group"
        Me.BaseGroup.Name = "BaseGroup"
        Me.BaseGroup.ReadOnly = True
        Me.BaseGroup.Width = 150
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(832, 11)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowse.TabIndex = 6
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(627, 12)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(200, 20)
        Me.txtPath.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(588, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Path :"
        '
        'dtpDate
        '
        Me.dtpDate.CustomFormat = "dd-MMM-yyyy"
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDate.Location = New System.Drawing.Point(247, 12)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(100, 20)
        Me.dtpDate.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(207, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Date :"
        '
        'lblBackupCompany
        '
        Me.lblBackupCompany.AutoSize = True
        Me.lblBackupCompany.Location = New System.Drawing.Point(356, 16)
        Me.lblBackupCompany.Name = "lblBackupCompany"
        Me.lblBackupCompany.Size = New System.Drawing.Size(57, 13)
        Me.lblBackupCompany.TabIndex = 11
        Me.lblBackupCompany.Text = "Company :"
        '
        'cboCompany
        '
        Me.cboCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompany.FormattingEnabled = True
        Me.cboCompany.Location = New System.Drawing.Point(417, 12)
        Me.cboCompany.Name = "cboCompany"
        Me.cboCompany.Size = New System.Drawing.Size(159, 21)
        Me.cboCompany.TabIndex = 12
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(793, 514)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 16
        '
        'SlNo
        '
        Me.SlNo.Frozen = True
        Me.SlNo.HeaderText = "SlNo"
        Me.SlNo.Name = "SlNo"
        Me.SlNo.ReadOnly = True
        Me.SlNo.Width = 50
        '
        'ItemCode
        '
        Me.ItemCode.Frozen = True
        Me.ItemCode.HeaderText = "Item Code"
        Me.ItemCode.Name = "ItemCode"
        Me.ItemCode.ReadOnly = True
        Me.ItemCode.Width = 200
        '
        'ItemName
        '
        Me.ItemName.HeaderText = "Item Name"
        Me.ItemName.Name = "ItemName"
        Me.ItemName.ReadOnly = True
        Me.ItemName.Width = 150
        '
        'Category
        '
        Me.Category.HeaderText = "Category"
        Me.Category.Name = "Category"
        Me.Category.ReadOnly = True
        '
        'PRate
        '
        Me.PRate.HeaderText = "P.Rate"
        Me.PRate.Name = "PRate"
        Me.PRate.ReadOnly = True
        '
        'SRate
        '
        Me.SRate.HeaderText = "S.Rate"
        Me.SRate.Name = "SRate"
        Me.SRate.ReadOnly = True
        '
        'MRP
        '
        Me.MRP.HeaderText = "MRP"
        Me.MRP.Name = "MRP"
        Me.MRP.ReadOnly = True
        '
        'Unit
        '
        Me.Unit.HeaderText = "Unit"
        Me.Unit.Name = "Unit"
        Me.Unit.ReadOnly = True
        Me.Unit.Width = 80
        '
        'CRatio
        '
        Me.CRatio.HeaderText = "Pack"
        Me.CRatio.Name = "CRatio"
        Me.CRatio.ReadOnly = True
        Me.CRatio.Width = 60
        '
        'SaleUnit
        '
        Me.SaleUnit.HeaderText = "Sale Unit"
        Me.SaleUnit.Name = "SaleUnit"
        Me.SaleUnit.ReadOnly = True
        Me.SaleUnit.Width = 80
        '
        'HSNCode
        '
        Me.HSNCode.HeaderText = "HSN/SAC Code"
        Me.HSNCode.Name = "HSNCode"
        Me.HSNCode.ReadOnly = True
        '
        'GST
        '
        Me.GST.HeaderText = "GST(%)"
        Me.GST.Name = "GST"
        Me.GST.ReadOnly = True
        Me.GST.Width = 75
        '
        'Cess
        '
        Me.Cess.HeaderText = "Cess(%)"
        Me.Cess.Name = "Cess"
        Me.Cess.ReadOnly = True
        Me.Cess.Width = 60
        '
        'MNF
        '
        Me.MNF.HeaderText = "MNF"
        Me.MNF.Name = "MNF"
        Me.MNF.ReadOnly = True
        '
        'Composition
        '
        Me.Composition.HeaderText = "Composition"
        Me.Composition.Name = "Composition"
        Me.Composition.ReadOnly = True
        Me.Composition.Width = 120
        '
        'BatchCode
        '
        Me.BatchCode.HeaderText = "Batch Code"
        Me.BatchCode.Name = "BatchCode"
        Me.BatchCode.ReadOnly = True
        '
        'ExpDate
        '
        Me.ExpDate.HeaderText = "Exp.Date"
        Me.ExpDate.Name = "ExpDate"
        Me.ExpDate.ReadOnly = True
        Me.ExpDate.Width = 80
        '
        'SOH
        '
        Me.SOH.HeaderText = "SOH"
        Me.SOH.Name = "SOH"
        Me.SOH.ReadOnly = True
        Me.SOH.Width = 80
        '
        'CostCenter
        '
        Me.CostCenter.HeaderText = "Cost Center"
        Me.CostCenter.Name = "CostCenter"
        Me.CostCenter.ReadOnly = True
        '
        'DataMigration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(994, 536)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblBackupCompany)
        Me.Controls.Add(Me.cboCompany)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.dtpDate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.pb)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "DataMigration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DMT (PREMIUM) "
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.dgv1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents pb As System.Windows.Forms.ProgressBar
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnExport1 As System.Windows.Forms.Button
    Friend WithEvents btnLoad1 As System.Windows.Forms.Button
    Friend WithEvents dgv1 As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnExport2 As System.Windows.Forms.Button
    Friend WithEvents btnLoad2 As System.Windows.Forms.Button
    Friend WithEvents dgv2 As System.Windows.Forms.DataGridView
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboAccountGroup As System.Windows.Forms.ComboBox
    Friend WithEvents cboDrCr As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboBaseGroup As System.Windows.Forms.ComboBox
    Friend WithEvents SlNo2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AccountGroup1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BaseGroup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblBackupCompany As System.Windows.Forms.Label
    Friend WithEvents cboCompany As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cboState As System.Windows.Forms.ComboBox
    Friend WithEvents SlNo1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LedgerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AliasName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AccountGroup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OpBalance As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents State As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GSTIN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Address As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MobileNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PhoneNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EmailId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LCostCenter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Area As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SlNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ItemCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ItemName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Category As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PRate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SRate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MRP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Unit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CRatio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SaleUnit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HSNCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GST As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cess As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MNF As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Composition As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BatchCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ExpDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SOH As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CostCenter As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
