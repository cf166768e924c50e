''' <summary>
''' The cash-pay account of a tenant, embedded in Tenants with IncludeCashPayUser.
''' </summary>
Public Class CashPayUser
    Public Property CashPayUserID As Integer
    Public Property AccountNumber As String
    Public Property AccountID As Integer
    Public Property CreateDate As Date
    Public Property CreateUserID As Integer
End Class
