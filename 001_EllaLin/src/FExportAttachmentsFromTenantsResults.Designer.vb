<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FExportAttachmentsFromTenantsResults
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
        Me.components = New System.ComponentModel.Container()
        Me.DgvResults = New System.Windows.Forms.DataGridView()
        Me.CbClose = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxDownloaded = New System.Windows.Forms.TextBox()
        Me.TxErrors = New System.Windows.Forms.TextBox()
        Me.TxConvertedToPDF = New System.Windows.Forms.TextBox()
        Me.TxCouldNotDownload = New System.Windows.Forms.TextBox()
        Me.CmsResults = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmiCopyRowsToClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.TxErrorHeader = New System.Windows.Forms.TextBox()
        CType(Me.DgvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CmsResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'DgvResults
        '
        Me.DgvResults.AllowUserToAddRows = False
        Me.DgvResults.AllowUserToDeleteRows = False
        Me.DgvResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvResults.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DgvResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvResults.ContextMenuStrip = Me.CmsResults
        Me.DgvResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvResults.Location = New System.Drawing.Point(1, 107)
        Me.DgvResults.Name = "DgvResults"
        Me.DgvResults.RowHeadersVisible = False
        Me.DgvResults.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvResults.Size = New System.Drawing.Size(806, 318)
        Me.DgvResults.TabIndex = 10
        '
        'CbClose
        '
        Me.CbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CbClose.Location = New System.Drawing.Point(732, 433)
        Me.CbClose.Name = "CbClose"
        Me.CbClose.Size = New System.Drawing.Size(75, 23)
        Me.CbClose.TabIndex = 11
        Me.CbClose.Text = "&Close"
        Me.CbClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(48, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Downloaded:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(222, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Could Not Download:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(293, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Errors:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Converted to PDF:"
        '
        'TxDownloaded
        '
        Me.TxDownloaded.Location = New System.Drawing.Point(124, 15)
        Me.TxDownloaded.Name = "TxDownloaded"
        Me.TxDownloaded.Size = New System.Drawing.Size(74, 20)
        Me.TxDownloaded.TabIndex = 16
        Me.TxDownloaded.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxErrors
        '
        Me.TxErrors.Location = New System.Drawing.Point(336, 15)
        Me.TxErrors.Name = "TxErrors"
        Me.TxErrors.Size = New System.Drawing.Size(74, 20)
        Me.TxErrors.TabIndex = 17
        Me.TxErrors.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxConvertedToPDF
        '
        Me.TxConvertedToPDF.Location = New System.Drawing.Point(124, 36)
        Me.TxConvertedToPDF.Name = "TxConvertedToPDF"
        Me.TxConvertedToPDF.Size = New System.Drawing.Size(74, 20)
        Me.TxConvertedToPDF.TabIndex = 18
        Me.TxConvertedToPDF.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxCouldNotDownload
        '
        Me.TxCouldNotDownload.Location = New System.Drawing.Point(336, 36)
        Me.TxCouldNotDownload.Name = "TxCouldNotDownload"
        Me.TxCouldNotDownload.Size = New System.Drawing.Size(74, 20)
        Me.TxCouldNotDownload.TabIndex = 19
        Me.TxCouldNotDownload.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CmsResults
        '
        Me.CmsResults.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmiCopyRowsToClipboard})
        Me.CmsResults.Name = "CmsResults"
        Me.CmsResults.Size = New System.Drawing.Size(204, 26)
        '
        'TsmiCopyRowsToClipboard
        '
        Me.TsmiCopyRowsToClipboard.Name = "TsmiCopyRowsToClipboard"
        Me.TsmiCopyRowsToClipboard.Size = New System.Drawing.Size(203, 22)
        Me.TsmiCopyRowsToClipboard.Text = "Copy Rows To Clipboard"
        '
        'TxErrorHeader
        '
        Me.TxErrorHeader.Enabled = False
        Me.TxErrorHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxErrorHeader.Location = New System.Drawing.Point(4, 67)
        Me.TxErrorHeader.Multiline = True
        Me.TxErrorHeader.Name = "TxErrorHeader"
        Me.TxErrorHeader.Size = New System.Drawing.Size(601, 34)
        Me.TxErrorHeader.TabIndex = 20
        Me.TxErrorHeader.Text = "The items below could not be downloaded.  You can right-click in the grid to copy" &
    " the rows and paste them into Excel if you need to maintain a record of those at" &
    "tachments."
        '
        'FExportAttachmentsFromTenantsResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(810, 463)
        Me.Controls.Add(Me.TxErrorHeader)
        Me.Controls.Add(Me.TxCouldNotDownload)
        Me.Controls.Add(Me.TxConvertedToPDF)
        Me.Controls.Add(Me.TxErrors)
        Me.Controls.Add(Me.TxDownloaded)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CbClose)
        Me.Controls.Add(Me.DgvResults)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FExportAttachmentsFromTenantsResults"
        Me.Text = "Export Attachments From Tenants Results"
        CType(Me.DgvResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CmsResults.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DgvResults As DataGridView
    Friend WithEvents CbClose As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TxDownloaded As TextBox
    Friend WithEvents TxErrors As TextBox
    Friend WithEvents TxConvertedToPDF As TextBox
    Friend WithEvents TxCouldNotDownload As TextBox
    Friend WithEvents CmsResults As ContextMenuStrip
    Friend WithEvents TsmiCopyRowsToClipboard As ToolStripMenuItem
    Friend WithEvents TxErrorHeader As TextBox
End Class
