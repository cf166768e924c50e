<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CYNORIAEnergiesPayment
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CbSelectImportFile = New System.Windows.Forms.Button()
        Me.TxImportFile = New System.Windows.Forms.TextBox()
        Me.DgvWEEnergiesData = New System.Windows.Forms.DataGridView()
        Me.CboWEEnergiesColumnProperty = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CboWEEnergiesColumnBalance = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CboExpenseAccount = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CbCheck = New System.Windows.Forms.Button()
        Me.DtpCheckDate = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CboBankAccount = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxToEmail = New System.Windows.Forms.TextBox()
        Me.CboWEEnergiesColumnAccountNumber = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxCCEmail = New System.Windows.Forms.TextBox()
        Me.ChkOnlyShowAccountsWithBalance = New System.Windows.Forms.CheckBox()
        Me.CboWEEnergiesColumnPremiseID = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cboVendor = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CboWEEnergiesColumnUnit = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ChkHideAllOtherColumns = New System.Windows.Forms.CheckBox()
        Me.CboWEEnergiesColumnBillDueDate = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxPaymentLookbackDays = New System.Windows.Forms.TextBox()
        CType(Me.DgvWEEnergiesData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label4.Location = New System.Drawing.Point(9, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "WE Energies File:"
        '
        'CbSelectImportFile
        '
        Me.CbSelectImportFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbSelectImportFile.Location = New System.Drawing.Point(865, 13)
        Me.CbSelectImportFile.Name = "CbSelectImportFile"
        Me.CbSelectImportFile.Size = New System.Drawing.Size(34, 20)
        Me.CbSelectImportFile.TabIndex = 0
        Me.CbSelectImportFile.Text = "..."
        Me.CbSelectImportFile.UseVisualStyleBackColor = True
        '
        'TxImportFile
        '
        Me.TxImportFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxImportFile.Enabled = False
        Me.TxImportFile.Location = New System.Drawing.Point(116, 12)
        Me.TxImportFile.Name = "TxImportFile"
        Me.TxImportFile.Size = New System.Drawing.Size(747, 20)
        Me.TxImportFile.TabIndex = 0
        '
        'DgvWEEnergiesData
        '
        Me.DgvWEEnergiesData.AllowUserToAddRows = False
        Me.DgvWEEnergiesData.AllowUserToDeleteRows = False
        Me.DgvWEEnergiesData.AllowUserToOrderColumns = True
        Me.DgvWEEnergiesData.AllowUserToResizeRows = False
        Me.DgvWEEnergiesData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvWEEnergiesData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvWEEnergiesData.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DgvWEEnergiesData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvWEEnergiesData.DefaultCellStyle = DataGridViewCellStyle2
        Me.DgvWEEnergiesData.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvWEEnergiesData.Location = New System.Drawing.Point(2, 65)
        Me.DgvWEEnergiesData.Name = "DgvWEEnergiesData"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvWEEnergiesData.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DgvWEEnergiesData.RowHeadersVisible = False
        Me.DgvWEEnergiesData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvWEEnergiesData.Size = New System.Drawing.Size(861, 488)
        Me.DgvWEEnergiesData.TabIndex = 15
        '
        'CboWEEnergiesColumnProperty
        '
        Me.CboWEEnergiesColumnProperty.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboWEEnergiesColumnProperty.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnProperty.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnProperty.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnProperty.FormattingEnabled = True
        Me.CboWEEnergiesColumnProperty.Location = New System.Drawing.Point(872, 65)
        Me.CboWEEnergiesColumnProperty.Name = "CboWEEnergiesColumnProperty"
        Me.CboWEEnergiesColumnProperty.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnProperty.TabIndex = 1
        Me.CboWEEnergiesColumnProperty.Tag = "Property Column"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(869, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Property Column:"
        '
        'CboWEEnergiesColumnBalance
        '
        Me.CboWEEnergiesColumnBalance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboWEEnergiesColumnBalance.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnBalance.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnBalance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnBalance.FormattingEnabled = True
        Me.CboWEEnergiesColumnBalance.Location = New System.Drawing.Point(872, 143)
        Me.CboWEEnergiesColumnBalance.Name = "CboWEEnergiesColumnBalance"
        Me.CboWEEnergiesColumnBalance.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnBalance.TabIndex = 3
        Me.CboWEEnergiesColumnBalance.Tag = "Balance Column"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(869, 127)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "Balance Column:"
        '
        'CboExpenseAccount
        '
        Me.CboExpenseAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboExpenseAccount.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboExpenseAccount.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboExpenseAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboExpenseAccount.FormattingEnabled = True
        Me.CboExpenseAccount.Location = New System.Drawing.Point(872, 415)
        Me.CboExpenseAccount.Name = "CboExpenseAccount"
        Me.CboExpenseAccount.Size = New System.Drawing.Size(157, 21)
        Me.CboExpenseAccount.TabIndex = 9
        Me.CboExpenseAccount.Tag = "Expense Account"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(869, 399)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 13)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Expense Account:"
        '
        'CbCheck
        '
        Me.CbCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbCheck.Location = New System.Drawing.Point(872, 522)
        Me.CbCheck.Name = "CbCheck"
        Me.CbCheck.Size = New System.Drawing.Size(108, 23)
        Me.CbCheck.TabIndex = 13
        Me.CbCheck.Text = "Create Check"
        Me.CbCheck.UseVisualStyleBackColor = True
        '
        'DtpCheckDate
        '
        Me.DtpCheckDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DtpCheckDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpCheckDate.Location = New System.Drawing.Point(872, 299)
        Me.DtpCheckDate.Name = "DtpCheckDate"
        Me.DtpCheckDate.Size = New System.Drawing.Size(157, 20)
        Me.DtpCheckDate.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(869, 283)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Check Date:"
        '
        'CboBankAccount
        '
        Me.CboBankAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboBankAccount.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboBankAccount.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboBankAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboBankAccount.FormattingEnabled = True
        Me.CboBankAccount.Location = New System.Drawing.Point(872, 337)
        Me.CboBankAccount.Name = "CboBankAccount"
        Me.CboBankAccount.Size = New System.Drawing.Size(157, 21)
        Me.CboBankAccount.TabIndex = 7
        Me.CboBankAccount.Tag = "Bank Account"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(869, 321)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(78, 13)
        Me.Label7.TabIndex = 34
        Me.Label7.Text = "Bank Account:"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(869, 438)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 13)
        Me.Label8.TabIndex = 36
        Me.Label8.Tag = ""
        Me.Label8.Text = "To Email:"
        '
        'TxToEmail
        '
        Me.TxToEmail.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxToEmail.Location = New System.Drawing.Point(872, 454)
        Me.TxToEmail.Name = "TxToEmail"
        Me.TxToEmail.Size = New System.Drawing.Size(157, 20)
        Me.TxToEmail.TabIndex = 11
        Me.TxToEmail.Tag = "To Email"
        '
        'CboWEEnergiesColumnAccountNumber
        '
        Me.CboWEEnergiesColumnAccountNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboWEEnergiesColumnAccountNumber.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnAccountNumber.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnAccountNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnAccountNumber.FormattingEnabled = True
        Me.CboWEEnergiesColumnAccountNumber.Location = New System.Drawing.Point(872, 221)
        Me.CboWEEnergiesColumnAccountNumber.Name = "CboWEEnergiesColumnAccountNumber"
        Me.CboWEEnergiesColumnAccountNumber.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnAccountNumber.TabIndex = 4
        Me.CboWEEnergiesColumnAccountNumber.Tag = "WE Energies Account Number Column"
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(869, 205)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(116, 13)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "WE Acct Num Column:"
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(869, 476)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 13)
        Me.Label10.TabIndex = 40
        Me.Label10.Tag = ""
        Me.Label10.Text = "CC Email:"
        '
        'TxCCEmail
        '
        Me.TxCCEmail.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxCCEmail.Location = New System.Drawing.Point(872, 492)
        Me.TxCCEmail.Name = "TxCCEmail"
        Me.TxCCEmail.Size = New System.Drawing.Size(157, 20)
        Me.TxCCEmail.TabIndex = 12
        Me.TxCCEmail.Tag = "CC Email"
        '
        'ChkOnlyShowAccountsWithBalance
        '
        Me.ChkOnlyShowAccountsWithBalance.AutoSize = True
        Me.ChkOnlyShowAccountsWithBalance.Enabled = False
        Me.ChkOnlyShowAccountsWithBalance.Location = New System.Drawing.Point(12, 41)
        Me.ChkOnlyShowAccountsWithBalance.Name = "ChkOnlyShowAccountsWithBalance"
        Me.ChkOnlyShowAccountsWithBalance.Size = New System.Drawing.Size(201, 17)
        Me.ChkOnlyShowAccountsWithBalance.TabIndex = 41
        Me.ChkOnlyShowAccountsWithBalance.Text = "Only Show Accounts With a Balance"
        Me.ChkOnlyShowAccountsWithBalance.UseVisualStyleBackColor = True
        '
        'CboWEEnergiesColumnPremiseID
        '
        Me.CboWEEnergiesColumnPremiseID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboWEEnergiesColumnPremiseID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnPremiseID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnPremiseID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnPremiseID.FormattingEnabled = True
        Me.CboWEEnergiesColumnPremiseID.Location = New System.Drawing.Point(872, 260)
        Me.CboWEEnergiesColumnPremiseID.Name = "CboWEEnergiesColumnPremiseID"
        Me.CboWEEnergiesColumnPremiseID.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnPremiseID.TabIndex = 5
        Me.CboWEEnergiesColumnPremiseID.Tag = "Premise ID Column"
        '
        'Label11
        '
        Me.Label11.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(869, 244)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(99, 13)
        Me.Label11.TabIndex = 45
        Me.Label11.Text = "Premise ID Column:"
        '
        'cboVendor
        '
        Me.cboVendor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboVendor.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboVendor.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboVendor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboVendor.FormattingEnabled = True
        Me.cboVendor.Location = New System.Drawing.Point(872, 376)
        Me.cboVendor.Name = "cboVendor"
        Me.cboVendor.Size = New System.Drawing.Size(157, 21)
        Me.cboVendor.TabIndex = 8
        Me.cboVendor.Tag = "Vendor"
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(869, 360)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(44, 13)
        Me.Label12.TabIndex = 47
        Me.Label12.Text = "Vendor:"
        '
        'CboWEEnergiesColumnUnit
        '
        Me.CboWEEnergiesColumnUnit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboWEEnergiesColumnUnit.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnUnit.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnUnit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnUnit.FormattingEnabled = True
        Me.CboWEEnergiesColumnUnit.Location = New System.Drawing.Point(872, 104)
        Me.CboWEEnergiesColumnUnit.Name = "CboWEEnergiesColumnUnit"
        Me.CboWEEnergiesColumnUnit.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnUnit.TabIndex = 2
        Me.CboWEEnergiesColumnUnit.Tag = "Unit Column"
        '
        'Label13
        '
        Me.Label13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(869, 88)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(67, 13)
        Me.Label13.TabIndex = 49
        Me.Label13.Text = "Unit Column:"
        '
        'ChkHideAllOtherColumns
        '
        Me.ChkHideAllOtherColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChkHideAllOtherColumns.AutoSize = True
        Me.ChkHideAllOtherColumns.Enabled = False
        Me.ChkHideAllOtherColumns.Location = New System.Drawing.Point(729, 41)
        Me.ChkHideAllOtherColumns.Name = "ChkHideAllOtherColumns"
        Me.ChkHideAllOtherColumns.Size = New System.Drawing.Size(134, 17)
        Me.ChkHideAllOtherColumns.TabIndex = 50
        Me.ChkHideAllOtherColumns.Text = "Hide All Other Columns"
        Me.ChkHideAllOtherColumns.UseVisualStyleBackColor = True
        '
        'CboWEEnergiesColumnBillDueDate
        '
        Me.CboWEEnergiesColumnBillDueDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CboWEEnergiesColumnBillDueDate.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboWEEnergiesColumnBillDueDate.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboWEEnergiesColumnBillDueDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboWEEnergiesColumnBillDueDate.FormattingEnabled = True
        Me.CboWEEnergiesColumnBillDueDate.Location = New System.Drawing.Point(872, 182)
        Me.CboWEEnergiesColumnBillDueDate.Name = "CboWEEnergiesColumnBillDueDate"
        Me.CboWEEnergiesColumnBillDueDate.Size = New System.Drawing.Size(157, 21)
        Me.CboWEEnergiesColumnBillDueDate.TabIndex = 51
        Me.CboWEEnergiesColumnBillDueDate.Tag = "Balance Column"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(869, 166)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 13)
        Me.Label6.TabIndex = 52
        Me.Label6.Text = "Bill Due Date Column:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(262, 41)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(129, 13)
        Me.Label14.TabIndex = 53
        Me.Label14.Text = "Payment Lookback Days:"
        '
        'TxPaymentLookbackDays
        '
        Me.TxPaymentLookbackDays.Location = New System.Drawing.Point(395, 38)
        Me.TxPaymentLookbackDays.Name = "TxPaymentLookbackDays"
        Me.TxPaymentLookbackDays.Size = New System.Drawing.Size(29, 20)
        Me.TxPaymentLookbackDays.TabIndex = 54
        Me.TxPaymentLookbackDays.Text = "0"
        Me.TxPaymentLookbackDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CYNORIAEnergiesPayment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1041, 561)
        Me.Controls.Add(Me.TxPaymentLookbackDays)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.CboWEEnergiesColumnBillDueDate)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ChkHideAllOtherColumns)
        Me.Controls.Add(Me.CboWEEnergiesColumnUnit)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.cboVendor)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.CboWEEnergiesColumnPremiseID)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.ChkOnlyShowAccountsWithBalance)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxCCEmail)
        Me.Controls.Add(Me.CboWEEnergiesColumnAccountNumber)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxToEmail)
        Me.Controls.Add(Me.CboBankAccount)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.DtpCheckDate)
        Me.Controls.Add(Me.CbCheck)
        Me.Controls.Add(Me.CboExpenseAccount)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CboWEEnergiesColumnBalance)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CboWEEnergiesColumnProperty)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DgvWEEnergiesData)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CbSelectImportFile)
        Me.Controls.Add(Me.TxImportFile)
        Me.MinimumSize = New System.Drawing.Size(1057, 600)
        Me.Name = "CYNORIAEnergiesPayment"
        Me.Text = "WE Energies Payment"
        CType(Me.DgvWEEnergiesData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label4 As Label
    Friend WithEvents CbSelectImportFile As Button
    Friend WithEvents TxImportFile As TextBox
    Friend WithEvents DgvWEEnergiesData As DataGridView
    Friend WithEvents CboWEEnergiesColumnProperty As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CboWEEnergiesColumnBalance As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CboExpenseAccount As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CbCheck As Button
    Friend WithEvents DtpCheckDate As DateTimePicker
    Friend WithEvents Label5 As Label
    Friend WithEvents CboBankAccount As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents TxToEmail As TextBox
    Friend WithEvents CboWEEnergiesColumnAccountNumber As ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents TxCCEmail As TextBox
    Friend WithEvents ChkOnlyShowAccountsWithBalance As CheckBox
    Friend WithEvents CboWEEnergiesColumnPremiseID As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents cboVendor As ComboBox
    Friend WithEvents Label12 As Label
    Friend WithEvents CboWEEnergiesColumnUnit As ComboBox
    Friend WithEvents Label13 As Label
    Friend WithEvents ChkHideAllOtherColumns As CheckBox
    Friend WithEvents CboWEEnergiesColumnBillDueDate As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents TxPaymentLookbackDays As TextBox
End Class
