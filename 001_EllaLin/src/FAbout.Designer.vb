<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FAbout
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
        LblTitle = New Label()
        LblVersion = New Label()
        LblDescription = New Label()
        CbOK = New Button()
        SuspendLayout()
        ' LblTitle
        LblTitle.AutoSize = True
        LblTitle.Font = New Font("Microsoft Sans Serif", 12F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        LblTitle.Location = New Point(12, 12)
        LblTitle.Name = "LblTitle"
        LblTitle.Size = New Size(40, 20)
        LblTitle.TabIndex = 1
        LblTitle.Text = "Title"
        ' LblVersion
        LblVersion.AutoSize = True
        LblVersion.Location = New Point(13, 40)
        LblVersion.Name = "LblVersion"
        LblVersion.Size = New Size(45, 13)
        LblVersion.TabIndex = 2
        LblVersion.Text = "Version:"
        ' LblDescription
        LblDescription.Location = New Point(13, 64)
        LblDescription.Name = "LblDescription"
        LblDescription.Size = New Size(359, 60)
        LblDescription.TabIndex = 3
        LblDescription.Text = "Description"
        ' CbOK
        CbOK.DialogResult = DialogResult.OK
        CbOK.Location = New Point(287, 132)
        CbOK.Name = "CbOK"
        CbOK.Size = New Size(85, 23)
        CbOK.TabIndex = 0
        CbOK.Text = "&OK"
        ' FAbout
        AcceptButton = CbOK
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = CbOK
        ClientSize = New Size(384, 167)
        Controls.Add(CbOK)
        Controls.Add(LblDescription)
        Controls.Add(LblVersion)
        Controls.Add(LblTitle)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "FAbout"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "About"
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents LblTitle As Label
    Friend WithEvents LblVersion As Label
    Friend WithEvents LblDescription As Label
    Friend WithEvents CbOK As Button
End Class
