''' <summary>
''' Carries a check's own fields when CheckDetails asks the search to embed each detail's parent
''' check.
''' </summary>
Public Class Check
    Public Property ID As Integer
    Public Property AccountID As Integer
    Public Property AccountType As String
    Public Property Reference As String
    Public Property Comment As String
    Public Property Amount As Decimal
    Public Property TransactionDate As DateTime
End Class
