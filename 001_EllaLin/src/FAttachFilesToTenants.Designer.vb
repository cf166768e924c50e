<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FAttachFilesToTenants
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FAttachFilesToTenants))
        ScAttachFilesToTenants = New SplitContainer()
        TxTenantCount = New TextBox()
        Label6 = New Label()
        Label4 = New Label()
        CboAccountIDColumn = New ComboBox()
        Label3 = New Label()
        CbSelectTenantFile = New Button()
        TxTenantFile = New TextBox()
        DgvTenants = New DataGridView()
        TxFileCount = New TextBox()
        Label7 = New Label()
        Button1 = New Button()
        TxFilenameSeparator = New TextBox()
        Label5 = New Label()
        CbRemoveFiles = New Button()
        CbAddFiles = New Button()
        DgvFiles = New DataGridView()
        FileName = New DataGridViewTextBoxColumn()
        CbAttachFiles = New Button()
        Label1 = New Label()
        CboHistoryCategories = New ComboBox()
        Label2 = New Label()
        TxHistoryText = New TextBox()
        PbAttachFilesToTenants = New ProgressBar()
        CType(ScAttachFilesToTenants, ComponentModel.ISupportInitialize).BeginInit()
        ScAttachFilesToTenants.Panel1.SuspendLayout()
        ScAttachFilesToTenants.Panel2.SuspendLayout()
        ScAttachFilesToTenants.SuspendLayout()
        CType(DgvTenants, ComponentModel.ISupportInitialize).BeginInit()
        CType(DgvFiles, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' ScAttachFilesToTenants
        ' 
        ScAttachFilesToTenants.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ScAttachFilesToTenants.Location = New Point(2, 2)
        ScAttachFilesToTenants.Name = "ScAttachFilesToTenants"
        ' 
        ' ScAttachFilesToTenants.Panel1
        ' 
        ScAttachFilesToTenants.Panel1.Controls.Add(TxTenantCount)
        ScAttachFilesToTenants.Panel1.Controls.Add(Label6)
        ScAttachFilesToTenants.Panel1.Controls.Add(Label4)
        ScAttachFilesToTenants.Panel1.Controls.Add(CboAccountIDColumn)
        ScAttachFilesToTenants.Panel1.Controls.Add(Label3)
        ScAttachFilesToTenants.Panel1.Controls.Add(CbSelectTenantFile)
        ScAttachFilesToTenants.Panel1.Controls.Add(TxTenantFile)
        ScAttachFilesToTenants.Panel1.Controls.Add(DgvTenants)
        ' 
        ' ScAttachFilesToTenants.Panel2
        ' 
        ScAttachFilesToTenants.Panel2.Controls.Add(TxFileCount)
        ScAttachFilesToTenants.Panel2.Controls.Add(Label7)
        ScAttachFilesToTenants.Panel2.Controls.Add(Button1)
        ScAttachFilesToTenants.Panel2.Controls.Add(TxFilenameSeparator)
        ScAttachFilesToTenants.Panel2.Controls.Add(Label5)
        ScAttachFilesToTenants.Panel2.Controls.Add(CbRemoveFiles)
        ScAttachFilesToTenants.Panel2.Controls.Add(CbAddFiles)
        ScAttachFilesToTenants.Panel2.Controls.Add(DgvFiles)
        ScAttachFilesToTenants.Size = New Size(984, 436)
        ScAttachFilesToTenants.SplitterDistance = 465
        ScAttachFilesToTenants.TabIndex = 0
        ' 
        ' TxTenantCount
        ' 
        TxTenantCount.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        TxTenantCount.Enabled = False
        TxTenantCount.Location = New Point(91, 409)
        TxTenantCount.Name = "TxTenantCount"
        TxTenantCount.Size = New Size(62, 20)
        TxTenantCount.TabIndex = 8
        TxTenantCount.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label6
        ' 
        Label6.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Label6.AutoSize = True
        Label6.Location = New Point(10, 413)
        Label6.Name = "Label6"
        Label6.Size = New Size(75, 13)
        Label6.TabIndex = 7
        Label6.Text = "Tenant Count:"
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(51, 13)
        Label4.Name = "Label4"
        Label4.Size = New Size(59, 13)
        Label4.TabIndex = 6
        Label4.Text = "Select File:"
        ' 
        ' CboAccountIDColumn
        ' 
        CboAccountIDColumn.FormattingEnabled = True
        CboAccountIDColumn.Location = New Point(116, 36)
        CboAccountIDColumn.Name = "CboAccountIDColumn"
        CboAccountIDColumn.Size = New Size(121, 21)
        CboAccountIDColumn.TabIndex = 5
        CboAccountIDColumn.Tag = "Account ID"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(8, 39)
        Label3.Name = "Label3"
        Label3.Size = New Size(102, 13)
        Label3.TabIndex = 4
        Label3.Text = "Account ID Column:"
        ' 
        ' CbSelectTenantFile
        ' 
        CbSelectTenantFile.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        CbSelectTenantFile.Location = New Point(417, 10)
        CbSelectTenantFile.Name = "CbSelectTenantFile"
        CbSelectTenantFile.Size = New Size(34, 20)
        CbSelectTenantFile.TabIndex = 2
        CbSelectTenantFile.Text = "..."
        CbSelectTenantFile.UseVisualStyleBackColor = True
        ' 
        ' TxTenantFile
        ' 
        TxTenantFile.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TxTenantFile.Location = New Point(116, 10)
        TxTenantFile.Name = "TxTenantFile"
        TxTenantFile.Size = New Size(297, 20)
        TxTenantFile.TabIndex = 1
        ' 
        ' DgvTenants
        ' 
        DgvTenants.AllowUserToAddRows = False
        DgvTenants.AllowUserToDeleteRows = False
        DgvTenants.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        DgvTenants.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        DgvTenants.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DgvTenants.EditMode = DataGridViewEditMode.EditProgrammatically
        DgvTenants.Location = New Point(3, 63)
        DgvTenants.Name = "DgvTenants"
        DgvTenants.RowHeadersVisible = False
        DgvTenants.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        DgvTenants.Size = New Size(459, 340)
        DgvTenants.TabIndex = 0
        ' 
        ' TxFileCount
        ' 
        TxFileCount.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        TxFileCount.Enabled = False
        TxFileCount.Location = New Point(77, 409)
        TxFileCount.Name = "TxFileCount"
        TxFileCount.Size = New Size(62, 20)
        TxFileCount.TabIndex = 9
        TxFileCount.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label7
        ' 
        Label7.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Label7.AutoSize = True
        Label7.Location = New Point(12, 412)
        Label7.Name = "Label7"
        Label7.Size = New Size(57, 13)
        Label7.TabIndex = 6
        Label7.Text = "File Count:"
        ' 
        ' Button1
        ' 
        Button1.Location = New Point(346, 13)
        Button1.Name = "Button1"
        Button1.Size = New Size(75, 23)
        Button1.TabIndex = 5
        Button1.Text = "Button1"
        Button1.UseVisualStyleBackColor = True
        Button1.Visible = False
        ' 
        ' TxFilenameSeparator
        ' 
        TxFilenameSeparator.Location = New Point(261, 9)
        TxFilenameSeparator.Name = "TxFilenameSeparator"
        TxFilenameSeparator.Size = New Size(34, 20)
        TxFilenameSeparator.TabIndex = 4
        TxFilenameSeparator.Text = "_"
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(155, 13)
        Label5.Name = "Label5"
        Label5.Size = New Size(101, 13)
        Label5.TabIndex = 3
        Label5.Text = "Filename Separator:"
        ' 
        ' CbRemoveFiles
        ' 
        CbRemoveFiles.Location = New Point(12, 34)
        CbRemoveFiles.Name = "CbRemoveFiles"
        CbRemoveFiles.Size = New Size(127, 23)
        CbRemoveFiles.TabIndex = 2
        CbRemoveFiles.Text = "&Remove Selected Files"
        CbRemoveFiles.UseVisualStyleBackColor = True
        ' 
        ' CbAddFiles
        ' 
        CbAddFiles.Location = New Point(12, 9)
        CbAddFiles.Name = "CbAddFiles"
        CbAddFiles.Size = New Size(127, 23)
        CbAddFiles.TabIndex = 1
        CbAddFiles.Text = "&Add Files..."
        CbAddFiles.UseVisualStyleBackColor = True
        ' 
        ' DgvFiles
        ' 
        DgvFiles.AllowUserToAddRows = False
        DgvFiles.AllowUserToDeleteRows = False
        DgvFiles.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        DgvFiles.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        DgvFiles.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DgvFiles.Columns.AddRange(New DataGridViewColumn() {FileName})
        DgvFiles.EditMode = DataGridViewEditMode.EditProgrammatically
        DgvFiles.Location = New Point(3, 63)
        DgvFiles.Name = "DgvFiles"
        DgvFiles.RowHeadersVisible = False
        DgvFiles.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        DgvFiles.Size = New Size(509, 340)
        DgvFiles.TabIndex = 0
        ' 
        ' FileName
        ' 
        FileName.HeaderText = "File Name"
        FileName.Name = "FileName"
        FileName.Width = 79
        ' 
        ' CbAttachFiles
        ' 
        CbAttachFiles.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        CbAttachFiles.Location = New Point(900, 459)
        CbAttachFiles.Name = "CbAttachFiles"
        CbAttachFiles.Size = New Size(75, 23)
        CbAttachFiles.TabIndex = 1
        CbAttachFiles.Text = "&Attach Files"
        CbAttachFiles.UseVisualStyleBackColor = True
        ' 
        ' Label1
        ' 
        Label1.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Label1.AutoSize = True
        Label1.Location = New Point(7, 462)
        Label1.Name = "Label1"
        Label1.Size = New Size(87, 13)
        Label1.TabIndex = 2
        Label1.Text = "History Category:"
        ' 
        ' CboHistoryCategories
        ' 
        CboHistoryCategories.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        CboHistoryCategories.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        CboHistoryCategories.AutoCompleteSource = AutoCompleteSource.ListItems
        CboHistoryCategories.FormattingEnabled = True
        CboHistoryCategories.Location = New Point(100, 459)
        CboHistoryCategories.Name = "CboHistoryCategories"
        CboHistoryCategories.Size = New Size(155, 21)
        CboHistoryCategories.TabIndex = 3
        CboHistoryCategories.Tag = "History Category"
        ' 
        ' Label2
        ' 
        Label2.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Label2.AutoSize = True
        Label2.Location = New Point(276, 462)
        Label2.Name = "Label2"
        Label2.Size = New Size(66, 13)
        Label2.TabIndex = 4
        Label2.Text = "History Text:"
        ' 
        ' TxHistoryText
        ' 
        TxHistoryText.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        TxHistoryText.Location = New Point(348, 459)
        TxHistoryText.Name = "TxHistoryText"
        TxHistoryText.Size = New Size(401, 20)
        TxHistoryText.TabIndex = 5
        ' 
        ' PbAttachFilesToTenants
        ' 
        PbAttachFilesToTenants.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        PbAttachFilesToTenants.Location = New Point(5, 441)
        PbAttachFilesToTenants.Name = "PbAttachFilesToTenants"
        PbAttachFilesToTenants.Size = New Size(978, 11)
        PbAttachFilesToTenants.TabIndex = 6
        ' 
        ' FAttachFilesToTenants
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(987, 490)
        Controls.Add(PbAttachFilesToTenants)
        Controls.Add(TxHistoryText)
        Controls.Add(Label2)
        Controls.Add(CboHistoryCategories)
        Controls.Add(Label1)
        Controls.Add(CbAttachFiles)
        Controls.Add(ScAttachFilesToTenants)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MinimumSize = New Size(1003, 529)
        Name = "FAttachFilesToTenants"
        Text = "Attach Files To Tenants"
        ScAttachFilesToTenants.Panel1.ResumeLayout(False)
        ScAttachFilesToTenants.Panel1.PerformLayout()
        ScAttachFilesToTenants.Panel2.ResumeLayout(False)
        ScAttachFilesToTenants.Panel2.PerformLayout()
        CType(ScAttachFilesToTenants, ComponentModel.ISupportInitialize).EndInit()
        ScAttachFilesToTenants.ResumeLayout(False)
        CType(DgvTenants, ComponentModel.ISupportInitialize).EndInit()
        CType(DgvFiles, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents ScAttachFilesToTenants As SplitContainer
    Friend WithEvents CbSelectTenantFile As Button
    Friend WithEvents TxTenantFile As TextBox
    Friend WithEvents DgvTenants As DataGridView
    Friend WithEvents CbRemoveFiles As Button
    Friend WithEvents CbAddFiles As Button
    Friend WithEvents DgvFiles As DataGridView
    Friend WithEvents FileName As DataGridViewTextBoxColumn
    Friend WithEvents CbAttachFiles As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CboHistoryCategories As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxHistoryText As TextBox
    Friend WithEvents CboAccountIDColumn As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents PbAttachFilesToTenants As ProgressBar
    Friend WithEvents TxFilenameSeparator As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents TxTenantCount As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxFileCount As TextBox
    Friend WithEvents Label7 As Label
End Class
