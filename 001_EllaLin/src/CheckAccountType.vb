''' <summary>
''' The account types a check is written to, as Checks.AccountType carries them.
''' </summary>
Public Class CheckAccountType
    Public Const Vendor As String = "Vendor"
End Class
