''' <summary>
''' Carries an HTTP status, the raw response text and the pagination details for the current page.
''' </summary>
Public Class RMAPIResponse
    Public Property HttpStatus As Net.HttpStatusCode
    Public Property ReturnData As String

    'Current page info
    Public Property Pagination As LinkHeader
End Class
