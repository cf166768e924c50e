''' <summary>
''' What a user may do in the program: one flag for assigning privileges and one for each tool.
''' A new instance allows nothing.
''' </summary>
Public Class UserPrivilegeModel
    Public Property CanAssignPermissionsToUsers As Boolean
    Public Property CanUseAttachFilesToTenants As Boolean
    Public Property CanUseBankDeposits As Boolean
    Public Property CanUseCheckDetails As Boolean
    Public Property CanUseEditCharges As Boolean
    Public Property CanUseExportFiles As Boolean
    Public Property CanUseLateFees As Boolean
    Public Property CanUseRecurringCharges As Boolean
    Public Property CanUseWEEnergiesCompare As Boolean
    Public Property CanUseWEEnergiesPayment As Boolean
End Class
