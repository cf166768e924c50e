<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FEditCharges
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CboChargeTypes = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DtpChargeDate = New System.Windows.Forms.DateTimePicker()
        Me.CbRefresh = New System.Windows.Forms.Button()
        Me.LblCharges = New System.Windows.Forms.Label()
        Me.DgvCharges = New System.Windows.Forms.DataGridView()
        Me.CmsCharges = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmiCopyAllRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.CbSave = New System.Windows.Forms.Button()
        CType(Me.DgvCharges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsCharges.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Charge Type:"
        '
        'CboChargeTypes
        '
        Me.CboChargeTypes.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboChargeTypes.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboChargeTypes.FormattingEnabled = True
        Me.CboChargeTypes.Location = New System.Drawing.Point(89, 9)
        Me.CboChargeTypes.Name = "CboChargeTypes"
        Me.CboChargeTypes.Size = New System.Drawing.Size(147, 21)
        Me.CboChargeTypes.TabIndex = 0
        Me.CboChargeTypes.Tag = "Charge Type"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(252, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Charge Date:"
        '
        'DtpChargeDate
        '
        Me.DtpChargeDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpChargeDate.Location = New System.Drawing.Point(326, 10)
        Me.DtpChargeDate.Name = "DtpChargeDate"
        Me.DtpChargeDate.Size = New System.Drawing.Size(106, 20)
        Me.DtpChargeDate.TabIndex = 1
        Me.DtpChargeDate.Value = New Date(2021, 8, 1, 0, 0, 0, 0)
        '
        'CbRefresh
        '
        Me.CbRefresh.Location = New System.Drawing.Point(448, 8)
        Me.CbRefresh.Name = "CbRefresh"
        Me.CbRefresh.Size = New System.Drawing.Size(75, 23)
        Me.CbRefresh.TabIndex = 2
        Me.CbRefresh.Text = "&Refresh"
        Me.CbRefresh.UseVisualStyleBackColor = True
        '
        'LblCharges
        '
        Me.LblCharges.AutoSize = True
        Me.LblCharges.Location = New System.Drawing.Point(694, 13)
        Me.LblCharges.Name = "LblCharges"
        Me.LblCharges.Size = New System.Drawing.Size(49, 13)
        Me.LblCharges.TabIndex = 7
        Me.LblCharges.Text = "Charges:"
        '
        'DgvCharges
        '
        Me.DgvCharges.AllowUserToAddRows = False
        Me.DgvCharges.AllowUserToDeleteRows = False
        Me.DgvCharges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvCharges.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DgvCharges.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvCharges.ContextMenuStrip = Me.CmsCharges
        Me.DgvCharges.Location = New System.Drawing.Point(1, 40)
        Me.DgvCharges.Name = "DgvCharges"
        Me.DgvCharges.RowHeadersVisible = False
        Me.DgvCharges.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvCharges.Size = New System.Drawing.Size(811, 370)
        Me.DgvCharges.TabIndex = 3
        '
        'CmsCharges
        '
        Me.CmsCharges.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedRows, Me.TsmiCopyAllRows})
        Me.CmsCharges.Name = "CmsCharges"
        Me.CmsCharges.Size = New System.Drawing.Size(181, 48)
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
        'CbSave
        '
        Me.CbSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbSave.Location = New System.Drawing.Point(727, 419)
        Me.CbSave.Name = "CbSave"
        Me.CbSave.Size = New System.Drawing.Size(75, 23)
        Me.CbSave.TabIndex = 4
        Me.CbSave.Text = "&Save"
        Me.CbSave.UseVisualStyleBackColor = True
        '
        'FEditCharges
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(814, 450)
        Me.Controls.Add(Me.CbSave)
        Me.Controls.Add(Me.DgvCharges)
        Me.Controls.Add(Me.LblCharges)
        Me.Controls.Add(Me.CbRefresh)
        Me.Controls.Add(Me.DtpChargeDate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CboChargeTypes)
        Me.Controls.Add(Me.Label1)
        Me.MinimumSize = New System.Drawing.Size(830, 489)
        Me.Name = "FEditCharges"
        Me.Text = "Edit Charges"
        CType(Me.DgvCharges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsCharges.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents CboChargeTypes As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents DtpChargeDate As DateTimePicker
    Friend WithEvents CbRefresh As Button
    Friend WithEvents LblCharges As Label
    Friend WithEvents DgvCharges As DataGridView
    Friend WithEvents CmsCharges As ContextMenuStrip
    Friend WithEvents TsmiCopySelectedRows As ToolStripMenuItem
    Friend WithEvents TsmiCopyAllRows As ToolStripMenuItem
    Friend WithEvents CbSave As Button
End Class
