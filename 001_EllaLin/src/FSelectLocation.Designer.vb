<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FSelectLocation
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
        LbLocations = New Label()
        CboLocations = New ComboBox()
        CbOK = New Button()
        CbCancel = New Button()
        SuspendLayout()
        ' LbLocations
        LbLocations.AutoSize = True
        LbLocations.Location = New Point(12, 18)
        LbLocations.Name = "LbLocations"
        LbLocations.Size = New Size(51, 13)
        LbLocations.TabIndex = 3
        LbLocations.Text = "Location:"
        ' CboLocations
        CboLocations.DropDownStyle = ComboBoxStyle.DropDownList
        CboLocations.FormattingEnabled = True
        CboLocations.Location = New Point(69, 15)
        CboLocations.Name = "CboLocations"
        CboLocations.Size = New Size(203, 21)
        CboLocations.TabIndex = 0
        ' CbOK
        CbOK.DialogResult = DialogResult.OK
        CbOK.Location = New Point(97, 52)
        CbOK.Name = "CbOK"
        CbOK.Size = New Size(85, 23)
        CbOK.TabIndex = 1
        CbOK.Text = "&OK"
        ' CbCancel
        CbCancel.DialogResult = DialogResult.Cancel
        CbCancel.Location = New Point(188, 52)
        CbCancel.Name = "CbCancel"
        CbCancel.Size = New Size(85, 23)
        CbCancel.TabIndex = 2
        CbCancel.Text = "&Cancel"
        ' FSelectLocation
        AcceptButton = CbOK
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = CbCancel
        ClientSize = New Size(284, 87)
        Controls.Add(CbCancel)
        Controls.Add(CbOK)
        Controls.Add(CboLocations)
        Controls.Add(LbLocations)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "FSelectLocation"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Change Location"
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents LbLocations As Label
    Friend WithEvents CboLocations As ComboBox
    Friend WithEvents CbOK As Button
    Friend WithEvents CbCancel As Button
End Class
