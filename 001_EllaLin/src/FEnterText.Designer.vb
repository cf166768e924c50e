<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FEnterText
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

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        TxText = New TextBox()
        CbOK = New Button()
        CbCancel = New Button()
        SuspendLayout()
        ' TxText
        TxText.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        TxText.Location = New Point(12, 12)
        TxText.Name = "TxText"
        TxText.Size = New Size(360, 20)
        TxText.TabIndex = 0
        ' CbOK
        CbOK.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        CbOK.DialogResult = DialogResult.OK
        CbOK.Location = New Point(196, 44)
        CbOK.Name = "CbOK"
        CbOK.Size = New Size(85, 23)
        CbOK.TabIndex = 1
        CbOK.Text = "&OK"
        ' CbCancel
        CbCancel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        CbCancel.DialogResult = DialogResult.Cancel
        CbCancel.Location = New Point(287, 44)
        CbCancel.Name = "CbCancel"
        CbCancel.Size = New Size(85, 23)
        CbCancel.TabIndex = 2
        CbCancel.Text = "&Cancel"
        ' FEnterText
        AcceptButton = CbOK
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = CbCancel
        ClientSize = New Size(384, 79)
        Controls.Add(CbCancel)
        Controls.Add(CbOK)
        Controls.Add(TxText)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "FEnterText"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Enter Text"
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents TxText As TextBox
    Friend WithEvents CbOK As Button
    Friend WithEvents CbCancel As Button
End Class
