Imports Newtonsoft.Json

''' <summary>
''' Letters kept in Rent Manager, merged with recipients' data.
''' </summary>
Public Class Letters

    ''' <summary>
    ''' Merges letter LetterID once for each recipient and returns the result in
    ''' ReturnDataAsString: with ReturnTypePDFUrl the download URL of the merged PDF (a JSON string,
    ''' so callers strip its quotes), with ReturnTypePDFStream the PDF itself. An empty or missing
    ''' recipient list gives ParameterNotValid and sends nothing.
    ''' </summary>
    Public Function GetMergedLetter(RestURL As String, APIToken As String, Recipients As List(Of LetterRecipients), LetterID As Integer, ReturnType As RentManagerAPIHelper.GetOptionsReturnType) As PFDataResponse
        Dim Response As New PFDataResponse
        If Recipients Is Nothing OrElse Recipients.Count = 0 Then
            Response.ReturnCode = PFDataResponse.ReturnCodes.ParameterNotValid
            Response.ErrorMessage = "At least one letter recipient is required."
            Return Response
        End If

        Dim APIHelper As New RentManagerAPIHelper
        ' The recipients go as a JSON array in the body, for example letter 203 for one tenant
        ' posts [{"LetterRecipientID":12,...}] to /Letters/203/Merge?GetOptions=ReturnPDFUrl.
        Dim EndPoint As String = "/Letters/" & LetterID.ToString & "/Merge?GetOptions=" & RentManagerAPIHelper.GetOptionsReturnTypeAsString(ReturnType)
        Dim RequestData As String = JsonConvert.SerializeObject(Recipients)
        Dim APIResponse As RMAPIResponse = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, RequestData)
        Response.ProcessRMAPIError(APIResponse, False)
        If Response.ReturnCode = 0 Then
            Response.ReturnDataAsString = APIResponse.ReturnData
        End If
        Return Response
    End Function
End Class
