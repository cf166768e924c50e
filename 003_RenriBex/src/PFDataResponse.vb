Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The result of a call as the program's classes see it: a return code (0 is success, a negative
''' value a failure), the error text to show, and the data in the form the call produced.
''' </summary>
Public Class PFDataResponse

    Public Enum ReturnCodes
        NoError = 0
        ParameterNotValid = -1001
    End Enum

    Public Enum ReturnCodeType
        Success = 0
    End Enum

    Public Property ReturnCode As Integer
    Public Property ErrorMessage As String
    Public Property HttpStatus As Net.HttpStatusCode
    Public Property ReturnDataAsJSON As String
    Public Property ReturnDataAsString As String
    Public Property ReturnDataAsXML As String
    Public Property ReturnDataAsInteger As Integer
    Public Property ReturnDataAsDecimal As Decimal
    Public Property ReturnDataAsDataTable As DataTable
    Public Property ReturnDataAsBytes As Byte()

    ''' <summary>
    ''' The status element of a Click2Mail answer (0 is success; an address list answers 3).
    ''' </summary>
    Public Property Click2MailStatus As Integer
    ''' <summary>
    ''' The id element of a Click2Mail answer: the document, address list or job created.
    ''' </summary>
    Public Property Click2MailID As Integer

    ''' <summary>
    ''' A 2xx response gives ReturnCode 0 with its body in ReturnDataAsJSON. Any other response
    ''' gives a negative ReturnCode (minus the HTTP status, or -1 when no response came) and the
    ''' message of its RMAPIError body, or the status text when the body holds none. In a paged
    ''' call (PagedRequest) each page's body replaces the previous page's.
    ''' </summary>
    Public Sub ProcessRMAPIError(Response As RMAPIResponse, Optional PagedRequest As Boolean = False)
        HttpStatus = Response.HttpStatus
        If Response.HttpStatus >= 200 AndAlso Response.HttpStatus < 300 Then
            ReturnCode = 0
            ErrorMessage = String.Empty
            ReturnDataAsJSON = Response.ReturnData
            Return
        End If

        ReturnDataAsJSON = String.Empty
        ReturnCode = If(Response.HttpStatus = 0, -1, -CInt(Response.HttpStatus))
        ErrorMessage = ErrorMessageFromBody(Response.ReturnData)
        If String.IsNullOrEmpty(ErrorMessage) Then
            ErrorMessage = If(Response.HttpStatus = 0, "No response from the server.", $"{CInt(Response.HttpStatus)} {Response.HttpStatus}")
        End If
    End Sub

    Private Shared Function ErrorMessageFromBody(Body As String) As String
        If String.IsNullOrWhiteSpace(Body) Then Return String.Empty
        Try
            Dim apiError As RMAPIError = JsonConvert.DeserializeObject(Of RMAPIError)(Body)
            If apiError Is Nothing Then Return String.Empty
            For Each text As String In {apiError.UserMessage, apiError.DeveloperMessage, apiError.Exception, apiError.Message}
                If Not String.IsNullOrEmpty(text) Then Return text
            Next
            Return String.Empty
        Catch ex As JsonException
            Return Body
        End Try
    End Function

    ''' <summary>
    ''' Click2Mail answers in XML: the body goes to ReturnDataAsXML, and its status, id and
    ''' description elements to Click2MailStatus, Click2MailID and ErrorMessage. A non-2xx
    ''' response also gives a negative ReturnCode.
    ''' </summary>
    Public Sub ProcessC2MAPIError(Response As RMAPIResponse)
        HttpStatus = Response.HttpStatus
        ReturnDataAsXML = Response.ReturnData
        ReturnCode = If(Response.HttpStatus >= 200 AndAlso Response.HttpStatus < 300, 0, If(Response.HttpStatus = 0, -1, -CInt(Response.HttpStatus)))
        Click2MailStatus = If(ReturnCode = 0, 0, -1)
        ErrorMessage = String.Empty
        Try
            Dim root As XElement = XElement.Parse(Response.ReturnData)
            Dim status As XElement = root.Element("status")
            If status IsNot Nothing AndAlso IsNumeric(status.Value) Then Click2MailStatus = CInt(status.Value)
            Dim id As XElement = root.Element("id")
            If id IsNot Nothing AndAlso IsNumeric(id.Value) Then Click2MailID = CInt(id.Value)
            Dim description As XElement = root.Element("description")
            If description IsNot Nothing Then ErrorMessage = description.Value
        Catch ex As Exception
            ' A body that is not XML leaves the status from the HTTP code and the text as message.
            ErrorMessage = Response.ReturnData
        End Try
        If ReturnCode <> 0 AndAlso String.IsNullOrEmpty(ErrorMessage) Then ErrorMessage = $"{CInt(Response.HttpStatus)} {Response.HttpStatus}"
    End Sub

    ''' <summary>
    ''' Turns an enumeration answer (a JSON array of Value/Name pairs) into a two-column table.
    ''' The "NotSet" entry is kept only when IncludeNotSet is True.
    ''' </summary>
    Public Function CreateDatatableFromResponse(IDColumnName As String, NameColumnName As String, SortColumn As String, IncludeNotSet As Boolean) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add(IDColumnName, GetType(Integer))
        dt.Columns.Add(NameColumnName, GetType(String))
        If ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(ReturnDataAsJSON) Then
            For Each jo As JObject In JArray.Parse(ReturnDataAsJSON)
                Dim name As String = CStr(jo("Name"))
                If IncludeNotSet OrElse name <> RentManagerAPIHelper.EnumerationNotSetValue Then
                    dt.Rows.Add(CInt(jo("Value")), name)
                End If
            Next
        End If
        If String.IsNullOrEmpty(SortColumn) Then Return dt
        Return (New DataView(dt) With {.Sort = SortColumn}).ToTable()
    End Function

End Class

''' <summary>
''' A response whose data is a list of T. ValueList is Nothing when the call found nothing.
''' </summary>
Public Class PFDataResponse(Of T)
    Inherits PFDataResponse

    Public Property ValueList As List(Of T)

    ''' <summary>
    ''' The stored list, made empty first when there is none, so that what a caller adds stays.
    ''' </summary>
    Public Function ValueListOrEmpty() As List(Of T)
        If ValueList Is Nothing Then ValueList = New List(Of T)
        Return ValueList
    End Function

End Class

''' <summary>
''' The success value of PFDataResponse.ReturnCode.
''' </summary>
Public Enum PFReturnCode
    Success = 0
End Enum

''' <summary>
''' The success value of PFDataResponse.Click2MailStatus.
''' </summary>
Public Enum C2MReturnValues
    Success = 0
End Enum

Public Class CommonFunctions
    Public Enum eReturnCode
        Success = 0
    End Enum
End Class
