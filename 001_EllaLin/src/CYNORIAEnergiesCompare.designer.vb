Partial Class CYNORIAEnergiesCompare
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle5 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CbSelectImportFile = New System.Windows.Forms.Button()
        Me.TxImportFile = New System.Windows.Forms.TextBox()
        Me.CbCompare = New System.Windows.Forms.Button()
        Me.CboRentManagerAssetUDFPremiseID = New System.Windows.Forms.ComboBox()
        Me.CboWEEnergiesColumnUnit = New System.Windows.Forms.ComboBox()
        Me.CboWEEnergiesColumnProperty = New System.Windows.Forms.ComboBox()
        Me.CboWEEnergiesColumnPremiseID = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CboWEEnergiesColumnCompare = New System.Windows.Forms.ComboBox()
        Me.CboRentManagerAssetUDFCompare = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CboRentManagerUnitUDFCompare = New System.Windows.Forms.ComboBox()
        Me.CboRentManagerUnitUDFPremiseID = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.DgvDataChanged = New System.Windows.Forms.DataGridView()
        Me.CmsDataChanged = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedRowsToClipboardDataChanged = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TsmiUpdateSelectedUDVsInRentManager = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmiEmailSelectedChanges = New System.Windows.Forms.ToolStripMenuItem()
        Me.TbWEEnergies = New System.Windows.Forms.TabControl()
        Me.TpDataChanged = New System.Windows.Forms.TabPage()
        Me.TpMissingInWE = New System.Windows.Forms.TabPage()
        Me.DgvMissingInWE = New System.Windows.Forms.DataGridView()
        Me.CmsMissingInWE = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedRowsToClipboardMissingInWE = New System.Windows.Forms.ToolStripMenuItem()
        Me.TpMissingInRM = New System.Windows.Forms.TabPage()
        Me.DgvMissingInRM = New System.Windows.Forms.DataGridView()
        Me.CmsMissingInRM = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedRowsToClipboardMissingInRM = New System.Windows.Forms.ToolStripMenuItem()
        Me.GbLinkFields = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DgvAssetTypes = New System.Windows.Forms.DataGridView()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CboWEEnergiesColumnAccountStatus = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        CType(Me.DgvDataChanged, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsDataChanged.SuspendLayout()
        Me.TbWEEnergies.SuspendLayout()
        Me.TpDataChanged.SuspendLayout()
        Me.TpMissingInWE.SuspendLayout()
        CType(Me.DgvMissingInWE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsMissingInWE.SuspendLayout()
        Me.TpMissingInRM.SuspendLayout()
        CType(Me.DgvMissingInRM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsMissingInRM.SuspendLayout()
        Me.GbLinkFields.SuspendLayout()
        CType(Me.DgvAssetTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label4.Location = New System.Drawing.Point(12, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "WE Energies File:"
        '
        'CbSelectImportFile
        '
        Me.CbSelectImportFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbSelectImportFile.Location = New System.Drawing.Point(860, 7)
        Me.CbSelectImportFile.Name = "CbSelectImportFile"
        Me.CbSelectImportFile.Size = New System.Drawing.Size(34, 20)
        Me.CbSelectImportFile.TabIndex = 1
        Me.CbSelectImportFile.Text = "..."
        Me.CbSelectImportFile.UseVisualStyleBackColor = True
        '
        'TxImportFile
        '
        Me.TxImportFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxImportFile.Enabled = False
        Me.TxImportFile.Location = New System.Drawing.Point(119, 7)
        Me.TxImportFile.Name = "TxImportFile"
        Me.TxImportFile.Size = New System.Drawing.Size(737, 20)
        Me.TxImportFile.TabIndex = 0
        '
        'CbCompare
        '
        Me.CbCompare.Location = New System.Drawing.Point(739, 203)
        Me.CbCompare.Name = "CbCompare"
        Me.CbCompare.Size = New System.Drawing.Size(75, 23)
        Me.CbCompare.TabIndex = 4
        Me.CbCompare.Text = "&Compare"
        Me.CbCompare.UseVisualStyleBackColor = True
        '
        'CboRentManagerAssetUDFPremiseID
        '
        Me.CboRentManagerAssetUDFPremiseID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboRentManagerAssetUDFPremiseID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboRentManagerAssetUDFPremiseID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboRentManagerAssetUDFPremiseID.FormattingEnabled = True
        Me.CboRentManagerAssetUDFPremiseID.Location = New System.Drawing.Point(251, 98)
        Me.CboRentManagerAssetUDFPremiseID.Name = "CboRentManagerAssetUDFPremiseID"
        Me.CboRentManagerAssetUDFPremiseID.Size = New System.Drawing.Size(157, 21)
        Me.CboRentManagerAssetUDFPremiseID.TabIndex = 5
        Me.CboRentManagerAssetUDFPremiseID.Tag = "Rent Manager Asset Premise ID"
        '
        'CboWEEnergiesColumnUnit
        '
        Me.CboWEEnergiesColumnUnit.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnUnit.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnUnit.FormattingEnabled = True
        Me.CboWEEnergiesColumnUnit.Location = New System.Drawing.Point(88, 71)
        Me.CboWEEnergiesColumnUnit.Name = "CboWEEnergiesColumnUnit"
        Me.CboWEEnergiesColumnUnit.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnUnit.TabIndex = 1
        Me.CboWEEnergiesColumnUnit.Tag = "WE Energies Unit"
        '
        'CboWEEnergiesColumnProperty
        '
        Me.CboWEEnergiesColumnProperty.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnProperty.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnProperty.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnProperty.FormattingEnabled = True
        Me.CboWEEnergiesColumnProperty.Location = New System.Drawing.Point(88, 44)
        Me.CboWEEnergiesColumnProperty.Name = "CboWEEnergiesColumnProperty"
        Me.CboWEEnergiesColumnProperty.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnProperty.TabIndex = 0
        Me.CboWEEnergiesColumnProperty.Tag = "WE Energies Property"
        '
        'CboWEEnergiesColumnPremiseID
        '
        Me.CboWEEnergiesColumnPremiseID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnPremiseID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnPremiseID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnPremiseID.FormattingEnabled = True
        Me.CboWEEnergiesColumnPremiseID.Location = New System.Drawing.Point(88, 98)
        Me.CboWEEnergiesColumnPremiseID.Name = "CboWEEnergiesColumnPremiseID"
        Me.CboWEEnergiesColumnPremiseID.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnPremiseID.TabIndex = 2
        Me.CboWEEnergiesColumnPremiseID.Tag = "WE Energies Premise ID"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(29, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Property:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(17, 102)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Premise ID:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(49, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Unit:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(85, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 13)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "WE Energies File"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(248, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 13)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Rent Manager Asset"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(413, 71)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(57, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Unit Name"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(251, 47)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(105, 13)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Property Short Name"
        '
        'CboWEEnergiesColumnCompare
        '
        Me.CboWEEnergiesColumnCompare.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnCompare.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnCompare.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnCompare.FormattingEnabled = True
        Me.CboWEEnergiesColumnCompare.Location = New System.Drawing.Point(88, 125)
        Me.CboWEEnergiesColumnCompare.Name = "CboWEEnergiesColumnCompare"
        Me.CboWEEnergiesColumnCompare.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnCompare.TabIndex = 3
        Me.CboWEEnergiesColumnCompare.Tag = "WE Energies Compare"
        '
        'CboRentManagerAssetUDFCompare
        '
        Me.CboRentManagerAssetUDFCompare.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboRentManagerAssetUDFCompare.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboRentManagerAssetUDFCompare.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboRentManagerAssetUDFCompare.FormattingEnabled = True
        Me.CboRentManagerAssetUDFCompare.Location = New System.Drawing.Point(251, 125)
        Me.CboRentManagerAssetUDFCompare.Name = "CboRentManagerAssetUDFCompare"
        Me.CboRentManagerAssetUDFCompare.Size = New System.Drawing.Size(157, 21)
        Me.CboRentManagerAssetUDFCompare.TabIndex = 6
        Me.CboRentManagerAssetUDFCompare.Tag = "Rent Manager Asset Compare"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(413, 21)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(97, 13)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "Rent Manager Unit"
        '
        'CboRentManagerUnitUDFCompare
        '
        Me.CboRentManagerUnitUDFCompare.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboRentManagerUnitUDFCompare.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboRentManagerUnitUDFCompare.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboRentManagerUnitUDFCompare.FormattingEnabled = True
        Me.CboRentManagerUnitUDFCompare.Location = New System.Drawing.Point(416, 125)
        Me.CboRentManagerUnitUDFCompare.Name = "CboRentManagerUnitUDFCompare"
        Me.CboRentManagerUnitUDFCompare.Size = New System.Drawing.Size(157, 21)
        Me.CboRentManagerUnitUDFCompare.TabIndex = 8
        Me.CboRentManagerUnitUDFCompare.Tag = "Rent Manager Unit Compare"
        '
        'CboRentManagerUnitUDFPremiseID
        '
        Me.CboRentManagerUnitUDFPremiseID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboRentManagerUnitUDFPremiseID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboRentManagerUnitUDFPremiseID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboRentManagerUnitUDFPremiseID.FormattingEnabled = True
        Me.CboRentManagerUnitUDFPremiseID.Location = New System.Drawing.Point(416, 98)
        Me.CboRentManagerUnitUDFPremiseID.Name = "CboRentManagerUnitUDFPremiseID"
        Me.CboRentManagerUnitUDFPremiseID.Size = New System.Drawing.Size(157, 21)
        Me.CboRentManagerUnitUDFPremiseID.TabIndex = 7
        Me.CboRentManagerUnitUDFPremiseID.Tag = "Rent Manager Unit Premise ID"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(413, 47)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(105, 13)
        Me.Label11.TabIndex = 34
        Me.Label11.Text = "Property Short Name"
        '
        'DgvDataChanged
        '
        Me.DgvDataChanged.AllowUserToAddRows = False
        Me.DgvDataChanged.AllowUserToDeleteRows = False
        Me.DgvDataChanged.AllowUserToOrderColumns = True
        Me.DgvDataChanged.AllowUserToResizeRows = False
        Me.DgvDataChanged.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DgvDataChanged.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvDataChanged.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DgvDataChanged.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvDataChanged.ContextMenuStrip = Me.CmsDataChanged
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvDataChanged.DefaultCellStyle = DataGridViewCellStyle6
        Me.DgvDataChanged.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvDataChanged.Location = New System.Drawing.Point(5, 3)
        Me.DgvDataChanged.Name = "DgvDataChanged"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvDataChanged.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DgvDataChanged.RowHeadersVisible = False
        Me.DgvDataChanged.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvDataChanged.Size = New System.Drawing.Size(943, 258)
        Me.DgvDataChanged.TabIndex = 14
        '
        'CmsDataChanged
        '
        Me.CmsDataChanged.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedRowsToClipboardDataChanged, Me.ToolStripSeparator1, Me.TsmiUpdateSelectedUDVsInRentManager, Me.TsmiEmailSelectedChanges})
        Me.CmsDataChanged.Name = "CmsDataChanged"
        Me.CmsDataChanged.Size = New System.Drawing.Size(356, 76)
        '
        'TsmiCopySelectedRowsToClipboardDataChanged
        '
        Me.TsmiCopySelectedRowsToClipboardDataChanged.Name = "TsmiCopySelectedRowsToClipboardDataChanged"
        Me.TsmiCopySelectedRowsToClipboardDataChanged.Size = New System.Drawing.Size(355, 22)
        Me.TsmiCopySelectedRowsToClipboardDataChanged.Text = "Copy Selected Rows To Clipboard"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(352, 6)
        '
        'TsmiUpdateSelectedUDVsInRentManager
        '
        Me.TsmiUpdateSelectedUDVsInRentManager.Enabled = False
        Me.TsmiUpdateSelectedUDVsInRentManager.Name = "TsmiUpdateSelectedUDVsInRentManager"
        Me.TsmiUpdateSelectedUDVsInRentManager.Size = New System.Drawing.Size(355, 22)
        Me.TsmiUpdateSelectedUDVsInRentManager.Text = "Update Selected User Defined Values In Rent Manager"
        '
        'TsmiEmailSelectedChanges
        '
        Me.TsmiEmailSelectedChanges.Enabled = False
        Me.TsmiEmailSelectedChanges.Name = "TsmiEmailSelectedChanges"
        Me.TsmiEmailSelectedChanges.Size = New System.Drawing.Size(355, 22)
        Me.TsmiEmailSelectedChanges.Text = "Email Selected Changes..."
        '
        'TbWEEnergies
        '
        Me.TbWEEnergies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TbWEEnergies.Controls.Add(Me.TpDataChanged)
        Me.TbWEEnergies.Controls.Add(Me.TpMissingInWE)
        Me.TbWEEnergies.Controls.Add(Me.TpMissingInRM)
        Me.TbWEEnergies.Location = New System.Drawing.Point(3, 232)
        Me.TbWEEnergies.Name = "TbWEEnergies"
        Me.TbWEEnergies.SelectedIndex = 0
        Me.TbWEEnergies.Size = New System.Drawing.Size(959, 290)
        Me.TbWEEnergies.TabIndex = 35
        '
        'TpDataChanged
        '
        Me.TpDataChanged.Controls.Add(Me.DgvDataChanged)
        Me.TpDataChanged.Location = New System.Drawing.Point(4, 22)
        Me.TpDataChanged.Name = "TpDataChanged"
        Me.TpDataChanged.Padding = New System.Windows.Forms.Padding(3)
        Me.TpDataChanged.Size = New System.Drawing.Size(951, 264)
        Me.TpDataChanged.TabIndex = 0
        Me.TpDataChanged.Text = TabTextDataChanged
        Me.TpDataChanged.UseVisualStyleBackColor = True
        '
        'TpMissingInWE
        '
        Me.TpMissingInWE.Controls.Add(Me.DgvMissingInWE)
        Me.TpMissingInWE.Location = New System.Drawing.Point(4, 22)
        Me.TpMissingInWE.Name = "TpMissingInWE"
        Me.TpMissingInWE.Padding = New System.Windows.Forms.Padding(3)
        Me.TpMissingInWE.Size = New System.Drawing.Size(951, 267)
        Me.TpMissingInWE.TabIndex = 1
        Me.TpMissingInWE.Text = "Missing In WE Energies"
        Me.TpMissingInWE.UseVisualStyleBackColor = True
        '
        'DgvMissingInWE
        '
        Me.DgvMissingInWE.AllowUserToAddRows = False
        Me.DgvMissingInWE.AllowUserToDeleteRows = False
        Me.DgvMissingInWE.AllowUserToOrderColumns = True
        Me.DgvMissingInWE.AllowUserToResizeRows = False
        Me.DgvMissingInWE.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DgvMissingInWE.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvMissingInWE.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.DgvMissingInWE.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvMissingInWE.ContextMenuStrip = Me.CmsMissingInWE
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvMissingInWE.DefaultCellStyle = DataGridViewCellStyle1
        Me.DgvMissingInWE.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvMissingInWE.Location = New System.Drawing.Point(3, 3)
        Me.DgvMissingInWE.Name = "DgvMissingInWE"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvMissingInWE.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DgvMissingInWE.RowHeadersVisible = False
        Me.DgvMissingInWE.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvMissingInWE.Size = New System.Drawing.Size(945, 261)
        Me.DgvMissingInWE.TabIndex = 15
        '
        'CmsMissingInWE
        '
        Me.CmsMissingInWE.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedRowsToClipboardMissingInWE})
        Me.CmsMissingInWE.Name = "CmsMissingInWE"
        Me.CmsMissingInWE.Size = New System.Drawing.Size(252, 26)
        '
        'TsmiCopySelectedRowsToClipboardMissingInWE
        '
        Me.TsmiCopySelectedRowsToClipboardMissingInWE.Name = "TsmiCopySelectedRowsToClipboardMissingInWE"
        Me.TsmiCopySelectedRowsToClipboardMissingInWE.Size = New System.Drawing.Size(251, 22)
        Me.TsmiCopySelectedRowsToClipboardMissingInWE.Text = "Copy Selected Rows To Clipboard"
        '
        'TpMissingInRM
        '
        Me.TpMissingInRM.Controls.Add(Me.DgvMissingInRM)
        Me.TpMissingInRM.Location = New System.Drawing.Point(4, 22)
        Me.TpMissingInRM.Name = "TpMissingInRM"
        Me.TpMissingInRM.Padding = New System.Windows.Forms.Padding(3)
        Me.TpMissingInRM.Size = New System.Drawing.Size(951, 267)
        Me.TpMissingInRM.TabIndex = 2
        Me.TpMissingInRM.Text = "Missing In Rent Manager"
        Me.TpMissingInRM.UseVisualStyleBackColor = True
        '
        'DgvMissingInRM
        '
        Me.DgvMissingInRM.AllowUserToAddRows = False
        Me.DgvMissingInRM.AllowUserToDeleteRows = False
        Me.DgvMissingInRM.AllowUserToOrderColumns = True
        Me.DgvMissingInRM.AllowUserToResizeRows = False
        Me.DgvMissingInRM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DgvMissingInRM.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvMissingInRM.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DgvMissingInRM.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvMissingInRM.ContextMenuStrip = Me.CmsMissingInRM
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvMissingInRM.DefaultCellStyle = DataGridViewCellStyle4
        Me.DgvMissingInRM.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvMissingInRM.Location = New System.Drawing.Point(5, 3)
        Me.DgvMissingInRM.Name = "DgvMissingInRM"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvMissingInRM.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.DgvMissingInRM.RowHeadersVisible = False
        Me.DgvMissingInRM.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvMissingInRM.Size = New System.Drawing.Size(943, 261)
        Me.DgvMissingInRM.TabIndex = 16
        '
        'CmsMissingInRM
        '
        Me.CmsMissingInRM.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedRowsToClipboardMissingInRM})
        Me.CmsMissingInRM.Name = "CmsMissingInRM"
        Me.CmsMissingInRM.Size = New System.Drawing.Size(252, 26)
        '
        'TsmiCopySelectedRowsToClipboardMissingInRM
        '
        Me.TsmiCopySelectedRowsToClipboardMissingInRM.Name = "TsmiCopySelectedRowsToClipboardMissingInRM"
        Me.TsmiCopySelectedRowsToClipboardMissingInRM.Size = New System.Drawing.Size(251, 22)
        Me.TsmiCopySelectedRowsToClipboardMissingInRM.Text = "Copy Selected Rows To Clipboard"
        '
        'GbLinkFields
        '
        Me.GbLinkFields.Controls.Add(Me.Label13)
        Me.GbLinkFields.Controls.Add(Me.CboWEEnergiesColumnAccountStatus)
        Me.GbLinkFields.Controls.Add(Me.Label9)
        Me.GbLinkFields.Controls.Add(Me.CboRentManagerAssetUDFCompare)
        Me.GbLinkFields.Controls.Add(Me.CboWEEnergiesColumnCompare)
        Me.GbLinkFields.Controls.Add(Me.Label5)
        Me.GbLinkFields.Controls.Add(Me.CboRentManagerUnitUDFCompare)
        Me.GbLinkFields.Controls.Add(Me.CboRentManagerAssetUDFPremiseID)
        Me.GbLinkFields.Controls.Add(Me.Label11)
        Me.GbLinkFields.Controls.Add(Me.CboWEEnergiesColumnUnit)
        Me.GbLinkFields.Controls.Add(Me.CboWEEnergiesColumnProperty)
        Me.GbLinkFields.Controls.Add(Me.CboRentManagerUnitUDFPremiseID)
        Me.GbLinkFields.Controls.Add(Me.CboWEEnergiesColumnPremiseID)
        Me.GbLinkFields.Controls.Add(Me.Label10)
        Me.GbLinkFields.Controls.Add(Me.Label1)
        Me.GbLinkFields.Controls.Add(Me.Label2)
        Me.GbLinkFields.Controls.Add(Me.Label3)
        Me.GbLinkFields.Controls.Add(Me.Label6)
        Me.GbLinkFields.Controls.Add(Me.Label8)
        Me.GbLinkFields.Controls.Add(Me.Label7)
        Me.GbLinkFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GbLinkFields.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.GbLinkFields.Location = New System.Drawing.Point(27, 44)
        Me.GbLinkFields.Name = "GbLinkFields"
        Me.GbLinkFields.Size = New System.Drawing.Size(586, 182)
        Me.GbLinkFields.TabIndex = 2
        Me.GbLinkFields.TabStop = False
        Me.GbLinkFields.Text = "Link Fields"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(26, 128)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(52, 13)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "Compare:"
        '
        'DgvAssetTypes
        '
        Me.DgvAssetTypes.AllowUserToAddRows = False
        Me.DgvAssetTypes.AllowUserToDeleteRows = False
        Me.DgvAssetTypes.AllowUserToOrderColumns = True
        Me.DgvAssetTypes.AllowUserToResizeRows = False
        Me.DgvAssetTypes.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvAssetTypes.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.DgvAssetTypes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvAssetTypes.ContextMenuStrip = Me.CmsDataChanged
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvAssetTypes.DefaultCellStyle = DataGridViewCellStyle11
        Me.DgvAssetTypes.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvAssetTypes.Location = New System.Drawing.Point(625, 67)
        Me.DgvAssetTypes.Name = "DgvAssetTypes"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvAssetTypes.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.DgvAssetTypes.RowHeadersVisible = False
        Me.DgvAssetTypes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvAssetTypes.Size = New System.Drawing.Size(108, 159)
        Me.DgvAssetTypes.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label12.Location = New System.Drawing.Point(625, 44)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(76, 13)
        Me.Label12.TabIndex = 36
        Me.Label12.Text = "Asset Types"
        '
        'CboWEEnergiesColumnAccountStatus
        '
        Me.CboWEEnergiesColumnAccountStatus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnAccountStatus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnAccountStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnAccountStatus.FormattingEnabled = True
        Me.CboWEEnergiesColumnAccountStatus.Location = New System.Drawing.Point(88, 152)
        Me.CboWEEnergiesColumnAccountStatus.Name = "CboWEEnergiesColumnAccountStatus"
        Me.CboWEEnergiesColumnAccountStatus.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnAccountStatus.TabIndex = 4
        Me.CboWEEnergiesColumnAccountStatus.Tag = "WE Energies Compare"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(13, 155)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(65, 13)
        Me.Label13.TabIndex = 37
        Me.Label13.Text = "Acct Status:"
        '
        'CYNORIAEnergiesCompare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(959, 521)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.DgvAssetTypes)
        Me.Controls.Add(Me.GbLinkFields)
        Me.Controls.Add(Me.TbWEEnergies)
        Me.Controls.Add(Me.CbCompare)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CbSelectImportFile)
        Me.Controls.Add(Me.TxImportFile)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(750, 514)
        Me.Name = "CYNORIAEnergiesCompare"
        Me.Text = " "
        CType(Me.DgvDataChanged, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsDataChanged.ResumeLayout(False)
        Me.TbWEEnergies.ResumeLayout(False)
        Me.TpDataChanged.ResumeLayout(False)
        Me.TpMissingInWE.ResumeLayout(False)
        CType(Me.DgvMissingInWE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsMissingInWE.ResumeLayout(False)
        Me.TpMissingInRM.ResumeLayout(False)
        CType(Me.DgvMissingInRM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsMissingInRM.ResumeLayout(False)
        Me.GbLinkFields.ResumeLayout(False)
        Me.GbLinkFields.PerformLayout()
        CType(Me.DgvAssetTypes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
