<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FResetRecurringCharges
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
        Me.TxUDFValue = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CboUDFs = New System.Windows.Forms.ComboBox()
        Me.LblRecurringCharges = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DgvRecurringCharges = New System.Windows.Forms.DataGridView()
        Me.DtpNewRentDate = New System.Windows.Forms.DateTimePicker()
        Me.DtpPriorRentDate = New System.Windows.Forms.DateTimePicker()
        Me.CboChargeTypes = New System.Windows.Forms.ComboBox()
        Me.CbRefresh = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CbUpdate = New System.Windows.Forms.Button()
        Me.CmsRecurringCharges = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmiCopyAllRows = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.DgvRecurringCharges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsRecurringCharges.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxUDFValue
        '
        Me.TxUDFValue.Location = New System.Drawing.Point(396, 36)
        Me.TxUDFValue.Name = "TxUDFValue"
        Me.TxUDFValue.Size = New System.Drawing.Size(147, 20)
        Me.TxUDFValue.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(329, 39)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 34
        Me.Label9.Text = "UDF Value:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(359, 15)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 13)
        Me.Label8.TabIndex = 33
        Me.Label8.Text = "UDF:"
        '
        'CboUDFs
        '
        Me.CboUDFs.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboUDFs.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboUDFs.FormattingEnabled = True
        Me.CboUDFs.Location = New System.Drawing.Point(396, 11)
        Me.CboUDFs.Name = "CboUDFs"
        Me.CboUDFs.Size = New System.Drawing.Size(147, 21)
        Me.CboUDFs.TabIndex = 2
        Me.CboUDFs.Tag = "User Defined Field"
        '
        'LblRecurringCharges
        '
        Me.LblRecurringCharges.AutoSize = True
        Me.LblRecurringCharges.Location = New System.Drawing.Point(694, 44)
        Me.LblRecurringCharges.Name = "LblRecurringCharges"
        Me.LblRecurringCharges.Size = New System.Drawing.Size(98, 13)
        Me.LblRecurringCharges.TabIndex = 32
        Me.LblRecurringCharges.Text = "Recurring Charges:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(133, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 13)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Charge Type:"
        '
        'DgvRecurringCharges
        '
        Me.DgvRecurringCharges.AllowUserToAddRows = False
        Me.DgvRecurringCharges.AllowUserToDeleteRows = False
        Me.DgvRecurringCharges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvRecurringCharges.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DgvRecurringCharges.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvRecurringCharges.ContextMenuStrip = Me.CmsRecurringCharges
        Me.DgvRecurringCharges.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvRecurringCharges.Location = New System.Drawing.Point(4, 65)
        Me.DgvRecurringCharges.Name = "DgvRecurringCharges"
        Me.DgvRecurringCharges.RowHeadersVisible = False
        Me.DgvRecurringCharges.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvRecurringCharges.Size = New System.Drawing.Size(816, 349)
        Me.DgvRecurringCharges.TabIndex = 30
        '
        'DtpNewRentDate
        '
        Me.DtpNewRentDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DtpNewRentDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpNewRentDate.Location = New System.Drawing.Point(219, 423)
        Me.DtpNewRentDate.Name = "DtpNewRentDate"
        Me.DtpNewRentDate.Size = New System.Drawing.Size(106, 20)
        Me.DtpNewRentDate.TabIndex = 5
        Me.DtpNewRentDate.Value = New Date(2021, 8, 7, 21, 45, 0, 0)
        '
        'DtpPriorRentDate
        '
        Me.DtpPriorRentDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpPriorRentDate.Location = New System.Drawing.Point(210, 10)
        Me.DtpPriorRentDate.Name = "DtpPriorRentDate"
        Me.DtpPriorRentDate.Size = New System.Drawing.Size(106, 20)
        Me.DtpPriorRentDate.TabIndex = 0
        Me.DtpPriorRentDate.Value = New Date(2021, 8, 1, 21, 45, 0, 0)
        '
        'CboChargeTypes
        '
        Me.CboChargeTypes.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboChargeTypes.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboChargeTypes.FormattingEnabled = True
        Me.CboChargeTypes.Location = New System.Drawing.Point(210, 35)
        Me.CboChargeTypes.Name = "CboChargeTypes"
        Me.CboChargeTypes.Size = New System.Drawing.Size(106, 21)
        Me.CboChargeTypes.TabIndex = 1
        Me.CboChargeTypes.Tag = "Rent Charge Type"
        '
        'CbRefresh
        '
        Me.CbRefresh.Location = New System.Drawing.Point(551, 34)
        Me.CbRefresh.Name = "CbRefresh"
        Me.CbRefresh.Size = New System.Drawing.Size(75, 23)
        Me.CbRefresh.TabIndex = 4
        Me.CbRefresh.Text = "&Refresh"
        Me.CbRefresh.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(193, 13)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "Date with Charge of Prior Rent Amount:"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 426)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(207, 13)
        Me.Label3.TabIndex = 36
        Me.Label3.Text = "Start Date of New Rent Recurring Charge:"
        '
        'CbUpdate
        '
        Me.CbUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbUpdate.Location = New System.Drawing.Point(737, 420)
        Me.CbUpdate.Name = "CbUpdate"
        Me.CbUpdate.Size = New System.Drawing.Size(75, 23)
        Me.CbUpdate.TabIndex = 6
        Me.CbUpdate.Text = "&Update"
        Me.CbUpdate.UseVisualStyleBackColor = True
        '
        'CmsRecurringCharges
        '
        Me.CmsRecurringCharges.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedRows, Me.TsmiCopyAllRows})
        Me.CmsRecurringCharges.Name = "CmsRecurringCharges"
        Me.CmsRecurringCharges.Size = New System.Drawing.Size(181, 48)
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
        'FResetRecurringCharges
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(824, 450)
        Me.Controls.Add(Me.CbUpdate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxUDFValue)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CboUDFs)
        Me.Controls.Add(Me.LblRecurringCharges)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DgvRecurringCharges)
        Me.Controls.Add(Me.DtpNewRentDate)
        Me.Controls.Add(Me.DtpPriorRentDate)
        Me.Controls.Add(Me.CboChargeTypes)
        Me.Controls.Add(Me.CbRefresh)
        Me.MinimumSize = New System.Drawing.Size(840, 489)
        Me.Name = "FResetRecurringCharges"
        Me.Text = "Reset Recurring Charges"
        CType(Me.DgvRecurringCharges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsRecurringCharges.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxUDFValue As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents CboUDFs As ComboBox
    Friend WithEvents LblRecurringCharges As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents DgvRecurringCharges As DataGridView
    Friend WithEvents DtpNewRentDate As DateTimePicker
    Friend WithEvents DtpPriorRentDate As DateTimePicker
    Friend WithEvents CboChargeTypes As ComboBox
    Friend WithEvents CbRefresh As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents CbUpdate As Button
    Friend WithEvents CmsRecurringCharges As ContextMenuStrip
    Friend WithEvents TsmiCopySelectedRows As ToolStripMenuItem
    Friend WithEvents TsmiCopyAllRows As ToolStripMenuItem
End Class
