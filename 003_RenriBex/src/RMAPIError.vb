''' <summary>
''' Error body from the API; the standard fields and the delete-failure Exception text come in
''' different shapes.
''' </summary>
Public Class RMAPIError
    '{
    '"ErrorCode": 403,
    '"DeveloperMessage": "Specified API token has expired.",
    '"UserMessage": "Specified API token has expired.",
    '"MoreInfoUri": "https://www.rentmanager.com/developer/docs/Errors"
    '}
    Public Property ErrorCode As Integer
    Public Property DeveloperMessage As String
    Public Property UserMessage As String
    Public Property MoreInfoUri As String
    'Special error message returned when records cannot be deleted
    '{
    '"Exception" : "System.ArgumentException : Parameter 'id'. Cannot delete record. It is being referenced by the table LedgerEntries. Parameter name: id."
    Public Property Exception As String

    ''' <summary>
    ''' A further message text alongside DeveloperMessage and UserMessage.
    ''' </summary>
    Public Property Message As String

End Class
