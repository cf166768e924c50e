' Uploads a file as a document by handing the file argument to Click2MailAPIHelper for the
' "/documents" path, together with name, class and format values. Both methods build the same
' three values and turn the RMAPIResponse into a PFDataResponse the same way; they differ only in
' whether the helper call is awaited.
Imports System.Collections.Specialized

Namespace C2MDocument

    Public Class document
        ''' <summary>
        ''' Callers can pass this as DocumentFormat; neither method checks the format value.
        ''' </summary>
        Public Const DocumentFormatPDF As String = "pdf"

        ''' <summary>
        ''' File is passed to the helper unchanged, so how it is read and sent depends on
        ''' PostClick2MailFile.
        ''' </summary>
        Public Function CreateDocument(ByVal RestURL As String, ByVal AuthInfo As String, ByVal DocumentName As String, ByVal DocumentClass As String, ByVal DocumentFormat As String, ByVal File As String) As PFDataResponse
            Dim queryString As NameValueCollection = New NameValueCollection()
            queryString.Add("documentName", DocumentName)
            queryString.Add("documentClass", DocumentClass)
            queryString.Add("documentFormat", DocumentFormat)
            Dim client2MailAPIHelper As New Click2MailAPIHelper()
            Dim response As PFDataResponse = New PFDataResponse()
            Dim apiResponse As RMAPIResponse = client2MailAPIHelper.PostClick2MailFile(RestURL, AuthInfo, "/documents", File, queryString)
            response.ProcessC2MAPIError(apiResponse)
            Return response

        End Function
        ''' <summary>
        ''' Builds the same values as CreateDocument and awaits the helper, so a failure inside it
        ''' surfaces when the returned task is awaited.
        ''' </summary>
        Public Async Function CreateDocumentAsync(ByVal RestURL As String, ByVal AuthInfo As String, ByVal DocumentName As String, ByVal DocumentClass As String, ByVal DocumentFormat As String, ByVal File As String) As Task(Of PFDataResponse)
            Dim queryString As NameValueCollection = New NameValueCollection()
            queryString.Add("documentName", DocumentName)
            queryString.Add("documentClass", DocumentClass)
            queryString.Add("documentFormat", DocumentFormat)
            Dim client2MailAPIHelper As New Click2MailAPIHelper()
            Dim response As PFDataResponse = New PFDataResponse()
            Dim apiResponse As RMAPIResponse = Await client2MailAPIHelper.PostClick2MailFileAsync(RestURL, AuthInfo, "/documents", File, queryString)
            response.ProcessC2MAPIError(apiResponse)
            Return response

        End Function

    End Class

End Namespace
