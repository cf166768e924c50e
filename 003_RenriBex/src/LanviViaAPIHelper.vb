Imports System.Collections.Specialized
Imports System.Net.Http
Imports System.Net.Http.Headers

''' <summary>
''' HTTP calls to the LanviVia service. Answers come back as an RMAPIResponse for
''' PFDataResponse.ProcessRMAPIError; when no answer arrives at all, HttpStatus stays 0 and
''' ReturnData is empty.
''' </summary>
Public Class LanviViaAPIHelper

    Private Shared ReadOnly Client As New HttpClient()

    ''' <summary>
    ''' Posts a multipart form to RestURL &amp; Postfix: one text part per Parms pair, under its key,
    ''' and the file at FilePath as the part "Document". APIToken is sent as a Bearer token.
    ''' </summary>
    Public Function PostFormDataAndFile(RestURL As String, APIToken As String, Postfix As String, FilePath As String, Parms As NameValueCollection) As RMAPIResponse
        Dim ReturnData As New RMAPIResponse With {.Pagination = New LinkHeader()}
        Using Content As New MultipartFormDataContent()
            If Parms IsNot Nothing Then
                For Each Key As String In Parms.AllKeys
                    ' A Nothing value is sent as an empty field.
                    Content.Add(New StringContent(If(Parms(Key), String.Empty)), Key)
                Next
            End If
            Dim FileContent As New ByteArrayContent(IO.File.ReadAllBytes(FilePath))
            FileContent.Headers.ContentType = New MediaTypeHeaderValue("application/octet-stream")
            Content.Add(FileContent, "Document", IO.Path.GetFileName(FilePath))

            Using Request As New HttpRequestMessage(HttpMethod.Post, RestURL & Postfix)
                Request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", APIToken)
                Request.Content = Content
                Try
                    Using Response As HttpResponseMessage = Client.SendAsync(Request).ConfigureAwait(False).GetAwaiter().GetResult()
                        ReturnData.HttpStatus = Response.StatusCode
                        ReturnData.ReturnData = Response.Content.ReadAsStringAsync().ConfigureAwait(False).GetAwaiter().GetResult()
                    End Using
                Catch ex As HttpRequestException
                    ReturnData.ReturnData = String.Empty
                Catch ex As TaskCanceledException
                    ReturnData.ReturnData = String.Empty
                End Try
            End Using
        End Using
        Return ReturnData
    End Function
End Class
