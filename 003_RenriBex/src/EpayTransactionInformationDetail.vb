''' <summary>
''' Ties one share of an epay transaction's amount to a bank and a transaction, keeping both the
''' parent ID and object.
''' </summary>
Public Class EpayTransactionInformationDetail
	Public Property EpayTransactionInformationDetailID As Integer
	Public Property EpayTransactionInformationID As Integer
	Public Property BankID As Integer
	Public Property TransactionType As String
	Public Property TransactionID As Integer
	Public Property Amount As Decimal
	Public Property EpayTransactionInformation As EpayTransactionInformation

End Class
