<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FLogin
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

    Friend WithEvents PbLogo As PictureBox
    Friend WithEvents TxtUserName As TextBox
    Friend WithEvents TxtPassword As TextBox
    Friend WithEvents CbOK As Button
    Friend WithEvents CbCancel As Button
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FLogin))
        PbLogo = New PictureBox()
        TxtUserName = New TextBox()
        TxtPassword = New TextBox()
        CbOK = New Button()
        CbCancel = New Button()
        LblVersion = New Label()
        ChkUsePartnerToken = New CheckBox()
        CboLocations = New ComboBox()
        LbLocations = New Label()
        Label2 = New Label()
        Label3 = New Label()
        Timer1 = New Timer(components)
        CType(PbLogo, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' PbLogo
        PbLogo.Image = CType(resources.GetObject("PbLogo.Image"), Image)
        PbLogo.InitialImage = CType(resources.GetObject("PbLogo.InitialImage"), Image)
        PbLogo.Location = New Point(12, 21)
        PbLogo.Name = "PbLogo"
        PbLogo.Size = New Size(361, 57)
        PbLogo.SizeMode = PictureBoxSizeMode.StretchImage
        PbLogo.TabIndex = 0
        PbLogo.TabStop = False
        ' TxtUserName
        TxtUserName.Location = New Point(162, 125)
        TxtUserName.Name = "TxtUserName"
        TxtUserName.Size = New Size(133, 20)
        TxtUserName.TabIndex = 5
        ' TxtPassword
        TxtPassword.Location = New Point(162, 151)
        TxtPassword.Name = "TxtPassword"
        TxtPassword.PasswordChar = "*"c
        TxtPassword.Size = New Size(133, 20)
        TxtPassword.TabIndex = 0
        ' CbOK
        CbOK.Location = New Point(98, 195)
        CbOK.Name = "CbOK"
        CbOK.Size = New Size(94, 23)
        CbOK.TabIndex = 1
        CbOK.Text = "&OK"
        ' CbCancel
        CbCancel.DialogResult = DialogResult.Cancel
        CbCancel.Location = New Point(201, 195)
        CbCancel.Name = "CbCancel"
        CbCancel.Size = New Size(94, 23)
        CbCancel.TabIndex = 2
        CbCancel.Text = "&Cancel"
        ' LblVersion
        LblVersion.AutoSize = True
        LblVersion.Location = New Point(12, 81)
        LblVersion.Name = "LblVersion"
        LblVersion.Size = New Size(45, 13)
        LblVersion.TabIndex = 7
        LblVersion.Text = "Version:"
        ' ChkUsePartnerToken
        ChkUsePartnerToken.AutoSize = True
        ChkUsePartnerToken.Location = New Point(98, 224)
        ChkUsePartnerToken.Name = "ChkUsePartnerToken"
        ChkUsePartnerToken.Size = New Size(116, 17)
        ChkUsePartnerToken.TabIndex = 3
        ChkUsePartnerToken.Text = "Use Partner Token"
        ChkUsePartnerToken.UseVisualStyleBackColor = True
        ChkUsePartnerToken.Visible = False
        ' CboLocations
        CboLocations.DropDownStyle = ComboBoxStyle.DropDownList
        CboLocations.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        CboLocations.FormattingEnabled = True
        CboLocations.Location = New Point(162, 98)
        CboLocations.Name = "CboLocations"
        CboLocations.Size = New Size(133, 21)
        CboLocations.TabIndex = 4
        CboLocations.Tag = ""
        ' LbLocations
        LbLocations.AutoSize = True
        LbLocations.Location = New Point(104, 101)
        LbLocations.Name = "LbLocations"
        LbLocations.Size = New Size(51, 13)
        LbLocations.TabIndex = 21
        LbLocations.Text = "Location:"
        ' Label2
        Label2.AutoSize = True
        Label2.Location = New Point(99, 155)
        Label2.Name = "Label2"
        Label2.Size = New Size(56, 13)
        Label2.TabIndex = 22
        Label2.Text = "Password:"
        ' Label3
        Label3.AutoSize = True
        Label3.Location = New Point(97, 128)
        Label3.Name = "Label3"
        Label3.Size = New Size(58, 13)
        Label3.TabIndex = 23
        Label3.Text = "Username:"
        ' FLogin
        AcceptButton = CbOK
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = CbCancel
        ClientSize = New Size(383, 255)
        Controls.Add(Label3)
        Controls.Add(Label2)
        Controls.Add(LbLocations)
        Controls.Add(CboLocations)
        Controls.Add(ChkUsePartnerToken)
        Controls.Add(LblVersion)
        Controls.Add(CbCancel)
        Controls.Add(CbOK)
        Controls.Add(TxtPassword)
        Controls.Add(TxtUserName)
        Controls.Add(PbLogo)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "FLogin"
        SizeGripStyle = SizeGripStyle.Hide
        StartPosition = FormStartPosition.CenterScreen
        Text = "Login"
        CType(PbLogo, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents LblVersion As Label
    Friend WithEvents ChkUsePartnerToken As CheckBox
    Friend WithEvents CboLocations As ComboBox
    Friend WithEvents LbLocations As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Timer1 As Timer
End Class
