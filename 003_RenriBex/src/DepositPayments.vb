''' <summary>
''' Holds one payment line of a deposit, filled from the nested DepositPayments fields that
''' Deposits.GetDeposits asks for.
''' </summary>
Public Class DepositPayments


#Region "Properties"
	Public Property DepositPaymentID As Integer
	Public Property DepositID As Integer
	Public Property TransactionDate As DateTime
	Public Property PropertyID As Integer
	Public Property UnitID As Integer
	Public Property Amount As Decimal
	Public Property Comment As String
	Public Property PaymentID As Integer
#End Region

End Class
