<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FChargeLateFees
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
        Me.components = New System.ComponentModel.Container()
        Me.CbRefresh = New System.Windows.Forms.Button()
        Me.CboRentChargeTypes = New System.Windows.Forms.ComboBox()
        Me.DtpStartDate = New System.Windows.Forms.DateTimePicker()
        Me.DtpEndDate = New System.Windows.Forms.DateTimePicker()
        Me.CmsTenants = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmiCopyAllRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CboLateFeeChargeTypes = New System.Windows.Forms.ComboBox()
        Me.TxLateFeeMemo = New System.Windows.Forms.TextBox()
        Me.TxLateFeeAmount = New System.Windows.Forms.TextBox()
        Me.CbCharge = New System.Windows.Forms.Button()
        Me.LblTotalTenants = New System.Windows.Forms.Label()
        Me.ChkAppendMonthYear = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxRentBalanceThreshold = New System.Windows.Forms.TextBox()
        Me.CboUDFs = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxUDFValue = New System.Windows.Forms.TextBox()
        Me.DgvTenants = New System.Windows.Forms.DataGridView()
        Me.CmsTenants.SuspendLayout()
        CType(Me.DgvTenants, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CbRefresh
        '
        Me.CbRefresh.Location = New System.Drawing.Point(697, 7)
        Me.CbRefresh.Name = "CbRefresh"
        Me.CbRefresh.Size = New System.Drawing.Size(75, 23)
        Me.CbRefresh.TabIndex = 6
        Me.CbRefresh.Text = "&Refresh"
        Me.CbRefresh.UseVisualStyleBackColor = True
        '
        'CboRentChargeTypes
        '
        Me.CboRentChargeTypes.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboRentChargeTypes.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboRentChargeTypes.FormattingEnabled = True
        Me.CboRentChargeTypes.Location = New System.Drawing.Point(357, 9)
        Me.CboRentChargeTypes.Name = "CboRentChargeTypes"
        Me.CboRentChargeTypes.Size = New System.Drawing.Size(87, 21)
        Me.CboRentChargeTypes.TabIndex = 2
        Me.CboRentChargeTypes.Tag = "Rent Charge Type"
        '
        'DtpStartDate
        '
        Me.DtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpStartDate.Location = New System.Drawing.Point(86, 10)
        Me.DtpStartDate.Name = "DtpStartDate"
        Me.DtpStartDate.Size = New System.Drawing.Size(106, 20)
        Me.DtpStartDate.TabIndex = 0
        Me.DtpStartDate.Value = New Date(2021, 8, 1, 21, 45, 0, 0)
        '
        'DtpEndDate
        '
        Me.DtpEndDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpEndDate.Location = New System.Drawing.Point(86, 34)
        Me.DtpEndDate.Name = "DtpEndDate"
        Me.DtpEndDate.Size = New System.Drawing.Size(106, 20)
        Me.DtpEndDate.TabIndex = 1
        Me.DtpEndDate.Value = New Date(2021, 8, 7, 21, 45, 0, 0)
        '
        'CmsTenants
        '
        Me.CmsTenants.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedRows, Me.TsmiCopyAllRows})
        Me.CmsTenants.Name = "CmsTenants"
        Me.CmsTenants.Size = New System.Drawing.Size(181, 48)
        '
        'TsmiCopySelectedRows
        '
        Me.TsmiCopySelectedRows.Name = "TsmiCopySelectedRows"
        Me.TsmiCopySelectedRows.Size = New System.Drawing.Size(180, 22)
        Me.TsmiCopySelectedRows.Text = "Copy &Selected Rows"
        '
        'TsmiCopyAllRows
        '
        Me.TsmiCopyAllRows.Name = "TsmiCopyAllRows"
        Me.TsmiCopyAllRows.Size = New System.Drawing.Size(180, 22)
        Me.TsmiCopyAllRows.Text = "Copy &All Rows"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Start Date:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(249, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Rent Charge Type:"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 407)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Late Fee Memo:"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(298, 407)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Late Fee Amount:"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(458, 407)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(116, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Late Fee Charge Type:"
        '
        'CboLateFeeChargeTypes
        '
        Me.CboLateFeeChargeTypes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CboLateFeeChargeTypes.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboLateFeeChargeTypes.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboLateFeeChargeTypes.FormattingEnabled = True
        Me.CboLateFeeChargeTypes.Location = New System.Drawing.Point(578, 404)
        Me.CboLateFeeChargeTypes.Name = "CboLateFeeChargeTypes"
        Me.CboLateFeeChargeTypes.Size = New System.Drawing.Size(93, 21)
        Me.CboLateFeeChargeTypes.TabIndex = 10
        Me.CboLateFeeChargeTypes.Tag = "Late Fee Charge Type"
        '
        'TxLateFeeMemo
        '
        Me.TxLateFeeMemo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TxLateFeeMemo.Location = New System.Drawing.Point(93, 404)
        Me.TxLateFeeMemo.Name = "TxLateFeeMemo"
        Me.TxLateFeeMemo.Size = New System.Drawing.Size(199, 20)
        Me.TxLateFeeMemo.TabIndex = 7
        '
        'TxLateFeeAmount
        '
        Me.TxLateFeeAmount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TxLateFeeAmount.Location = New System.Drawing.Point(392, 404)
        Me.TxLateFeeAmount.Name = "TxLateFeeAmount"
        Me.TxLateFeeAmount.Size = New System.Drawing.Size(52, 20)
        Me.TxLateFeeAmount.TabIndex = 9
        Me.TxLateFeeAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CbCharge
        '
        Me.CbCharge.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CbCharge.Location = New System.Drawing.Point(695, 402)
        Me.CbCharge.Name = "CbCharge"
        Me.CbCharge.Size = New System.Drawing.Size(75, 23)
        Me.CbCharge.TabIndex = 11
        Me.CbCharge.Text = "&Charge"
        Me.CbCharge.UseVisualStyleBackColor = True
        '
        'LblTotalTenants
        '
        Me.LblTotalTenants.AutoSize = True
        Me.LblTotalTenants.Location = New System.Drawing.Point(694, 41)
        Me.LblTotalTenants.Name = "LblTotalTenants"
        Me.LblTotalTenants.Size = New System.Drawing.Size(76, 13)
        Me.LblTotalTenants.TabIndex = 17
        Me.LblTotalTenants.Text = "Total Tenants:"
        '
        'ChkAppendMonthYear
        '
        Me.ChkAppendMonthYear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ChkAppendMonthYear.AutoSize = True
        Me.ChkAppendMonthYear.Checked = True
        Me.ChkAppendMonthYear.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAppendMonthYear.Location = New System.Drawing.Point(93, 429)
        Me.ChkAppendMonthYear.Name = "ChkAppendMonthYear"
        Me.ChkAppendMonthYear.Size = New System.Drawing.Size(167, 17)
        Me.ChkAppendMonthYear.TabIndex = 8
        Me.ChkAppendMonthYear.Text = "Append Month/Year to Memo"
        Me.ChkAppendMonthYear.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(221, 37)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(125, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Rent Balance Threshold:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(25, 37)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 13)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "End Date:"
        '
        'TxRentBalanceThreshold
        '
        Me.TxRentBalanceThreshold.Location = New System.Drawing.Point(357, 34)
        Me.TxRentBalanceThreshold.Name = "TxRentBalanceThreshold"
        Me.TxRentBalanceThreshold.Size = New System.Drawing.Size(87, 20)
        Me.TxRentBalanceThreshold.TabIndex = 3
        Me.TxRentBalanceThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CboUDFs
        '
        Me.CboUDFs.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboUDFs.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboUDFs.FormattingEnabled = True
        Me.CboUDFs.Location = New System.Drawing.Point(524, 9)
        Me.CboUDFs.Name = "CboUDFs"
        Me.CboUDFs.Size = New System.Drawing.Size(147, 21)
        Me.CboUDFs.TabIndex = 4
        Me.CboUDFs.Tag = "User Defined Field"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(487, 13)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 13)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "UDF:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(457, 37)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "UDF Value:"
        '
        'TxUDFValue
        '
        Me.TxUDFValue.Location = New System.Drawing.Point(524, 34)
        Me.TxUDFValue.Name = "TxUDFValue"
        Me.TxUDFValue.Size = New System.Drawing.Size(147, 20)
        Me.TxUDFValue.TabIndex = 5
        '
        'DgvTenants
        '
        Me.DgvTenants.AllowUserToAddRows = False
        Me.DgvTenants.AllowUserToDeleteRows = False
        Me.DgvTenants.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvTenants.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DgvTenants.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvTenants.ContextMenuStrip = Me.CmsTenants
        Me.DgvTenants.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvTenants.Location = New System.Drawing.Point(1, 65)
        Me.DgvTenants.Name = "DgvTenants"
        Me.DgvTenants.RowHeadersVisible = False
        Me.DgvTenants.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvTenants.Size = New System.Drawing.Size(811, 325)
        Me.DgvTenants.TabIndex = 24
        '
        'FChargeLateFees
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(814, 450)
        Me.Controls.Add(Me.DgvTenants)
        Me.Controls.Add(Me.TxUDFValue)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CboUDFs)
        Me.Controls.Add(Me.TxRentBalanceThreshold)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ChkAppendMonthYear)
        Me.Controls.Add(Me.LblTotalTenants)
        Me.Controls.Add(Me.CbCharge)
        Me.Controls.Add(Me.TxLateFeeAmount)
        Me.Controls.Add(Me.TxLateFeeMemo)
        Me.Controls.Add(Me.CboLateFeeChargeTypes)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DtpEndDate)
        Me.Controls.Add(Me.DtpStartDate)
        Me.Controls.Add(Me.CboRentChargeTypes)
        Me.Controls.Add(Me.CbRefresh)
        Me.MinimumSize = New System.Drawing.Size(830, 489)
        Me.Name = "FChargeLateFees"
        Me.Text = "Charge Late Fees"
        Me.CmsTenants.ResumeLayout(False)
        CType(Me.DgvTenants, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CbRefresh As Button
    Friend WithEvents CboRentChargeTypes As ComboBox
    Friend WithEvents DtpStartDate As DateTimePicker
    Friend WithEvents DtpEndDate As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents CboLateFeeChargeTypes As ComboBox
    Friend WithEvents TxLateFeeMemo As TextBox
    Friend WithEvents TxLateFeeAmount As TextBox
    Friend WithEvents CbCharge As Button
    Friend WithEvents LblTotalTenants As Label
    Friend WithEvents ChkAppendMonthYear As CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents TxRentBalanceThreshold As TextBox
    Friend WithEvents CboUDFs As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents TxUDFValue As TextBox
    Friend WithEvents CmsTenants As ContextMenuStrip
    Friend WithEvents TsmiCopySelectedRows As ToolStripMenuItem
    Friend WithEvents TsmiCopyAllRows As ToolStripMenuItem
    Friend WithEvents DgvTenants As DataGridView
End Class
