''' <summary>
''' Plain data holder for one electronic payment transaction, with no logic of its own. It records
''' the sent and returned transaction IDs and the account and batch it belongs to. It keeps only the
''' routing number, last four digits, expiry and name for the account. It also holds the processor's
''' status, code, message and approval, and the amount with its convenience fee.
''' </summary>
Public Class EpayTransactionInformation
	Public Property EpayTransactionInformationID As Integer
	Public Property TransactionID As String
	Public Property ResponseTransactionID As String
	Public Property AccountID As Integer
	Public Property ProviderType As String
	Public Property EpayBatchID As Integer
	Public Property RoutingNumber As String
	Public Property AccountNumberLastFourDigits As String
	Public Property ExpirationMonth As Integer
	Public Property ExpirationYear As Integer
	Public Property StatusMessage As String
	Public Property ApprovalCode As String
	Public Property Status As String
	Public Property StatusCode As String
	Public Property Amount As Decimal
	Public Property ConvenienceFee As Decimal
	Public Property IsInPersonPayment As Boolean
	Public Property IsDebitCard As Boolean
	Public Property ConfirmationNumber As String
	Public Property EpayAccountType As String
	Public Property NameOnAccount As String
End Class
