<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FExportAttachmentsFromTenants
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
        Me.TxTenantCount = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CboAccountIDColumn = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CbSelectTenantFile = New System.Windows.Forms.Button()
        Me.TxTenantFile = New System.Windows.Forms.TextBox()
        Me.DgvTenants = New System.Windows.Forms.DataGridView()
        Me.PbAttachFilesToTenants = New System.Windows.Forms.ProgressBar()
        Me.CboHistoryCategories = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxExportFolder = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CbSelectExportFolder = New System.Windows.Forms.Button()
        Me.CbExport = New System.Windows.Forms.Button()
        Me.ChkConvertRMDToPDF = New System.Windows.Forms.CheckBox()
        Me.ChkDeleteRMD = New System.Windows.Forms.CheckBox()
        Me.LbHistoryCategories = New System.Windows.Forms.ListBox()
        Me.Label5 = New System.Windows.Forms.Label()
        CType(Me.DgvTenants, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxTenantCount
        '
        Me.TxTenantCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TxTenantCount.Enabled = False
        Me.TxTenantCount.Location = New System.Drawing.Point(90, 426)
        Me.TxTenantCount.Name = "TxTenantCount"
        Me.TxTenantCount.Size = New System.Drawing.Size(62, 20)
        Me.TxTenantCount.TabIndex = 19
        Me.TxTenantCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 430)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Tenant Count:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(19, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Tenant Input File:"
        '
        'CboAccountIDColumn
        '
        Me.CboAccountIDColumn.FormattingEnabled = True
        Me.CboAccountIDColumn.Location = New System.Drawing.Point(115, 61)
        Me.CboAccountIDColumn.Name = "CboAccountIDColumn"
        Me.CboAccountIDColumn.Size = New System.Drawing.Size(151, 21)
        Me.CboAccountIDColumn.TabIndex = 4
        Me.CboAccountIDColumn.Tag = "Account ID"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(102, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Account ID Column:"
        '
        'CbSelectTenantFile
        '
        Me.CbSelectTenantFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbSelectTenantFile.Location = New System.Drawing.Point(776, 8)
        Me.CbSelectTenantFile.Name = "CbSelectTenantFile"
        Me.CbSelectTenantFile.Size = New System.Drawing.Size(34, 20)
        Me.CbSelectTenantFile.TabIndex = 1
        Me.CbSelectTenantFile.Text = "..."
        Me.CbSelectTenantFile.UseVisualStyleBackColor = True
        '
        'TxTenantFile
        '
        Me.TxTenantFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxTenantFile.Enabled = False
        Me.TxTenantFile.Location = New System.Drawing.Point(115, 9)
        Me.TxTenantFile.Name = "TxTenantFile"
        Me.TxTenantFile.Size = New System.Drawing.Size(655, 20)
        Me.TxTenantFile.TabIndex = 0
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
        Me.DgvTenants.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvTenants.Location = New System.Drawing.Point(285, 61)
        Me.DgvTenants.Name = "DgvTenants"
        Me.DgvTenants.RowHeadersVisible = False
        Me.DgvTenants.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvTenants.Size = New System.Drawing.Size(535, 341)
        Me.DgvTenants.TabIndex = 9
        '
        'PbAttachFilesToTenants
        '
        Me.PbAttachFilesToTenants.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PbAttachFilesToTenants.Location = New System.Drawing.Point(2, 405)
        Me.PbAttachFilesToTenants.Name = "PbAttachFilesToTenants"
        Me.PbAttachFilesToTenants.Size = New System.Drawing.Size(818, 11)
        Me.PbAttachFilesToTenants.TabIndex = 17
        '
        'CboHistoryCategories
        '
        Me.CboHistoryCategories.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CboHistoryCategories.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CboHistoryCategories.FormattingEnabled = True
        Me.CboHistoryCategories.Location = New System.Drawing.Point(115, 338)
        Me.CboHistoryCategories.Name = "CboHistoryCategories"
        Me.CboHistoryCategories.Size = New System.Drawing.Size(151, 21)
        Me.CboHistoryCategories.TabIndex = 5
        Me.CboHistoryCategories.Tag = "History Category"
        Me.CboHistoryCategories.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 341)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "History Category:"
        Me.Label1.Visible = False
        '
        'TxExportFolder
        '
        Me.TxExportFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxExportFolder.Enabled = False
        Me.TxExportFolder.Location = New System.Drawing.Point(115, 35)
        Me.TxExportFolder.Name = "TxExportFolder"
        Me.TxExportFolder.Size = New System.Drawing.Size(655, 20)
        Me.TxExportFolder.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(35, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Export Folder:"
        '
        'CbSelectExportFolder
        '
        Me.CbSelectExportFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbSelectExportFolder.Location = New System.Drawing.Point(776, 35)
        Me.CbSelectExportFolder.Name = "CbSelectExportFolder"
        Me.CbSelectExportFolder.Size = New System.Drawing.Size(34, 20)
        Me.CbSelectExportFolder.TabIndex = 3
        Me.CbSelectExportFolder.Text = "..."
        Me.CbSelectExportFolder.UseVisualStyleBackColor = True
        '
        'CbExport
        '
        Me.CbExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbExport.Location = New System.Drawing.Point(735, 423)
        Me.CbExport.Name = "CbExport"
        Me.CbExport.Size = New System.Drawing.Size(75, 23)
        Me.CbExport.TabIndex = 9
        Me.CbExport.Text = "Export"
        Me.CbExport.UseVisualStyleBackColor = True
        '
        'ChkConvertRMDToPDF
        '
        Me.ChkConvertRMDToPDF.AutoSize = True
        Me.ChkConvertRMDToPDF.Location = New System.Drawing.Point(17, 225)
        Me.ChkConvertRMDToPDF.Name = "ChkConvertRMDToPDF"
        Me.ChkConvertRMDToPDF.Size = New System.Drawing.Size(175, 17)
        Me.ChkConvertRMDToPDF.TabIndex = 7
        Me.ChkConvertRMDToPDF.Text = "Convert RMD Files to PDF Files"
        Me.ChkConvertRMDToPDF.UseVisualStyleBackColor = True
        '
        'ChkDeleteRMD
        '
        Me.ChkDeleteRMD.AutoSize = True
        Me.ChkDeleteRMD.Enabled = False
        Me.ChkDeleteRMD.Location = New System.Drawing.Point(43, 248)
        Me.ChkDeleteRMD.Name = "ChkDeleteRMD"
        Me.ChkDeleteRMD.Size = New System.Drawing.Size(109, 17)
        Me.ChkDeleteRMD.TabIndex = 8
        Me.ChkDeleteRMD.Text = "Delete RMD Files"
        Me.ChkDeleteRMD.UseVisualStyleBackColor = True
        '
        'LbHistoryCategories
        '
        Me.LbHistoryCategories.FormattingEnabled = True
        Me.LbHistoryCategories.Location = New System.Drawing.Point(115, 88)
        Me.LbHistoryCategories.Name = "LbHistoryCategories"
        Me.LbHistoryCategories.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.LbHistoryCategories.Size = New System.Drawing.Size(151, 121)
        Me.LbHistoryCategories.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 91)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(95, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "History Categories:"
        '
        'FExportAttachmentsFromTenants
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(822, 458)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LbHistoryCategories)
        Me.Controls.Add(Me.ChkDeleteRMD)
        Me.Controls.Add(Me.ChkConvertRMDToPDF)
        Me.Controls.Add(Me.CbExport)
        Me.Controls.Add(Me.CbSelectExportFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxExportFolder)
        Me.Controls.Add(Me.TxTenantCount)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CboAccountIDColumn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CbSelectTenantFile)
        Me.Controls.Add(Me.TxTenantFile)
        Me.Controls.Add(Me.DgvTenants)
        Me.Controls.Add(Me.PbAttachFilesToTenants)
        Me.Controls.Add(Me.CboHistoryCategories)
        Me.Controls.Add(Me.Label1)
        Me.MinimumSize = New System.Drawing.Size(838, 497)
        Me.Name = "FExportAttachmentsFromTenants"
        Me.Text = "Export Attachments From Tenants"
        CType(Me.DgvTenants, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxTenantCount As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents CboAccountIDColumn As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CbSelectTenantFile As Button
    Friend WithEvents TxTenantFile As TextBox
    Friend WithEvents DgvTenants As DataGridView
    Friend WithEvents PbAttachFilesToTenants As ProgressBar
    Friend WithEvents CboHistoryCategories As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxExportFolder As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CbSelectExportFolder As Button
    Friend WithEvents CbExport As Button
    Friend WithEvents ChkConvertRMDToPDF As CheckBox
    Friend WithEvents ChkDeleteRMD As CheckBox
    Friend WithEvents LbHistoryCategories As ListBox
    Friend WithEvents Label5 As Label
End Class
