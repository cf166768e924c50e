<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FCheckDetails
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DtpEndDate = New System.Windows.Forms.DateTimePicker()
        Me.DtpStartDate = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CboGLAccount = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CboVendor = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CboProperty = New System.Windows.Forms.ComboBox()
        Me.DgvCheckDetails = New System.Windows.Forms.DataGridView()
        Me.CbRefresh = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxRecords = New System.Windows.Forms.TextBox()
        Me.CmsCheckDetails = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopySelectedRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmiCopyAllRows = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.DgvCheckDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsCheckDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(20, 36)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 13)
        Me.Label7.TabIndex = 24
        Me.Label7.Text = "End Date:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Start Date:"
        '
        'DtpEndDate
        '
        Me.DtpEndDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpEndDate.Location = New System.Drawing.Point(81, 33)
        Me.DtpEndDate.Name = "DtpEndDate"
        Me.DtpEndDate.Size = New System.Drawing.Size(106, 20)
        Me.DtpEndDate.TabIndex = 1
        Me.DtpEndDate.Value = New Date(2022, 10, 1, 0, 0, 0, 0)
        '
        'DtpStartDate
        '
        Me.DtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpStartDate.Location = New System.Drawing.Point(81, 9)
        Me.DtpStartDate.Name = "DtpStartDate"
        Me.DtpStartDate.Size = New System.Drawing.Size(106, 20)
        Me.DtpStartDate.TabIndex = 0
        Me.DtpStartDate.Value = New Date(2022, 10, 1, 0, 0, 0, 0)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(429, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "GL Account"
        '
        'CboGLAccount
        '
        Me.CboGLAccount.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboGLAccount.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboGLAccount.DropDownWidth = 210
        Me.CboGLAccount.FormattingEnabled = True
        Me.CboGLAccount.Location = New System.Drawing.Point(499, 8)
        Me.CboGLAccount.Name = "CboGLAccount"
        Me.CboGLAccount.Size = New System.Drawing.Size(140, 21)
        Me.CboGLAccount.TabIndex = 4
        Me.CboGLAccount.Tag = "Rent Charge Type"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(217, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 13)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Vendor:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CboVendor
        '
        Me.CboVendor.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboVendor.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboVendor.DropDownWidth = 210
        Me.CboVendor.FormattingEnabled = True
        Me.CboVendor.Location = New System.Drawing.Point(268, 8)
        Me.CboVendor.Name = "CboVendor"
        Me.CboVendor.Size = New System.Drawing.Size(140, 21)
        Me.CboVendor.TabIndex = 2
        Me.CboVendor.Tag = "Rent Charge Type"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(212, 36)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 13)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "Property:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CboProperty
        '
        Me.CboProperty.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboProperty.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboProperty.DropDownWidth = 210
        Me.CboProperty.FormattingEnabled = True
        Me.CboProperty.Location = New System.Drawing.Point(268, 32)
        Me.CboProperty.Name = "CboProperty"
        Me.CboProperty.Size = New System.Drawing.Size(140, 21)
        Me.CboProperty.TabIndex = 3
        Me.CboProperty.Tag = "Rent Charge Type"
        '
        'DgvCheckDetails
        '
        Me.DgvCheckDetails.AllowUserToAddRows = False
        Me.DgvCheckDetails.AllowUserToDeleteRows = False
        Me.DgvCheckDetails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvCheckDetails.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DgvCheckDetails.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvCheckDetails.ContextMenuStrip = Me.CmsCheckDetails
        Me.DgvCheckDetails.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvCheckDetails.Location = New System.Drawing.Point(3, 63)
        Me.DgvCheckDetails.Name = "DgvCheckDetails"
        Me.DgvCheckDetails.RowHeadersVisible = False
        Me.DgvCheckDetails.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvCheckDetails.Size = New System.Drawing.Size(862, 388)
        Me.DgvCheckDetails.TabIndex = 6
        '
        'CbRefresh
        '
        Me.CbRefresh.Location = New System.Drawing.Point(645, 7)
        Me.CbRefresh.Name = "CbRefresh"
        Me.CbRefresh.Size = New System.Drawing.Size(75, 23)
        Me.CbRefresh.TabIndex = 5
        Me.CbRefresh.Text = "&Refresh"
        Me.CbRefresh.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 457)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Records:"
        '
        'TxRecords
        '
        Me.TxRecords.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TxRecords.Enabled = False
        Me.TxRecords.Location = New System.Drawing.Point(65, 454)
        Me.TxRecords.Name = "TxRecords"
        Me.TxRecords.Size = New System.Drawing.Size(84, 20)
        Me.TxRecords.TabIndex = 34
        Me.TxRecords.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CmsCheckDetails
        '
        Me.CmsCheckDetails.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopySelectedRows, Me.TsmiCopyAllRows})
        Me.CmsCheckDetails.Name = "CmsTenants"
        Me.CmsCheckDetails.Size = New System.Drawing.Size(181, 48)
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
        'FCheckDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(868, 475)
        Me.Controls.Add(Me.TxRecords)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CbRefresh)
        Me.Controls.Add(Me.DgvCheckDetails)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CboProperty)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CboVendor)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CboGLAccount)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DtpEndDate)
        Me.Controls.Add(Me.DtpStartDate)
        Me.MinimumSize = New System.Drawing.Size(884, 514)
        Me.Name = "FCheckDetails"
        Me.Text = "Check Details"
        CType(Me.DgvCheckDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsCheckDetails.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label7 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents DtpEndDate As DateTimePicker
    Friend WithEvents DtpStartDate As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents CboGLAccount As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CboVendor As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents CboProperty As ComboBox
    Friend WithEvents DgvCheckDetails As DataGridView
    Friend WithEvents CbRefresh As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents TxRecords As TextBox
    Friend WithEvents CmsCheckDetails As ContextMenuStrip
    Friend WithEvents TsmiCopySelectedRows As ToolStripMenuItem
    Friend WithEvents TsmiCopyAllRows As ToolStripMenuItem
End Class
