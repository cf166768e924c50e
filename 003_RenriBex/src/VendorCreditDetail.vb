''' <summary>
''' One detail line of a VendorCredit, serialized inside its VendorCreditDetails list when
''' VendorCredit.Create posts the credit.
''' </summary>
Public Class VendorCreditDetail
    Public Property VendorCreditDetailID As Integer
    Public Property VendorCreditID As Integer
    Public Property TransactionDate As Date
    Public Property PropertyID As Integer
    Public Property UnitID As Integer
    Public Property Is1099 As Boolean
    Public Property Amount As Decimal
    Public Property Comment As String
    Public Property GLAccountID As Integer
End Class
