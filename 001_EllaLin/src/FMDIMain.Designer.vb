<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FMDIMain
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FMDIMain))
        SsMDIMain = New StatusStrip()
        TsslApplicationCounter = New ToolStripStatusLabel()
        TsslRMAPICounter = New ToolStripStatusLabel()
        TsslAPIToken = New ToolStripStatusLabel()
        TsslLocation = New ToolStripStatusLabel()
        TmrMain = New Timer(components)
        PrDocMain = New Drawing.Printing.PrintDocument()
        TsMain = New ToolStrip()
        TsbUserPrivileges = New ToolStripButton()
        TsbDeposits = New ToolStripButton()
        TsbAttachFilesToTenants = New ToolStripButton()
        TsbExportAttachments = New ToolStripButton()
        TsbChargeLateFees = New ToolStripButton()
        TsbResetRecurringCharges = New ToolStripButton()
        TsbCheckDetails = New ToolStripButton()
        TsbEditCharges = New ToolStripButton()
        TsbWEEnergiesCompare = New ToolStripButton()
        TsbWEEnergiesPayment = New ToolStripButton()
        ToolStripSeparator1 = New ToolStripSeparator()
        TsbChangeLocation = New ToolStripButton()
        TsbAPIURL = New ToolStripButton()
        ToolStripSeparator2 = New ToolStripSeparator()
        TsbRefreshToken = New ToolStripButton()
        TsbAbout = New ToolStripButton()
        TsbExit = New ToolStripButton()
        SsMDIMain.SuspendLayout()
        TsMain.SuspendLayout()
        SuspendLayout()
        ' 
        ' SsMDIMain
        ' 
        SsMDIMain.Items.AddRange(New ToolStripItem() {TsslApplicationCounter, TsslRMAPICounter, TsslAPIToken, TsslLocation})
        SsMDIMain.Location = New Point(0, 428)
        SsMDIMain.Name = "SsMDIMain"
        SsMDIMain.Size = New Size(954, 22)
        SsMDIMain.TabIndex = 5
        ' 
        ' TsslApplicationCounter
        ' 
        TsslApplicationCounter.Name = "TsslApplicationCounter"
        TsslApplicationCounter.Size = New Size(0, 17)
        ' 
        ' TsslRMAPICounter
        ' 
        TsslRMAPICounter.Name = "TsslRMAPICounter"
        TsslRMAPICounter.Size = New Size(0, 17)
        ' 
        ' TsslAPIToken
        ' 
        TsslAPIToken.Name = "TsslAPIToken"
        TsslAPIToken.Size = New Size(0, 17)
        ' 
        ' TsslLocation
        ' 
        TsslLocation.Name = "TsslLocation"
        TsslLocation.Size = New Size(56, 17)
        TsslLocation.Text = "Location:"
        ' 
        ' TmrMain
        ' 
        TmrMain.Enabled = True
        TmrMain.Interval = 840000
        ' 
        ' TsMain
        ' 
        TsMain.Items.AddRange(New ToolStripItem() {TsbUserPrivileges, TsbDeposits, TsbAttachFilesToTenants, TsbExportAttachments, TsbChargeLateFees, TsbResetRecurringCharges, TsbCheckDetails, TsbEditCharges, TsbWEEnergiesCompare, TsbWEEnergiesPayment, ToolStripSeparator1, TsbChangeLocation, TsbAPIURL, ToolStripSeparator2, TsbRefreshToken, TsbAbout, TsbExit})
        TsMain.Location = New Point(0, 0)
        TsMain.Name = "TsMain"
        TsMain.Size = New Size(954, 38)
        TsMain.TabIndex = 7
        TsMain.Text = "ToolStrip1"
        ' 
        ' TsbUserPrivileges
        ' 
        TsbUserPrivileges.Image = CType(resources.GetObject("TsbUserPrivileges.Image"), Image)
        TsbUserPrivileges.ImageTransparentColor = Color.Magenta
        TsbUserPrivileges.Name = "TsbUserPrivileges"
        TsbUserPrivileges.Size = New Size(61, 35)
        TsbUserPrivileges.Text = "Privileges"
        TsbUserPrivileges.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbDeposits
        ' 
        TsbDeposits.Image = CType(resources.GetObject("TsbDeposits.Image"), Image)
        TsbDeposits.ImageTransparentColor = Color.Magenta
        TsbDeposits.Name = "TsbDeposits"
        TsbDeposits.Size = New Size(56, 35)
        TsbDeposits.Text = "Deposits"
        TsbDeposits.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbAttachFilesToTenants
        ' 
        TsbAttachFilesToTenants.Image = CType(resources.GetObject("TsbAttachFilesToTenants.Image"), Image)
        TsbAttachFilesToTenants.ImageTransparentColor = Color.Magenta
        TsbAttachFilesToTenants.Name = "TsbAttachFilesToTenants"
        TsbAttachFilesToTenants.Size = New Size(72, 35)
        TsbAttachFilesToTenants.Text = "Attach Files"
        TsbAttachFilesToTenants.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbExportAttachments
        ' 
        TsbExportAttachments.Image = CType(resources.GetObject("TsbExportAttachments.Image"), Image)
        TsbExportAttachments.ImageTransparentColor = Color.Magenta
        TsbExportAttachments.Name = "TsbExportAttachments"
        TsbExportAttachments.Size = New Size(71, 35)
        TsbExportAttachments.Text = "Export Files"
        TsbExportAttachments.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbChargeLateFees
        ' 
        TsbChargeLateFees.Image = CType(resources.GetObject("TsbChargeLateFees.Image"), Image)
        TsbChargeLateFees.ImageTransparentColor = Color.Magenta
        TsbChargeLateFees.Name = "TsbChargeLateFees"
        TsbChargeLateFees.Size = New Size(59, 35)
        TsbChargeLateFees.Text = "Late Fees"
        TsbChargeLateFees.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbResetRecurringCharges
        ' 
        TsbResetRecurringCharges.Image = CType(resources.GetObject("TsbResetRecurringCharges.Image"), Image)
        TsbResetRecurringCharges.ImageTransparentColor = Color.Magenta
        TsbResetRecurringCharges.Name = "TsbResetRecurringCharges"
        TsbResetRecurringCharges.Size = New Size(92, 35)
        TsbResetRecurringCharges.Text = "Recurring Chgs"
        TsbResetRecurringCharges.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbCheckDetails
        ' 
        TsbCheckDetails.Image = CType(resources.GetObject("TsbCheckDetails.Image"), Image)
        TsbCheckDetails.ImageTransparentColor = Color.Magenta
        TsbCheckDetails.Name = "TsbCheckDetails"
        TsbCheckDetails.Size = New Size(82, 35)
        TsbCheckDetails.Text = "Check Details"
        TsbCheckDetails.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbEditCharges
        ' 
        TsbEditCharges.Image = CType(resources.GetObject("TsbEditCharges.Image"), Image)
        TsbEditCharges.ImageTransparentColor = Color.Magenta
        TsbEditCharges.Name = "TsbEditCharges"
        TsbEditCharges.Size = New Size(77, 35)
        TsbEditCharges.Text = "Edit Charges"
        TsbEditCharges.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbWEEnergiesCompare
        ' 
        TsbWEEnergiesCompare.Image = CType(resources.GetObject("TsbWEEnergiesCompare.Image"), Image)
        TsbWEEnergiesCompare.ImageTransparentColor = Color.Magenta
        TsbWEEnergiesCompare.Name = "TsbWEEnergiesCompare"
        TsbWEEnergiesCompare.Size = New Size(80, 35)
        TsbWEEnergiesCompare.Text = "WE Compare"
        TsbWEEnergiesCompare.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbWEEnergiesPayment
        ' 
        TsbWEEnergiesPayment.Image = CType(resources.GetObject("TsbWEEnergiesPayment.Image"), Image)
        TsbWEEnergiesPayment.ImageTransparentColor = Color.Magenta
        TsbWEEnergiesPayment.Name = "TsbWEEnergiesPayment"
        TsbWEEnergiesPayment.Size = New Size(78, 35)
        TsbWEEnergiesPayment.Text = "WE Payment"
        TsbWEEnergiesPayment.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(6, 38)
        ' 
        ' TsbChangeLocation
        ' 
        TsbChangeLocation.Image = CType(resources.GetObject("TsbChangeLocation.Image"), Image)
        TsbChangeLocation.ImageTransparentColor = Color.Magenta
        TsbChangeLocation.Name = "TsbChangeLocation"
        TsbChangeLocation.Size = New Size(57, 35)
        TsbChangeLocation.Text = "Location"
        TsbChangeLocation.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbAPIURL
        ' 
        TsbAPIURL.Image = CType(resources.GetObject("TsbAPIURL.Image"), Image)
        TsbAPIURL.ImageTransparentColor = Color.Magenta
        TsbAPIURL.Name = "TsbAPIURL"
        TsbAPIURL.Size = New Size(53, 35)
        TsbAPIURL.Text = "API URL"
        TsbAPIURL.TextImageRelation = TextImageRelation.ImageAboveText
        TsbAPIURL.Visible = False
        ' 
        ' ToolStripSeparator2
        ' 
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New Size(6, 38)
        ' 
        ' TsbRefreshToken
        ' 
        TsbRefreshToken.Image = CType(resources.GetObject("TsbRefreshToken.Image"), Image)
        TsbRefreshToken.ImageTransparentColor = Color.Magenta
        TsbRefreshToken.Name = "TsbRefreshToken"
        TsbRefreshToken.Size = New Size(84, 35)
        TsbRefreshToken.Text = "Refresh Token"
        TsbRefreshToken.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbAbout
        ' 
        TsbAbout.Image = CType(resources.GetObject("TsbAbout.Image"), Image)
        TsbAbout.ImageTransparentColor = Color.Magenta
        TsbAbout.Name = "TsbAbout"
        TsbAbout.Size = New Size(44, 35)
        TsbAbout.Text = "About"
        TsbAbout.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' TsbExit
        ' 
        TsbExit.Image = CType(resources.GetObject("TsbExit.Image"), Image)
        TsbExit.ImageTransparentColor = Color.Magenta
        TsbExit.Name = "TsbExit"
        TsbExit.Size = New Size(30, 35)
        TsbExit.Text = "Exit"
        TsbExit.TextImageRelation = TextImageRelation.ImageAboveText
        ' 
        ' FMDIMain
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(954, 450)
        Controls.Add(TsMain)
        Controls.Add(SsMDIMain)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        IsMdiContainer = True
        Name = "FMDIMain"
        Text = "EllaLin"
        WindowState = FormWindowState.Maximized
        SsMDIMain.ResumeLayout(False)
        SsMDIMain.PerformLayout()
        TsMain.ResumeLayout(False)
        TsMain.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents SsMDIMain As StatusStrip
    Friend WithEvents TsslApplicationCounter As ToolStripStatusLabel
    Friend WithEvents TmrMain As Timer
    Friend WithEvents TsslRMAPICounter As ToolStripStatusLabel
    Friend WithEvents TsslAPIToken As ToolStripStatusLabel
    Friend WithEvents PrDocMain As Drawing.Printing.PrintDocument
    Friend WithEvents TsMain As ToolStrip
    Friend WithEvents TsbAttachFilesToTenants As ToolStripButton
    Friend WithEvents TsbRefreshToken As ToolStripButton
    Friend WithEvents TsbAbout As ToolStripButton
    Friend WithEvents TsbExit As ToolStripButton
    Friend WithEvents TsslLocation As ToolStripStatusLabel
    Friend WithEvents TsbChangeLocation As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents TsbAPIURL As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents TsbExportAttachments As ToolStripButton
    Friend WithEvents TsbChargeLateFees As ToolStripButton
    Friend WithEvents TsbResetRecurringCharges As ToolStripButton
    Friend WithEvents TsbCheckDetails As ToolStripButton
    Friend WithEvents TsbEditCharges As ToolStripButton
    Friend WithEvents TsbDeposits As ToolStripButton
    Friend WithEvents TsbWEEnergiesCompare As ToolStripButton
    Friend WithEvents TsbUserPrivileges As ToolStripButton
    Friend WithEvents TsbWEEnergiesPayment As ToolStripButton
End Class
