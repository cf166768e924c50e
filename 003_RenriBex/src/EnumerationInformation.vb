''' <summary>
''' Describes one enumeration value and requests enumeration metadata by name from
''' /APIInformation/EnumerationInformation. The result is returned as a PFDataResponse set by
''' ProcessRMAPIError.
''' </summary>
Public Class EnumerationInformation
    Public Property Value As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property EntityTypes As List(Of KeyValuePair(Of Integer, String))


    Function GetEnumerationInformation(ByVal RestURL As String, ByVal APIToken As String, ByVal Enumeration As RenriBex.RentManagerAPIHelper.RentManagerEnumerations) As RenriBex.PFDataResponse

        Dim api As New RenriBex.RentManagerAPIHelper()
        Dim response As New PFDataResponse()
        Dim wsTable As New DataTable()

        ' Enumeration.ToString yields the member's name, not its number, so the query passes names
        ' such as ?name=MemberName.
        Dim EndPoint As String = "/APIInformation/EnumerationInformation?name=" & Enumeration.ToString
        Dim rmResponse As RMAPIResponse = api.GetRentManagerData(RestURL, APIToken, EndPoint)

        response.ProcessRMAPIError(rmResponse)

        Return response

    End Function

End Class
