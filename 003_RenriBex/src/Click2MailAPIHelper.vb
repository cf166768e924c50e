Imports System.Collections.Specialized
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers

''' <summary>
''' HTTP calls to the Click2Mail REST service. Each call sends AuthInfo, the Base64 form of
''' "user:password", as Basic authentication, and returns the answer as an RMAPIResponse for
''' PFDataResponse.ProcessC2MAPIError. When no answer arrives at all, HttpStatus stays 0 and
''' ReturnData holds the error text. The plain methods wait for the awaitable ones.
''' </summary>
Public Class Click2MailAPIHelper

    Private Const XmlHeaderValue As String = "application/xml"

    ''' <summary>
    ''' One client for all calls, so connections are reused.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient()

    Public Function GetClick2MailData(RestURL As String, AuthInfo As String, Path As String) As RMAPIResponse
        Return GetClick2MailDataAsync(RestURL, AuthInfo, Path).GetAwaiter().GetResult()
    End Function

    Public Function GetClick2MailDataAsync(RestURL As String, AuthInfo As String, Path As String) As Task(Of RMAPIResponse)
        Return SendAsync(HttpMethod.Get, RestURL & Path, AuthInfo, Nothing)
    End Function

    ''' <summary>
    ''' Body is sent as XML; an empty body posts nothing (as the job cancel and proof calls do).
    ''' </summary>
    Public Function PostClick2MailData(RestURL As String, AuthInfo As String, Path As String, Body As String) As RMAPIResponse
        Return PostClick2MailDataAsync(RestURL, AuthInfo, Path, Body).GetAwaiter().GetResult()
    End Function

    Public Function PostClick2MailDataAsync(RestURL As String, AuthInfo As String, Path As String, Body As String) As Task(Of RMAPIResponse)
        Return SendAsync(HttpMethod.Post, RestURL & Path, AuthInfo, New StringContent(If(Body, String.Empty), Text.Encoding.UTF8, XmlHeaderValue))
    End Function

    ''' <summary>
    ''' Posts Data URL-encoded, for example documentClass=Letter and layout=Address on Separate
    ''' Page as "documentClass=Letter&amp;layout=Address+on+Separate+Page".
    ''' </summary>
    Public Function PostClick2MailFormData(RestURL As String, AuthInfo As String, Path As String, Data As NameValueCollection) As RMAPIResponse
        Return PostClick2MailFormDataAsync(RestURL, AuthInfo, Path, Data).GetAwaiter().GetResult()
    End Function

    Public Function PostClick2MailFormDataAsync(RestURL As String, AuthInfo As String, Path As String, Data As NameValueCollection) As Task(Of RMAPIResponse)
        Return SendAsync(HttpMethod.Post, RestURL & Path, AuthInfo, New FormUrlEncodedContent(ToPairs(Data)))
    End Function

    ''' <summary>
    ''' Uploads the file at FilePath as the multipart part "file"; the Query pairs (document name,
    ''' class and format) go URL-encoded in the query string.
    ''' </summary>
    Public Function PostClick2MailFile(RestURL As String, AuthInfo As String, Path As String, FilePath As String, Query As NameValueCollection) As RMAPIResponse
        Return PostClick2MailFileAsync(RestURL, AuthInfo, Path, FilePath, Query).GetAwaiter().GetResult()
    End Function

    Public Function PostClick2MailFileAsync(RestURL As String, AuthInfo As String, Path As String, FilePath As String, Query As NameValueCollection) As Task(Of RMAPIResponse)
        Dim FileContent As New ByteArrayContent(IO.File.ReadAllBytes(FilePath))
        FileContent.Headers.ContentType = New MediaTypeHeaderValue("application/octet-stream")
        Dim Content As New MultipartFormDataContent()
        Content.Add(FileContent, "file", IO.Path.GetFileName(FilePath))
        Dim QueryString As String = String.Join("&", ToPairs(Query).Select(Function(x) WebUtility.UrlEncode(x.Key) & "=" & WebUtility.UrlEncode(x.Value)))
        Dim Url As String = RestURL & Path & If(QueryString.Length = 0, String.Empty, If(Path.Contains("?"), "&", "?") & QueryString)
        Return SendAsync(HttpMethod.Post, Url, AuthInfo, Content)
    End Function

    Public Function DeleteClick2MailData(RestURL As String, AuthInfo As String, Path As String) As RMAPIResponse
        Return SendAsync(HttpMethod.Delete, RestURL & Path, AuthInfo, Nothing).GetAwaiter().GetResult()
    End Function

    Private Shared Function ToPairs(Data As NameValueCollection) As List(Of KeyValuePair(Of String, String))
        Dim Pairs As New List(Of KeyValuePair(Of String, String))
        If Data IsNot Nothing Then
            For Each Key As String In Data.AllKeys
                Pairs.Add(New KeyValuePair(Of String, String)(Key, Data(Key)))
            Next
        End If
        Return Pairs
    End Function

    ''' <summary>
    ''' Every await leaves the caller's context (ConfigureAwait(False)), so the plain methods can
    ''' block on this from a UI thread without deadlocking.
    ''' </summary>
    Private Shared Async Function SendAsync(Method As HttpMethod, Url As String, AuthInfo As String, Content As HttpContent) As Task(Of RMAPIResponse)
        Dim ReturnData As New RMAPIResponse With {.Pagination = New LinkHeader()}
        Using Request As New HttpRequestMessage(Method, Url)
            Request.Headers.Authorization = New AuthenticationHeaderValue("Basic", AuthInfo)
            Request.Headers.Accept.Add(New MediaTypeWithQualityHeaderValue(XmlHeaderValue))
            Request.Content = Content
            Try
                Using Response As HttpResponseMessage = Await Client.SendAsync(Request).ConfigureAwait(False)
                    ReturnData.HttpStatus = Response.StatusCode
                    ReturnData.ReturnData = Await Response.Content.ReadAsStringAsync().ConfigureAwait(False)
                End Using
            Catch ex As HttpRequestException
                ReturnData.ReturnData = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
            Catch ex As TaskCanceledException
                ReturnData.ReturnData = "The request to the mailing service timed out."
            End Try
        End Using
        Return ReturnData
    End Function
End Class
