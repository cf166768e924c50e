''' <summary>
''' One line of a CreditCardTransaction, sent inside the parent's CreditCardTransactionDetails
''' list.
''' </summary>
Public Class CreditCardTransactionDetail
    Public Property CreditCardTransactionDetailID As Integer
    Public Property CreditCardTransactionID As Integer
    Public Property PropertyID As Integer
    Public Property UnitID As Integer
    Public Property GLAccountID As Integer
    Public Property Amount As Decimal
    Public Property Comment As String
End Class
