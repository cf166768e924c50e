<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FBankDeposits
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CbRefresh = New System.Windows.Forms.Button()
        Me.DgvDeposits = New System.Windows.Forms.DataGridView()
        Me.CmsDeposits = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedToClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.TxYears = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ScBankDeposits = New System.Windows.Forms.SplitContainer()
        Me.DgvBanks = New System.Windows.Forms.DataGridView()
        Me.DtpTo = New System.Windows.Forms.DateTimePicker()
        Me.GbBanks = New System.Windows.Forms.GroupBox()
        Me.RbSelectedBanks = New System.Windows.Forms.RadioButton()
        Me.RbAllBanks = New System.Windows.Forms.RadioButton()
        CType(Me.DgvDeposits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsDeposits.SuspendLayout()
        CType(Me.ScBankDeposits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScBankDeposits.Panel1.SuspendLayout()
        Me.ScBankDeposits.Panel2.SuspendLayout()
        Me.ScBankDeposits.SuspendLayout()
        CType(Me.DgvBanks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GbBanks.SuspendLayout()
        Me.SuspendLayout()
        '
        'DtpFrom
        '
        Me.DtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpFrom.Location = New System.Drawing.Point(55, 6)
        Me.DtpFrom.Name = "DtpFrom"
        Me.DtpFrom.Size = New System.Drawing.Size(99, 20)
        Me.DtpFrom.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "From:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(29, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "To:"
        '
        'CbRefresh
        '
        Me.CbRefresh.Location = New System.Drawing.Point(506, 18)
        Me.CbRefresh.Name = "CbRefresh"
        Me.CbRefresh.Size = New System.Drawing.Size(75, 23)
        Me.CbRefresh.TabIndex = 4
        Me.CbRefresh.Text = "&Refresh"
        Me.CbRefresh.UseVisualStyleBackColor = True
        '
        'DgvDeposits
        '
        Me.DgvDeposits.AllowUserToAddRows = False
        Me.DgvDeposits.AllowUserToDeleteRows = False
        Me.DgvDeposits.AllowUserToOrderColumns = True
        Me.DgvDeposits.AllowUserToResizeRows = False
        Me.DgvDeposits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DgvDeposits.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DgvDeposits.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DgvDeposits.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvDeposits.ContextMenuStrip = Me.CmsDeposits
        Me.DgvDeposits.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvDeposits.Location = New System.Drawing.Point(3, 3)
        Me.DgvDeposits.Name = "DgvDeposits"
        Me.DgvDeposits.RowHeadersVisible = False
        Me.DgvDeposits.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvDeposits.Size = New System.Drawing.Size(603, 365)
        Me.DgvDeposits.TabIndex = 0
        '
        'CmsDeposits
        '
        Me.CmsDeposits.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedToClipboard})
        Me.CmsDeposits.Name = "CmsDeposits"
        Me.CmsDeposits.Size = New System.Drawing.Size(220, 26)
        '
        'TsmiCopySelectedToClipboard
        '
        Me.TsmiCopySelectedToClipboard.Name = "TsmiCopySelectedToClipboard"
        Me.TsmiCopySelectedToClipboard.Size = New System.Drawing.Size(219, 22)
        Me.TsmiCopySelectedToClipboard.Text = "Copy Selected To Clipboard"
        '
        'TxYears
        '
        Me.TxYears.Location = New System.Drawing.Point(458, 20)
        Me.TxYears.Name = "TxYears"
        Me.TxYears.Size = New System.Drawing.Size(42, 20)
        Me.TxYears.TabIndex = 3
        Me.TxYears.Text = "0"
        Me.TxYears.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(374, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "# of Prior Years:"
        '
        'ScBankDeposits
        '
        Me.ScBankDeposits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ScBankDeposits.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ScBankDeposits.Location = New System.Drawing.Point(1, 54)
        Me.ScBankDeposits.MinimumSize = New System.Drawing.Size(848, 371)
        Me.ScBankDeposits.Name = "ScBankDeposits"
        '
        'ScBankDeposits.Panel1
        '
        Me.ScBankDeposits.Panel1.Controls.Add(Me.DgvBanks)
        '
        'ScBankDeposits.Panel2
        '
        Me.ScBankDeposits.Panel2.Controls.Add(Me.DgvDeposits)
        Me.ScBankDeposits.Size = New System.Drawing.Size(848, 371)
        Me.ScBankDeposits.SplitterDistance = 235
        Me.ScBankDeposits.TabIndex = 10
        '
        'DgvBanks
        '
        Me.DgvBanks.AllowUserToAddRows = False
        Me.DgvBanks.AllowUserToDeleteRows = False
        Me.DgvBanks.AllowUserToOrderColumns = True
        Me.DgvBanks.AllowUserToResizeRows = False
        Me.DgvBanks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DgvBanks.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DgvBanks.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvBanks.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvBanks.Location = New System.Drawing.Point(3, 3)
        Me.DgvBanks.Name = "DgvBanks"
        Me.DgvBanks.RowHeadersVisible = False
        Me.DgvBanks.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvBanks.Size = New System.Drawing.Size(229, 365)
        Me.DgvBanks.TabIndex = 0
        '
        'DtpTo
        '
        Me.DtpTo.CustomFormat = ""
        Me.DtpTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpTo.Location = New System.Drawing.Point(55, 28)
        Me.DtpTo.Name = "DtpTo"
        Me.DtpTo.Size = New System.Drawing.Size(99, 20)
        Me.DtpTo.TabIndex = 1
        '
        'GbBanks
        '
        Me.GbBanks.Controls.Add(Me.RbSelectedBanks)
        Me.GbBanks.Controls.Add(Me.RbAllBanks)
        Me.GbBanks.Location = New System.Drawing.Point(170, 6)
        Me.GbBanks.Name = "GbBanks"
        Me.GbBanks.Size = New System.Drawing.Size(198, 42)
        Me.GbBanks.TabIndex = 2
        Me.GbBanks.TabStop = False
        Me.GbBanks.Text = "Banks"
        '
        'RbSelectedBanks
        '
        Me.RbSelectedBanks.AutoSize = True
        Me.RbSelectedBanks.Location = New System.Drawing.Point(90, 15)
        Me.RbSelectedBanks.Name = "RbSelectedBanks"
        Me.RbSelectedBanks.Size = New System.Drawing.Size(100, 17)
        Me.RbSelectedBanks.TabIndex = 1
        Me.RbSelectedBanks.TabStop = True
        Me.RbSelectedBanks.Text = "Selected Banks"
        Me.RbSelectedBanks.UseVisualStyleBackColor = True
        '
        'RbAllBanks
        '
        Me.RbAllBanks.AutoSize = True
        Me.RbAllBanks.Checked = True
        Me.RbAllBanks.Location = New System.Drawing.Point(15, 15)
        Me.RbAllBanks.Name = "RbAllBanks"
        Me.RbAllBanks.Size = New System.Drawing.Size(69, 17)
        Me.RbAllBanks.TabIndex = 0
        Me.RbAllBanks.TabStop = True
        Me.RbAllBanks.Text = "All Banks"
        Me.RbAllBanks.UseVisualStyleBackColor = True
        '
        'FBankDeposits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(850, 427)
        Me.Controls.Add(Me.GbBanks)
        Me.Controls.Add(Me.DtpTo)
        Me.Controls.Add(Me.ScBankDeposits)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CbRefresh)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxYears)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DtpFrom)
        Me.Name = "FBankDeposits"
        Me.Text = "Bank Deposits"
        CType(Me.DgvDeposits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsDeposits.ResumeLayout(False)
        Me.ScBankDeposits.Panel1.ResumeLayout(False)
        Me.ScBankDeposits.Panel2.ResumeLayout(False)
        CType(Me.ScBankDeposits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScBankDeposits.ResumeLayout(False)
        CType(Me.DgvBanks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GbBanks.ResumeLayout(False)
        Me.GbBanks.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DtpFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CbRefresh As System.Windows.Forms.Button
    Friend WithEvents DgvDeposits As System.Windows.Forms.DataGridView
    Friend WithEvents TxYears As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ScBankDeposits As SplitContainer
    Friend WithEvents DgvBanks As DataGridView
    Friend WithEvents DtpTo As DateTimePicker
    Friend WithEvents CmsDeposits As ContextMenuStrip
    Friend WithEvents TsmiCopySelectedToClipboard As ToolStripMenuItem
    Friend WithEvents GbBanks As GroupBox
    Friend WithEvents RbSelectedBanks As RadioButton
    Friend WithEvents RbAllBanks As RadioButton
End Class
