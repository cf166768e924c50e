<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FProcessingResults
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        DgvProcessingResults = New DataGridView()
        Item = New DataGridViewTextBoxColumn()
        Result = New DataGridViewTextBoxColumn()
        Message = New DataGridViewTextBoxColumn()
        CbClose = New Button()
        CType(DgvProcessingResults, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' DgvProcessingResults
        ' 
        DgvProcessingResults.AllowUserToAddRows = False
        DgvProcessingResults.AllowUserToDeleteRows = False
        DgvProcessingResults.AllowUserToOrderColumns = True
        DgvProcessingResults.AllowUserToResizeColumns = False
        DgvProcessingResults.AllowUserToResizeRows = False
        DgvProcessingResults.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
        DgvProcessingResults.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        DgvProcessingResults.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        DgvProcessingResults.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DgvProcessingResults.Columns.AddRange(New DataGridViewColumn() {Item, Result, Message})
        DgvProcessingResults.EditMode = DataGridViewEditMode.EditProgrammatically
        DgvProcessingResults.Location = New Point(3, 2)
        DgvProcessingResults.Name = "DgvProcessingResults"
        DgvProcessingResults.RowHeadersVisible = False
        DgvProcessingResults.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        DgvProcessingResults.Size = New Size(740, 314)
        DgvProcessingResults.TabIndex = 0
        ' 
        ' Item
        ' 
        Item.HeaderText = "Item"
        Item.MinimumWidth = 12
        Item.Name = "Item"
        Item.ReadOnly = True
        Item.Width = 52
        ' 
        ' Result
        ' 
        Result.HeaderText = "Result"
        Result.MinimumWidth = 12
        Result.Name = "Result"
        Result.ReadOnly = True
        Result.Width = 62
        ' 
        ' Message
        ' 
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.True
        Message.DefaultCellStyle = DataGridViewCellStyle1
        Message.HeaderText = "Message"
        Message.MinimumWidth = 12
        Message.Name = "Message"
        Message.ReadOnly = True
        Message.Width = 75
        ' 
        ' CbClose
        ' 
        CbClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        CbClose.Location = New Point(668, 323)
        CbClose.Name = "CbClose"
        CbClose.Size = New Size(75, 23)
        CbClose.TabIndex = 1
        CbClose.Text = "&Close"
        CbClose.UseVisualStyleBackColor = True
        ' 
        ' FProcessingResults
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(746, 353)
        Controls.Add(CbClose)
        Controls.Add(DgvProcessingResults)
        Name = "FProcessingResults"
        Text = "Processing Results"
        CType(DgvProcessingResults, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents DgvProcessingResults As DataGridView
    Friend WithEvents CbClose As Button
    Friend WithEvents Item As DataGridViewTextBoxColumn
    Friend WithEvents Result As DataGridViewTextBoxColumn
    Friend WithEvents Message As DataGridViewTextBoxColumn
End Class
