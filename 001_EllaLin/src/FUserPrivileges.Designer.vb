<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FUserPrivileges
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
        Me.ScUserPrivileges = New System.Windows.Forms.SplitContainer()
        Me.DgvUsers = New System.Windows.Forms.DataGridView()
        Me.CbSave = New System.Windows.Forms.Button()
        Me.ChkCanUseWEEnergiesCompare = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseEditCharges = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseCheckDetails = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseRecurringCharges = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseLateFees = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseExportFiles = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseBankDeposits = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseAttachFilesToTenants = New System.Windows.Forms.CheckBox()
        Me.ChkCanAssignPermissionsToUsers = New System.Windows.Forms.CheckBox()
        Me.ChkCanUseWEEnergiesPayment = New System.Windows.Forms.CheckBox()
        CType(Me.ScUserPrivileges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScUserPrivileges.Panel1.SuspendLayout()
        Me.ScUserPrivileges.Panel2.SuspendLayout()
        Me.ScUserPrivileges.SuspendLayout()
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ScUserPrivileges
        '
        Me.ScUserPrivileges.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ScUserPrivileges.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ScUserPrivileges.Location = New System.Drawing.Point(2, 3)
        Me.ScUserPrivileges.Name = "ScUserPrivileges"
        '
        'ScUserPrivileges.Panel1
        '
        Me.ScUserPrivileges.Panel1.Controls.Add(Me.DgvUsers)
        '
        'ScUserPrivileges.Panel2
        '
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseWEEnergiesPayment)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.CbSave)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseWEEnergiesCompare)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseEditCharges)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseCheckDetails)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseRecurringCharges)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseLateFees)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseExportFiles)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseBankDeposits)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanUseAttachFilesToTenants)
        Me.ScUserPrivileges.Panel2.Controls.Add(Me.ChkCanAssignPermissionsToUsers)
        Me.ScUserPrivileges.Size = New System.Drawing.Size(747, 349)
        Me.ScUserPrivileges.SplitterDistance = 176
        Me.ScUserPrivileges.TabIndex = 0
        '
        'DgvUsers
        '
        Me.DgvUsers.AllowUserToAddRows = False
        Me.DgvUsers.AllowUserToDeleteRows = False
        Me.DgvUsers.AllowUserToResizeColumns = False
        Me.DgvUsers.AllowUserToResizeRows = False
        Me.DgvUsers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DgvUsers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvUsers.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvUsers.Location = New System.Drawing.Point(3, 3)
        Me.DgvUsers.MultiSelect = False
        Me.DgvUsers.Name = "DgvUsers"
        Me.DgvUsers.RowHeadersVisible = False
        Me.DgvUsers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvUsers.Size = New System.Drawing.Size(170, 343)
        Me.DgvUsers.TabIndex = 0
        '
        'CbSave
        '
        Me.CbSave.Location = New System.Drawing.Point(33, 277)
        Me.CbSave.Name = "CbSave"
        Me.CbSave.Size = New System.Drawing.Size(75, 23)
        Me.CbSave.TabIndex = 9
        Me.CbSave.Text = "&Save"
        Me.CbSave.UseVisualStyleBackColor = True
        '
        'ChkCanUseWEEnergiesCompare
        '
        Me.ChkCanUseWEEnergiesCompare.AutoSize = True
        Me.ChkCanUseWEEnergiesCompare.Location = New System.Drawing.Point(33, 220)
        Me.ChkCanUseWEEnergiesCompare.Name = "ChkCanUseWEEnergiesCompare"
        Me.ChkCanUseWEEnergiesCompare.Size = New System.Drawing.Size(181, 17)
        Me.ChkCanUseWEEnergiesCompare.TabIndex = 8
        Me.ChkCanUseWEEnergiesCompare.Text = "Can Use 'WE Energies Compare'"
        Me.ChkCanUseWEEnergiesCompare.UseVisualStyleBackColor = True
        '
        'ChkCanUseEditCharges
        '
        Me.ChkCanUseEditCharges.AutoSize = True
        Me.ChkCanUseEditCharges.Location = New System.Drawing.Point(33, 197)
        Me.ChkCanUseEditCharges.Name = "ChkCanUseEditCharges"
        Me.ChkCanUseEditCharges.Size = New System.Drawing.Size(134, 17)
        Me.ChkCanUseEditCharges.TabIndex = 7
        Me.ChkCanUseEditCharges.Text = "Can Use 'Edit Charges'"
        Me.ChkCanUseEditCharges.UseVisualStyleBackColor = True
        '
        'ChkCanUseCheckDetails
        '
        Me.ChkCanUseCheckDetails.AutoSize = True
        Me.ChkCanUseCheckDetails.Location = New System.Drawing.Point(33, 174)
        Me.ChkCanUseCheckDetails.Name = "ChkCanUseCheckDetails"
        Me.ChkCanUseCheckDetails.Size = New System.Drawing.Size(140, 17)
        Me.ChkCanUseCheckDetails.TabIndex = 6
        Me.ChkCanUseCheckDetails.Text = "Can Use 'Check Details'"
        Me.ChkCanUseCheckDetails.UseVisualStyleBackColor = True
        '
        'ChkCanUseRecurringCharges
        '
        Me.ChkCanUseRecurringCharges.AutoSize = True
        Me.ChkCanUseRecurringCharges.Location = New System.Drawing.Point(33, 151)
        Me.ChkCanUseRecurringCharges.Name = "ChkCanUseRecurringCharges"
        Me.ChkCanUseRecurringCharges.Size = New System.Drawing.Size(162, 17)
        Me.ChkCanUseRecurringCharges.TabIndex = 5
        Me.ChkCanUseRecurringCharges.Text = "Can Use 'Recurring Charges'"
        Me.ChkCanUseRecurringCharges.UseVisualStyleBackColor = True
        '
        'ChkCanUseLateFees
        '
        Me.ChkCanUseLateFees.AutoSize = True
        Me.ChkCanUseLateFees.Location = New System.Drawing.Point(33, 128)
        Me.ChkCanUseLateFees.Name = "ChkCanUseLateFees"
        Me.ChkCanUseLateFees.Size = New System.Drawing.Size(121, 17)
        Me.ChkCanUseLateFees.TabIndex = 4
        Me.ChkCanUseLateFees.Text = "Can Use 'Late Fees'"
        Me.ChkCanUseLateFees.UseVisualStyleBackColor = True
        '
        'ChkCanUseExportFiles
        '
        Me.ChkCanUseExportFiles.AutoSize = True
        Me.ChkCanUseExportFiles.Location = New System.Drawing.Point(33, 105)
        Me.ChkCanUseExportFiles.Name = "ChkCanUseExportFiles"
        Me.ChkCanUseExportFiles.Size = New System.Drawing.Size(128, 17)
        Me.ChkCanUseExportFiles.TabIndex = 3
        Me.ChkCanUseExportFiles.Text = "Can Use 'Export Files'"
        Me.ChkCanUseExportFiles.UseVisualStyleBackColor = True
        '
        'ChkCanUseBankDeposits
        '
        Me.ChkCanUseBankDeposits.AutoSize = True
        Me.ChkCanUseBankDeposits.Location = New System.Drawing.Point(33, 82)
        Me.ChkCanUseBankDeposits.Name = "ChkCanUseBankDeposits"
        Me.ChkCanUseBankDeposits.Size = New System.Drawing.Size(143, 17)
        Me.ChkCanUseBankDeposits.TabIndex = 2
        Me.ChkCanUseBankDeposits.Text = "Can Use 'Bank Deposits'"
        Me.ChkCanUseBankDeposits.UseVisualStyleBackColor = True
        '
        'ChkCanUseAttachFilesToTenants
        '
        Me.ChkCanUseAttachFilesToTenants.AutoSize = True
        Me.ChkCanUseAttachFilesToTenants.Location = New System.Drawing.Point(33, 59)
        Me.ChkCanUseAttachFilesToTenants.Name = "ChkCanUseAttachFilesToTenants"
        Me.ChkCanUseAttachFilesToTenants.Size = New System.Drawing.Size(187, 17)
        Me.ChkCanUseAttachFilesToTenants.TabIndex = 1
        Me.ChkCanUseAttachFilesToTenants.Text = "Can Use 'Attach Files To Tenants'"
        Me.ChkCanUseAttachFilesToTenants.UseVisualStyleBackColor = True
        '
        'ChkCanAssignPermissionsToUsers
        '
        Me.ChkCanAssignPermissionsToUsers.AutoSize = True
        Me.ChkCanAssignPermissionsToUsers.Location = New System.Drawing.Point(33, 36)
        Me.ChkCanAssignPermissionsToUsers.Name = "ChkCanAssignPermissionsToUsers"
        Me.ChkCanAssignPermissionsToUsers.Size = New System.Drawing.Size(183, 17)
        Me.ChkCanAssignPermissionsToUsers.TabIndex = 0
        Me.ChkCanAssignPermissionsToUsers.Text = "Can Assign Permissions To Users"
        Me.ChkCanAssignPermissionsToUsers.UseVisualStyleBackColor = True
        '
        'ChkCanUseWEEnergiesPayment
        '
        Me.ChkCanUseWEEnergiesPayment.AutoSize = True
        Me.ChkCanUseWEEnergiesPayment.Location = New System.Drawing.Point(33, 243)
        Me.ChkCanUseWEEnergiesPayment.Name = "ChkCanUseWEEnergiesPayment"
        Me.ChkCanUseWEEnergiesPayment.Size = New System.Drawing.Size(180, 17)
        Me.ChkCanUseWEEnergiesPayment.TabIndex = 10
        Me.ChkCanUseWEEnergiesPayment.Text = "Can Use 'WE Energies Payment'"
        Me.ChkCanUseWEEnergiesPayment.UseVisualStyleBackColor = True
        '
        'FUserPrivileges
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(752, 355)
        Me.Controls.Add(Me.ScUserPrivileges)
        Me.Name = "FUserPrivileges"
        Me.Text = "User Privileges"
        Me.ScUserPrivileges.Panel1.ResumeLayout(False)
        Me.ScUserPrivileges.Panel2.ResumeLayout(False)
        Me.ScUserPrivileges.Panel2.PerformLayout()
        CType(Me.ScUserPrivileges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScUserPrivileges.ResumeLayout(False)
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ScUserPrivileges As SplitContainer
    Friend WithEvents DgvUsers As DataGridView
    Friend WithEvents CbSave As Button
    Friend WithEvents ChkCanUseWEEnergiesCompare As CheckBox
    Friend WithEvents ChkCanUseEditCharges As CheckBox
    Friend WithEvents ChkCanUseCheckDetails As CheckBox
    Friend WithEvents ChkCanUseRecurringCharges As CheckBox
    Friend WithEvents ChkCanUseLateFees As CheckBox
    Friend WithEvents ChkCanUseExportFiles As CheckBox
    Friend WithEvents ChkCanUseBankDeposits As CheckBox
    Friend WithEvents ChkCanUseAttachFilesToTenants As CheckBox
    Friend WithEvents ChkCanAssignPermissionsToUsers As CheckBox
    Friend WithEvents ChkCanUseWEEnergiesPayment As CheckBox
End Class
