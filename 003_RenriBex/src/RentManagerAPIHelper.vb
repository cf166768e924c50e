' Wraps an HTTP REST API in synchronous helpers for GET, POST, DELETE, URL-encoded form posts,
' multipart uploads and file downloads, plus two user-authorization calls. Every call that takes
' an API token first runs it through SplitApiToken. The SplitToken it returns decides which token
' header name is sent and whether a location header is added. The raw helpers read the response
' body even when the server answers with an error status, and return body, status and, for GET and
' POST, pagination parsed from the headers in an RMAPIResponse. The generic overloads call the raw
' GET or POST helpers page by page, deserialize each page with Newtonsoft.Json and gather the
' results into a PFDataResponse(Of T). Multipart uploads go through MultiPartFormPost, which
' builds the body with GetMultipartFormData and sends it with PostForm.
Imports Newtonsoft.Json
Imports System.Collections.Specialized
Imports System.Net
Imports System.Runtime.Versioning
Imports System.Text
Imports Microsoft.Extensions.Logging
Imports Microsoft.Extensions.Logging.Abstractions
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading.Tasks


''' <summary>
''' Marked as supported only on Windows 10 and later, so platform analyzers warn callers building
''' for other targets.
''' </summary>
<SupportedOSPlatform("windows10.0")>
Public Class RentManagerAPIHelper
    ''' <summary>
    ''' Holds the two halves of a token string: the secret sent in a header, and the location id
    ''' kept as text. The location RMExplicitNullLocation (-2) means no location was given; it
    ''' switches the header name and suppresses the location header.
    ''' </summary>
    Private Class SplitToken
        Private ReadOnly _token As String
        Private ReadOnly _locationID As String

        Sub New(token As String, locationID As Integer)
            _token = token
            ' Stored as text because it is written into header values; the multipart path turns it
            ' back into an Integer with CInt.
            _locationID = CStr(locationID)
        End Sub


        ReadOnly Property Token As String
            Get
                Return _token
            End Get
        End Property

        ReadOnly Property LocationID As String
            Get
                Return _locationID
            End Get
        End Property

        ''' <summary>
        ''' Chooses the header name for the secret. Example: "abc" sends X-RM12Api-ApiToken: abc,
        ''' while "abc|7" sends X-RM12Api-PartnerToken: abc plus X-RM12Api-LocationID: 7.
        ''' </summary>
        ReadOnly Property TokenHeaderParamName As String
            Get
                ' A String is compared with an Integer here, so VB compares them numerically; a
                ' token ending in "|-2" therefore behaves exactly like a token with no location
                ' part.
                If LocationID = RentManagerAPIHelper.RMExplicitNullLocation Then
                    Return RentManagerAPIHelper.RMApiTokenString
                Else
                    Return RentManagerAPIHelper.RMPartnerApiTokenString
                End If
            End Get
        End Property

        ''' <summary>
        ''' Adds the token header and, unless the location is the explicit-null marker, the location
        ''' header. It must run before the request is sent, because a WebRequest's headers cannot be
        ''' changed once the request has started.
        ''' </summary>
        Sub PopulateWebRequestHeader(ByRef request As WebRequest)
            request.Headers.Add(TokenHeaderParamName, Token)
            If LocationID <> RentManagerAPIHelper.RMExplicitNullLocation Then

                request.Headers.Add(RentManagerAPIHelper.LocationHeaderKey, LocationID.ToString)
            End If

        End Sub

        ''' <summary>
        ''' Same header rule as PopulateWebRequestHeader, applied to a WebClient so downloads carry
        ''' the same credentials.
        ''' </summary>
        Sub PopulateWebClientHeader(ByRef webClient As WebClient)
            webClient.Headers.Add(TokenHeaderParamName, Token)
            If LocationID <> RentManagerAPIHelper.RMExplicitNullLocation Then

                webClient.Headers.Add(RentManagerAPIHelper.LocationHeaderKey, LocationID.ToString)
            End If
        End Sub


    End Class
    Private Const LocationHeaderKey As String = "X-RM12Api-LocationID"
    Private Const AuthenticationRequestUri As String = "/Authentication/AuthorizeUser"

    Private Const JsonHeaderValue As String = "application/json"
    Private Const MultiPartFormDataHeaderValue As String = "multipart/form-data"
    Private Const RMApiTokenString As String = "X-RM12Api-ApiToken"
    Private Const RMPartnerApiTokenString As String = "X-RM12Api-PartnerToken"
    ''' <summary>
    ''' Location given by SplitApiToken when the token has no location part. Being negative, it also
    ''' fails PostForm's locationID &gt;= 0 test, so multipart posts skip the location header for it
    ''' as well.
    ''' </summary>
    Private Const RMExplicitNullLocation As Integer = -2
    Private Const GetMethod As String = "GET"
    Private Const PostMethod As String = "POST"
    Private Const DeleteMethod As String = "DELETE"
    Public Const RMNullValue As Integer = -1
    Public Const RMNullDate As String = "#1/1/0001 12:00:00 AM#"
    ''' <summary>
    ''' Format string giving month and day without leading zeros and a four-digit year.
    ''' </summary>
    Public Const DateFormat As String = "M/d/yyyy"
    ''' <summary>
    ''' Rows requested per page by the paging helpers. Their loops also compare the reported total
    ''' against this value to decide whether another page may follow.
    ''' </summary>
    Private Const PageSize As Integer = 5000

    Public Const EnumerationNotSetValue As String = "NotSet"


    ''' <summary>
    ''' Shared UTF-8 encoding used to turn multipart headers and text fields into bytes; GetBytes on
    ''' it emits no byte-order mark, so each part begins directly with its header text.
    ''' </summary>
    Private Shared ReadOnly encoding As Encoding = Encoding.UTF8

    ''' <summary>
    ''' Parses "token" or "token|locationId". Examples: "abc|12" gives token abc with location 12;
    ''' "abc" gives location -2, meaning none; "abc|x" throws because x is not numeric; "a|b|c"
    ''' throws for too many parts. Nothing or an empty string throws before any request is built.
    ''' </summary>
    Private Function SplitApiToken(APIToken As String) As SplitToken
        If Not String.IsNullOrEmpty(APIToken) Then
            Dim Result As String() = APIToken.Split("|")
            If Result.Length = 2 Then
                ' IsNumeric is checked first so that CInt below cannot fail on text; the message
                ' then names the offending part.
                If IsNumeric(Result(1)) Then
                    Return New SplitToken(Result(0), CInt(Result(1)))
                Else
                    Throw New Exception(String.Format($"'{Result(1)}' is not a valid location id for RentManagerAPI; found in SplitToken '{APIToken}'"))
                End If
            Else
                If Result.Length > 2 Then
                    Throw New Exception(String.Format($"SplitToken has more parameters than expected; as found in '{APIToken}'"))
                End If
                ' A single part means no location, so the explicit-null marker selects the plain
                ' API-token header.
                Return New SplitToken(Result(0), RMExplicitNullLocation)

            End If
        Else
            Throw New Exception($"Cannot use {NameOf(RentManagerAPIHelper)} without a token.")
        End If

    End Function

    ''' <summary>
    ''' Maps a return type to its option string. Any value not matched falls back to the PDF-stream
    ''' string, the same result as ReturnTypePDFStream.
    ''' </summary>
    Public Shared Function GetOptionsReturnTypeAsString(ReturnType As GetOptionsReturnType) As String
        Select Case ReturnType
            Case GetOptionsReturnType.ReturnTypeHTML
                Return "ReturnHTMLStream"
            Case GetOptionsReturnType.ReturnTypePDFStream
                Return "ReturnPDFStream"
            Case GetOptionsReturnType.ReturnTypePDFUrl
                Return "ReturnPDFUrl"
            Case GetOptionsReturnType.ReturnJSONStream
                Return "ReturnJSONStream"
            Case Else
                Return "ReturnPDFStream"
        End Select
    End Function

    Public Enum GetOptionsReturnType
        ReturnTypePDFStream
        ReturnTypePDFUrl
        ReturnTypeHTML
        ReturnJSONStream
    End Enum

    ''' <summary>
    ''' Values 1, 2, 4 and 8 are distinct bits, so an Or of several gives a unique number.
    ''' </summary>
    Public Enum ProspectStatus
        NotSet = 0
        Prospect = 1
        Customer = 2
        LostRejected = 4
        Lost = 8
    End Enum

    Public Enum SortOrder
        Ascending
        Descending
    End Enum

    ''' <summary>
    ''' Unassociated is set explicitly to -1; NotSet follows at 0 and the remaining members count up
    ''' from 1 to 8.
    ''' </summary>
    Public Enum EntityType
        Unassociated = -1
        NotSet
        EntityTypeTenant
        EntityTypeProspect
        EntityTypeProperty
        EntityTypeUnit
        EntityTypeUnitType
        EntityTypeVendor
        EntityTypeOwner
        EntityTypeContact
    End Enum

    ''' <summary>
    ''' Each combination member equals the sum of its parts: PastAndCurrent 3 = Past 1 + Current 2,
    ''' and PastAndCurrentAndFuture 7 = 1 + 2 + 4.
    ''' </summary>
    Public Enum TenantStatus
        NotSet = 0
        Past = 1
        Current = 2
        PastAndCurrent = 3
        Future = 4
        PastAndFuture = 5
        CurrentAndFuture = 6
        PastAndCurrentAndFuture = 7
    End Enum

    ''' <summary>
    ''' Both (3) equals Accrual (1) plus Cash (2).
    ''' </summary>
    Public Enum Basis
        NotSet = 0
        Accrual = 1
        Cash = 2
        Both = 3
    End Enum

    ''' <summary>
    ''' Reads data from an end-point.
    ''' </summary>
    ''' <param name="RestURL">End-point to work with</param>
    ''' <param name="APIToken">Token to use for security/validation</param>
    ''' <param name="Query">Query in the form of a querystring</param>
    ''' <returns>RMAPIResponse object</returns>
    Public Function GetRentManagerData(RestURL As String, APIToken As String, Query As String) As RMAPIResponse

        Dim ResponseData As String
        Dim Response As System.Net.HttpWebResponse = Nothing
        Dim returnData As New RMAPIResponse()
        Dim pagination As LinkHeader = New LinkHeader()

        ' The query is appended as-is, so it must bring its own "?" or path text; no separator is
        ' inserted.
        Dim request As WebRequest = WebRequest.Create(RestURL & Query)

        ' NoCacheNoStore sends every call to the server and keeps responses out of the local
        ' cache.
        Dim policy As Cache.RequestCachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)

        request.Method = GetMethod
        request.ContentType = JsonHeaderValue
        ' The token is parsed on every call; a malformed token throws here, before any network
        ' traffic.
        SplitApiToken(APIToken).PopulateWebRequestHeader(request)

        request.CachePolicy = policy
        ' A WebException caused by an HTTP error status still carries the server's response, so
        ' error statuses and bodies reach the caller as data. Response stays Nothing only when no
        ' response arrived at all.
        Try
            Response = request.GetResponse
        Catch ex As WebException
            Response = ex.Response
        End Try

        If Not IsNothing(Response) Then
            ' Pagination is parsed only when x-total-results is a positive integer and a link
            ' header is present; otherwise the default LinkHeader created above is returned.
            If Response.Headers("x-total-results") IsNot Nothing Then
                Dim totalResults As String = Response.Headers("x-total-results")
                Dim total As Int32
                If Int32.TryParse(totalResults, total) AndAlso total > 0 Then
                    Dim link As String = Response.Headers("link")
                    If Not String.IsNullOrEmpty(link) Then pagination = LinkHeader.LinksFromHeader(link, total)
                End If
            End If
            Dim ResponseStream As System.IO.Stream = Response.GetResponseStream()

            Dim ResponseReader As System.IO.StreamReader = New System.IO.StreamReader(ResponseStream)

            ResponseData = ResponseReader.ReadToEnd
            ResponseStream.Close()
            ResponseReader.Close()

            returnData.ReturnData = ResponseData
            ' HttpStatus is set only in this branch; with no response it keeps RMAPIResponse's
            ' default.
            returnData.HttpStatus = Response.StatusCode
            Response.Close()
        Else
            ' With no response at all, callers get an empty body and no status.
            ResponseData = String.Empty
        End If

        returnData.ReturnData = ResponseData
        returnData.Pagination = pagination

        request = Nothing
        Return returnData

    End Function

    Public Function PostRentManagerData(RestURL As String, APIToken As String, Query As String, PostData As String) As RMAPIResponse

        Dim ResponseData As String
        Dim Response As System.Net.HttpWebResponse = Nothing
        Dim returnData As New RMAPIResponse
        Dim pagination As LinkHeader = New LinkHeader()

        Dim formData As Byte()

        Dim request As WebRequest = WebRequest.Create(RestURL & Query)

        Dim policy As Cache.RequestCachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)
        request.Method = PostMethod
        request.ContentType = JsonHeaderValue
        SplitApiToken(APIToken).PopulateWebRequestHeader(request)

        ' ContentLength is the byte count after UTF-8 encoding, which exceeds the string length
        ' whenever the body holds non-ASCII characters. It must be set before the request stream
        ' is opened.
        formData = System.Text.UTF8Encoding.UTF8.GetBytes(PostData)
        request.CachePolicy = policy
        request.ContentLength = formData.Length
        ' Writing the request stream sits outside the Try below, so a failure to connect here
        ' reaches the caller as an exception rather than as a response.
        Using requestStream As IO.Stream = request.GetRequestStream()
            requestStream.Write(formData, 0, formData.Length)
        End Using

        Try
            Response = request.GetResponse
        Catch ex As WebException
            Response = ex.Response
        End Try


        If Not IsNothing(Response) Then
            ' Same pagination parsing as the GET helper; the generic POST paging overload depends
            ' on it.
            If Response.Headers("x-total-results") IsNot Nothing Then
                Dim totalResults As String = Response.Headers("x-total-results")
                Dim total As Int32
                If Int32.TryParse(totalResults, total) AndAlso total > 0 Then
                    Dim link As String = Response.Headers("link")
                    If Not String.IsNullOrEmpty(link) Then pagination = LinkHeader.LinksFromHeader(link, total)
                End If
            End If
            Dim ResponseStream As System.IO.Stream = Response.GetResponseStream()
            Dim ResponseReader As System.IO.StreamReader = New System.IO.StreamReader(ResponseStream)

            ResponseData = ResponseReader.ReadToEnd
            returnData.HttpStatus = Response.StatusCode

            ResponseStream.Close()
            ResponseReader.Close()
        Else
            ResponseData = String.Empty

        End If

        returnData.ReturnData = ResponseData
        returnData.Pagination = pagination

        ' The response is closed only after its status and body have been read.
        If Not IsNothing(Response) Then Response.Close()
        request = Nothing
        Return returnData

    End Function

    ''' <summary>
    ''' Same request setup and error capture as the GET helper, but with no pagination parsing, so
    ''' Pagination keeps RMAPIResponse's default.
    ''' </summary>
    Public Function DeleteRentManagerData(RestURL As String, APIToken As String, Query As String) As RMAPIResponse

        Dim ResponseData As String
        Dim Response As System.Net.HttpWebResponse = Nothing
        Dim returnData As New RMAPIResponse

        Dim request As WebRequest = WebRequest.Create(RestURL & Query)

        Dim policy As Cache.RequestCachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)

        request.Method = DeleteMethod
        request.ContentType = JsonHeaderValue
        SplitApiToken(APIToken).PopulateWebRequestHeader(request)

        request.CachePolicy = policy
        Try
            Response = request.GetResponse
        Catch ex As WebException
            Response = ex.Response
        End Try

        If Not IsNothing(Response) Then
            Dim ResponseStream As System.IO.Stream = Response.GetResponseStream()

            Dim ResponseReader As System.IO.StreamReader = New System.IO.StreamReader(ResponseStream)

            ResponseData = ResponseReader.ReadToEnd

            ResponseStream.Close()
            ResponseReader.Close()


        Else
            ResponseData = String.Empty
        End If

        If Not IsNothing(Response) Then returnData.HttpStatus = Response.StatusCode
        returnData.ReturnData = ResponseData

        If Not IsNothing(Response) Then Response.Close()

        request = Nothing
        Return returnData
    End Function


    ''' <summary>
    ''' Copies a file from one URL into the API. It downloads FileURL to LocalFilePath with the
    ''' token's headers, uploads that local file as a multipart post, then deletes the local copy.
    ''' If the download fails, its HTTP status and error text are returned and nothing is uploaded.
    ''' </summary>
    Public Function PostRentManagerFile(RestURL As String, APIToken As String, Query As String, FileURL As String, LocalFilePath As String) As RMAPIResponse

        Dim returnData = New RMAPIResponse()

        Dim Response As HttpWebResponse
        Dim ResponseStream As System.IO.Stream
        Dim ResponseReader As System.IO.StreamReader
        Dim strResult As String


        Dim piQuery As String = Query
        Dim fh As FileHelper = New FileHelper()
        ' ReturnCode 0 from the download helper is the signal that the local file now exists.
        Dim result As PFDataResponse = CreateLocalFileFromRentManagerUrl(FileURL, LocalFilePath, APIToken)

        'try retrieving the document from RM
        If result.ReturnCode = 0 Then

            'if the document is successfully retrieved from RM....  upload that file to RM.

            Dim postParameters As New Dictionary(Of String, Object)()
            Dim fp As FileParameter = New FileParameter() With {
                    .File = System.IO.File.ReadAllBytes(LocalFilePath),
                    .FileName = System.IO.Path.GetFileName(LocalFilePath)
                }

            ' Two parts are sent: a Payload field whose JSON Description is the file name, and the
            ' file bytes under fileToUpload. Example: report.pdf gives Payload
            ' {"Description":"report.pdf"}.
            postParameters.Add("Payload", "{""Description"":""" & fp.FileName & """}")
            postParameters.Add("fileToUpload", fp)
            Dim strUserAgent As String = ""
            ' The multipart path takes the header name and secret separately, and it converts the
            ' text location back to an Integer for PostForm.
            Dim apiToken1 = SplitApiToken(APIToken)
            Try
                Response = MultiPartFormPost(RestURL & piQuery, strUserAgent, postParameters, apiToken1.TokenHeaderParamName, apiToken1.Token, CInt(apiToken1.LocationID))
            Catch ex As WebException
                Response = ex.Response

            End Try

            'remove the local temp document
            System.IO.File.Delete(LocalFilePath)

            ' If the upload produced no response, HttpStatus and ReturnData keep their defaults.
            If Response IsNot Nothing Then
                ResponseStream = Response.GetResponseStream()
                ResponseReader = New System.IO.StreamReader(ResponseStream)
                strResult = ResponseReader.ReadToEnd

                returnData.HttpStatus = Response.StatusCode
                returnData.ReturnData = strResult
                Response.Close()
            End If

        Else
            'error occured attempting to get the file from FileURL place in RM12.....  handle the failure
            returnData.HttpStatus = result.HttpStatus
            returnData.ReturnData = result.ErrorMessage
        End If

        Return returnData

    End Function

    ''' <summary>
    ''' Sends multipart parameters built by the caller. Each value that is a FileParameter becomes a
    ''' file part and every other value a text field. A failure while reading the body is returned
    ''' as the exception message, and closing is guarded so it cannot replace that result.
    ''' </summary>
    Public Function PostRentManagerFiles(RestURL As String, APIToken As String, Query As String, postParameters As Dictionary(Of String, Object)) As RMAPIResponse

        Dim returnData = New RMAPIResponse()

        Dim Response As HttpWebResponse

        Dim strUserAgent As String = ""

        Dim piQuery As String = Query
        Dim apiToken1 = SplitApiToken(APIToken)
        Try
            Response = MultiPartFormPost(RestURL & piQuery, strUserAgent, postParameters, apiToken1.TokenHeaderParamName, apiToken1.Token, CInt(apiToken1.LocationID))
        Catch ex As WebException
            Response = ex.Response
        End Try

        If Response IsNot Nothing Then
            Try
                ' Status is captured before the body is read, so it survives a failed read.
                returnData.HttpStatus = Response.StatusCode
                Dim ResponseReader As New System.IO.StreamReader(Response.GetResponseStream())
                Dim strResult As String = ResponseReader.ReadToEnd
                returnData.ReturnData = strResult
            Catch ex As Exception
                returnData.ReturnData = ex.Message
            Finally
                Try
                    Response.Close()
                Catch
                End Try
            End Try
        End If

        Return returnData

    End Function

    ''' <summary>
    ''' Uploads an existing local file with the same Payload and fileToUpload parts as the
    ''' downloading overload, but leaves the file in place.
    ''' </summary>
    Public Function PostRentManagerFile(RestURL As String, APIToken As String, Query As String, LocalFilePath As String) As RMAPIResponse

        Dim returnData = New RMAPIResponse()

        Dim Response As HttpWebResponse
        Dim strResult As String


        Dim piQuery As String = Query

        ' ReadAllBytes throws if the path does not exist, before any request is made.
        Dim bytes As Byte() = System.IO.File.ReadAllBytes(LocalFilePath)
        Dim postParameters As New Dictionary(Of String, Object)()
        Dim fp As FileParameter = New FileParameter() With {
                .File = bytes,
                .FileName = System.IO.Path.GetFileName(LocalFilePath)
            }
        postParameters.Add("Payload", "{""Description"":""" & fp.FileName & """}")
        postParameters.Add("fileToUpload", fp)
        Dim strUserAgent As String = ""
        Dim apiToken1 = SplitApiToken(APIToken)
        Try
            Response = MultiPartFormPost(RestURL & piQuery, strUserAgent, postParameters, apiToken1.TokenHeaderParamName, apiToken1.Token, CInt(apiToken1.LocationID))
        Catch ex As WebException
            Response = ex.Response
        End Try

        If Response IsNot Nothing Then
            strResult = New System.IO.StreamReader(Response.GetResponseStream()).ReadToEnd
            returnData.HttpStatus = Response.StatusCode
            returnData.ReturnData = strResult
            Response.Close()
        End If

        Return returnData

    End Function

    ''' <summary>
    ''' Posts the serialized user model as JSON. It returns the reply text stripped of surrounding
    ''' double quotes, or an empty string for a non-200 status, a missing response or a blank body.
    ''' No API token header is sent for this call.
    ''' </summary>
    Public Function AuthorizeUser(RestURL As String, uam As RentManagerUserAuthorizationModel) As String
        Dim returnPassword As String = String.Empty
        Dim strResult As String
        Dim ResponseStream As System.IO.Stream
        Dim ResponseReader As System.IO.StreamReader
        Dim Response As System.Net.HttpWebResponse = Nothing
        Dim anotherPublicRM12Url As Uri = New Uri(RestURL)
        ' The relative path starts with "/", so it replaces the whole path of RestURL: a base
        ' whose path is /api/v2 ends up with path /Authentication/AuthorizeUser on the same host.
        Dim authorizationUrl As Uri = New Uri(anotherPublicRM12Url, AuthenticationRequestUri)
        Dim request As HttpWebRequest = WebRequest.Create(authorizationUrl)

        Dim policy As Cache.RequestCachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)

        request.Method = PostMethod
        request.ContentType = JsonHeaderValue
        request.Accept = JsonHeaderValue
        request.CachePolicy = policy

        Dim userAuthInfoJson As String = JsonConvert.SerializeObject(uam)
        Dim formData As Byte() = System.Text.UTF8Encoding.UTF8.GetBytes(userAuthInfoJson)
        request.ContentLength = formData.Length
        Dim strm As System.IO.Stream = request.GetRequestStream()
        strm.Write(formData, 0, formData.Length)
        strm.Close()

        Try
            Response = request.GetResponse
        Catch ex As WebException
            Response = ex.Response
        End Try

        If Not IsNothing(Response) AndAlso Response.StatusCode = HttpStatusCode.OK Then
            ResponseStream = Response.GetResponseStream()

            ResponseReader = New System.IO.StreamReader(ResponseStream)

            strResult = ResponseReader.ReadToEnd
            ResponseStream.Close()
            ResponseReader.Close()

            If Not String.IsNullOrWhiteSpace(strResult) Then
                ' Trim removes leading and trailing double-quote characters, so a body of "abc"
                ' with quotes becomes abc.
                returnPassword = strResult.Trim(""""c)
            End If

            Response.Close()
        ElseIf Not IsNothing(Response) Then
            Response.Close()
        End If
        Return returnPassword
    End Function

    ''' <summary>
    ''' Creates a fresh boundary for each request, serializes the parameters with it, and hands the
    ''' bytes and the matching Content-Type to PostForm. The body and the header must use the same
    ''' boundary string.
    ''' </summary>
    Private Function MultiPartFormPost(postUrl As String, userAgent As String, postParameters As Dictionary(Of String, Object), headerkey As String, headervalue As String, locationID As Integer) As HttpWebResponse

        ' Format N prints the GUID as 32 hex digits without dashes, after a prefix of ten dashes.
        Dim formDataBoundary As String = String.Format("----------{0:N}", Guid.NewGuid())
        Dim contentType As String = "multipart/form-data; boundary=" + formDataBoundary

        Dim formData As Byte() = GetMultipartFormData(postParameters, formDataBoundary)

        Return PostForm(postUrl, userAgent, contentType, formData, headerkey, headervalue, locationID)
    End Function

    ''' <summary>
    ''' Sends a prepared body with the token header and, for non-negative location ids, the location
    ''' header. It does not catch WebException; each caller catches it and takes ex.Response.
    ''' </summary>
    Private Function PostForm(postUrl As String, userAgent As String, contentType As String, formData As Byte(), headerkey As String, headervalue As String, locationID As Integer) As HttpWebResponse

        Dim request As HttpWebRequest = TryCast(WebRequest.Create(postUrl), HttpWebRequest)

        If request Is Nothing Then
            Throw New NullReferenceException("request is not a http request")
        End If

        ' Set up the request properties.
        request.Method = PostMethod
        request.ContentType = contentType
        request.UserAgent = userAgent
        request.CookieContainer = New CookieContainer()
        ' Set from the finished byte array before the request stream opens, so the declared length
        ' matches exactly what is written.
        request.ContentLength = formData.Length

        request.Headers.Add(headerkey, headervalue)

        ' The explicit-null location -2 fails this test, so token-only posts send no location
        ' header.
        If locationID >= 0 Then
            request.Headers.Add(LocationHeaderKey, locationID.ToString)
        End If

        ' Send the form data to the request.
        Using requestStream As IO.Stream = request.GetRequestStream()
            requestStream.Write(formData, 0, formData.Length)
            requestStream.Close()
        End Using

        ' TryCast yields Nothing if the response is not an HTTP response.
        Return TryCast(request.GetResponse(), HttpWebResponse)
    End Function

    ''' <summary>
    ''' Builds the multipart body in memory. For Payload followed by a file, the bytes read: --B
    ''' CRLF, the Payload disposition line, a blank line, the JSON, CRLF, then --B CRLF, the file's
    ''' disposition and Content-Type lines, a blank line, the raw file bytes, and finally CRLF --B--
    ''' CRLF. Parts follow the dictionary's enumeration order.
    ''' </summary>
    Private Shared Function GetMultipartFormData(postParameters As Dictionary(Of String, Object), boundary As String) As Byte()
        Dim formDataStream As IO.Stream = New IO.MemoryStream()
        Dim needsClrf As Boolean = False

        For Each param In postParameters
            ' Add a CRLF between parameters so that multiple parameters can be added.
            ' Skip it on the first parameter, add it to subsequent parameters.
            If needsClrf Then
                formDataStream.Write(encoding.GetBytes(vbCrLf), 0, encoding.GetByteCount(vbCrLf))
            End If

            needsClrf = True

            ' File parts are picked out by type. Any other value goes through string
            ' interpolation, so it is sent as its ToString text.
            Dim fileToUpload As FileParameter = TryCast(param.Value, FileParameter)

            If fileToUpload IsNot Nothing Then
                ' Add just the first part of this param, since we will write the file data directly to the Stream
                Dim header As String = $"--{boundary}{vbCrLf}Content-Disposition: form-data; name=""{param.Key}""; filename=""{If(fileToUpload.FileName, param.Key)}""{vbCrLf}Content-Type: {If(fileToUpload.ContentType, "application/octet-stream")}{vbCrLf}{vbCrLf}"
                formDataStream.Write(encoding.GetBytes(header), 0, encoding.GetByteCount(header))

                ' Write the file data directly to the Stream, rather than serializing it to a string.
                formDataStream.Write(fileToUpload.File, 0, fileToUpload.File.Length)
            Else
                Dim postData As String = $"--{boundary}{vbCrLf}Content-Disposition: form-data; name=""{param.Key}""{vbCrLf}{vbCrLf}{param.Value}"
                formDataStream.Write(encoding.GetBytes(postData), 0, encoding.GetByteCount(postData))
            End If
        Next

        ' Add the end of the request.  Start with a newline
        Dim footer As String = vbCrLf & "--" & boundary & "--" & vbCrLf
        formDataStream.Write(encoding.GetBytes(footer), 0, encoding.GetByteCount(footer))

        ' Dump the Stream into a byte[]
        formDataStream.Position = 0
        ' The upper bound is Length - 1 because VB array bounds are inclusive, so the array holds
        ' exactly the stream's bytes.
        Dim formData As Byte() = New Byte(formDataStream.Length - 1) {}
        formDataStream.Read(formData, 0, formData.Length)
        formDataStream.Close()

        Return formData
    End Function

    ''' <summary>
    ''' Posts URL-encoded form data to an end-point.
    ''' </summary>
    ''' <param name="APIToken">Requires a proper API Token setup with either EntityType.EntityTypeProperty or EntityType.EntityTypeVendor of the associated Entity  in LocationID.</param>
    Public Function PostRentManagerFormData(RestURL As String, APIToken As String, Query As String, PostDataAsParameters As NameValueCollection) As RMAPIResponse

        Dim ResponseData As String
        Dim Response As System.Net.HttpWebResponse = Nothing
        Dim returnData As New RMAPIResponse

        ' Unlike the other request helpers, this one sets no cache policy and no ContentLength.
        Dim request As System.Net.HttpWebRequest = WebRequest.Create(RestURL & Query)
        Dim postData As New Text.StringBuilder()


        For Each Key As String In PostDataAsParameters.Keys
            ' Each pair is URL-encoded and followed by &. For keys a = "1 2" and b = "x&y", the
            ' buffer becomes a=1+2&b=x%26y& before the trailing & is removed below.
            postData.AppendFormat("{0}={1}&", WebUtility.UrlEncode(Key), WebUtility.UrlEncode(PostDataAsParameters(Key)))
        Next

        request.Method = PostMethod
        request.ContentType = "application/x-www-form-urlencoded"

        Call SplitApiToken(APIToken).PopulateWebRequestHeader(request)


        ' An empty collection sends no body at all. Otherwise the last character, which is always
        ' the trailing &, is dropped.
        If postData.Length > 0 Then
            postData.Length = postData.Length - 1
            ' The writer encodes with its default UTF-8, and disposing it at End Using completes
            ' the body before GetResponse is called.
            Using writer As IO.StreamWriter = New IO.StreamWriter(request.GetRequestStream())
                writer.Write(postData.ToString())
            End Using
        End If

        Try
            Response = request.GetResponse
        Catch ex As WebException
            Response = ex.Response
        End Try

        If Not IsNothing(Response) Then
            Dim ResponseStream As System.IO.Stream = Response.GetResponseStream()
            Dim ResponseReader As System.IO.StreamReader = New System.IO.StreamReader(ResponseStream)

            ResponseData = ResponseReader.ReadToEnd

            ResponseStream.Close()
            ResponseReader.Close()
        Else

            ResponseData = String.Empty
        End If

        If Not IsNothing(Response) Then returnData.HttpStatus = Response.StatusCode
        returnData.ReturnData = ResponseData

        If Not IsNothing(Response) Then Response.Close()
        request = Nothing
        Return returnData

    End Function

    Public Enum RentManagerEnumerations
        eProspectStatus
        eOwnerProspectStatus
        eHistoryType
    End Enum


    ''' <summary>
    ''' Fetches the values of one named enumeration; the enum member's own name becomes the query
    ''' value, so eHistoryType gives ?name=eHistoryType. The response goes to ProcessRMAPIError with
    ''' False, whereas the paging methods pass True.
    ''' </summary>
    Public Function GetEnumerationValues(RestURL As String, APIToken As String, RentManagerEnumeration As RentManagerEnumerations) As PFDataResponse
        Dim returnData As New PFDataResponse
        Dim dt As New DataTable
        Dim Query = "/APIInformation/EnumerationValues?name=" + RentManagerEnumeration.ToString

        Dim rmResponse As RMAPIResponse = GetRentManagerData(RestURL, APIToken, Query)

        returnData.ProcessRMAPIError(rmResponse, False)

        Return returnData

    End Function

    ''' <summary>
    ''' Collects every page of a list endpoint. QueryBaseNoPagingParams must already hold a query
    ''' string, because paging parameters are appended with "&amp;". Example: "/Things?x=1" is
    ''' requested as "/Things?x=1&amp;pagesize=5000&amp;pagenumber=1", then with pagenumber=2, and
    ''' so on.
    ''' </summary>
    Public Function GetRentManagerData(Of T)(RestURL As String, APIToken As String, QueryBaseNoPagingParams As String) As PFDataResponse(Of T)
        Dim rmResponse As RMAPIResponse
        Dim pageNumber As Integer = 1
        Dim returnData As New PFDataResponse(Of T)
        Dim values As New List(Of T)
        Dim pagedQuery As String
        Dim queryBase As String = QueryBaseNoPagingParams & String.Format("&pagesize={0}", PageSize)

        ' Another page is requested only when the last call succeeded, a next link was parsed and
        ' the reported total exceeds one page. With 4000 total records the loop stops after page 1
        ' whatever the links say; with 12000, pages 2 and 3 follow for as long as a next link
        ' keeps arriving.
        Do
            pagedQuery = queryBase & String.Format("&pagenumber={0}", pageNumber)
            rmResponse = GetRentManagerData(RestURL, APIToken, pagedQuery)
            ' The loop reads ReturnCode and ReturnDataAsJSON on returnData after ProcessRMAPIError
            ' has handled the raw response. A non-zero code ends the loop but keeps the values
            ' gathered so far.
            returnData.ProcessRMAPIError(rmResponse, True)
            Dim settings As New JsonSerializerSettings() With {.NullValueHandling = NullValueHandling.Ignore}
            If returnData.ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(returnData.ReturnDataAsJSON) Then
                ' Each page is deserialized as a JSON array of T; null values in the JSON are
                ' ignored, so those properties keep their defaults in T.
                values.AddRange(JsonConvert.DeserializeObject(Of List(Of T))(returnData.ReturnDataAsJSON, settings))
                pageNumber += 1
            End If
        Loop While returnData.ReturnCode = 0 AndAlso (rmResponse.Pagination.NextLink IsNot Nothing AndAlso rmResponse.Pagination.TotalRecords > PageSize)

        ' An empty result is reported as Nothing rather than an empty list, so callers must test
        ' for Nothing.
        If values.Count <> 0 Then
            returnData.ValueList = values
        Else
            returnData.ValueList = Nothing
        End If

        Return returnData
    End Function

    ''' <summary>
    ''' Same paging loop for endpoints whose page body is a single JSON object. No pagesize is
    ''' added, only pagenumber, and each page becomes one element of ValueList.
    ''' </summary>
    Public Function GetRentManagerDataObject(Of T)(RestURL As String, APIToken As String, QueryBaseNoPagingParams As String) As PFDataResponse(Of T)
        Dim rmResponse As RMAPIResponse
        Dim pageNumber As Integer = 1
        Dim returnData As New PFDataResponse(Of T)
        Dim values As New List(Of T)
        Dim pagedQuery As String
        Dim queryBase As String = QueryBaseNoPagingParams

        Do
            pagedQuery = queryBase & String.Format("&pagenumber={0}", pageNumber)
            rmResponse = GetRentManagerData(RestURL, APIToken, pagedQuery)
            returnData.ProcessRMAPIError(rmResponse, True)
            Dim settings As New JsonSerializerSettings() With {.NullValueHandling = NullValueHandling.Ignore}
            If returnData.ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(returnData.ReturnDataAsJSON) Then
                ' One T per page: a three-page response yields a list of three objects.
                Dim pageValues As New List(Of T) From {JsonConvert.DeserializeObject(Of T)(returnData.ReturnDataAsJSON, settings)}
                values.AddRange(pageValues)
                pageNumber += 1
            End If
        Loop While returnData.ReturnCode = 0 AndAlso (rmResponse.Pagination.NextLink IsNot Nothing AndAlso rmResponse.Pagination.TotalRecords > PageSize)

        If values.Count <> 0 Then
            returnData.ValueList = values
        Else
            returnData.ValueList = Nothing
        End If

        Return returnData
    End Function

    ''' <summary>
    ''' Paging over a POST endpoint whose options travel in the body. The caller's GetOptions object
    ''' is changed: PageSize is forced to 5000, and PageNumber is left at the last page requested.
    ''' </summary>
    Public Function PostRentManagerData(Of T)(RestURL As String, APIToken As String, RMQuery As String, GetOptions As GetOptionsModel) As PFDataResponse(Of T)
        Dim rmResponse As RMAPIResponse
        Dim pageNumber As Integer = 1
        Dim returnData As New PFDataResponse(Of T)
        Dim values As New List(Of T)

        GetOptions.PageSize = PageSize
        Dim settings As New JsonSerializerSettings() With {.NullValueHandling = NullValueHandling.Ignore}

        ' Stop rules match the GET paging overload: success, a next link, and a total larger than
        ' one page.
        Do
            GetOptions.PageNumber = pageNumber
            ' Re-serialized on each pass so the body carries the current PageNumber.
            Dim postBody As String = JsonConvert.SerializeObject(GetOptions)
            rmResponse = PostRentManagerData(RestURL, APIToken, RMQuery, postBody)
            returnData.ProcessRMAPIError(rmResponse, True)
            If returnData.ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(returnData.ReturnDataAsJSON) Then
                ' Deserialized as IList(Of T), which Json.NET fills with a List(Of T), and then
                ' appended to values.
                values.AddRange(JsonConvert.DeserializeObject(Of IList(Of T))(returnData.ReturnDataAsJSON, settings))
                pageNumber += 1
            End If
        Loop While returnData.ReturnCode = 0 AndAlso (rmResponse.Pagination.NextLink IsNot Nothing AndAlso rmResponse.Pagination.TotalRecords > PageSize)

        If values.Count <> 0 Then
            returnData.ValueList = values
        Else
            returnData.ValueList = Nothing
        End If

        Return returnData
    End Function

    ''' <summary>
    ''' Downloads a URL into the caller's stream using the token's headers. After CopyTo the
    ''' stream's Position sits at its end, so callers must reset it before reading. Only
    ''' WebException is caught; a malformed token throws an ordinary Exception that passes through.
    ''' </summary>
    Public Function GetRentManagerFileAsMemoryStream(FileURL As String, APIToken As String, ByRef outMemStream As IO.MemoryStream) As PFDataResponse
        Dim returnData As New PFDataResponse

        Try
            Using client As New WebClient()
                Dim token As SplitToken = SplitApiToken(APIToken)
                token.PopulateWebClientHeader(client)
                Using downloadStream As IO.Stream = client.OpenRead(FileURL)
                    downloadStream.CopyTo(outMemStream)
                End Using
            End Using
            returnData.ReturnCode = 0
        Catch ex As WebException
            ' HResult becomes ReturnCode, so any failure is non-zero while success is exactly 0.
            returnData.ReturnCode = ex.HResult
            returnData.ErrorMessage = ex.Message
            Dim errorResponse As HttpWebResponse = ex.Response
            If errorResponse IsNot Nothing Then
                returnData.HttpStatus = errorResponse.StatusCode
                errorResponse.Close()
            End If
        End Try

        Return returnData
    End Function

    ''' <summary>
    ''' Downloads FileURL to LocalFilePath and returns ReturnCode 0 on success. On a WebException it
    ''' records HResult, the status and the server's error body, then logs whether the target
    ''' directory exists and is writable. A supplied OuterWebClient is disposed by the Using block
    ''' as well.
    ''' </summary>
    Public Function CreateLocalFileFromRentManagerUrl(FileURL As String, LocalFilePath As String, APIToken As String, Optional ByRef OuterWebClient As WebClient = Nothing, Optional logger As ILogger = Nothing) As PFDataResponse
        ' NullLogger lets every logging call below run unconditionally when no logger is passed.
        logger = If(logger, NullLogger.Instance)
        Dim returnData As New PFDataResponse

        Using client As WebClient = If(OuterWebClient, New WebClient())
            Try
                Dim token As SplitToken = SplitApiToken(APIToken)
                ' The header is added only if the client lacks it, so a client that already
                ' carries the token does not get it twice.
                If client IsNot Nothing AndAlso Not client.Headers.AllKeys.Contains(token.TokenHeaderParamName) Then
                    token.PopulateWebClientHeader(client)
                End If
                ' DownloadFile overwrites any existing file at LocalFilePath.
                client.DownloadFile(FileURL, LocalFilePath)
                returnData.ReturnCode = 0
            Catch ex As WebException
                logger.LogError(ex, "Z) WebException occurred trying to fetch file in CreateLocalFileFromRentManagerUrl.")
                logger.LogInformation($"Z) FileURL: {FileURL}")
                logger.LogInformation($"Z) LocalFilePath: {LocalFilePath}")
                logger.LogInformation($"Z) APIToken has no value?: {String.IsNullOrEmpty(APIToken)}")
                returnData.ReturnCode = ex.HResult
                returnData.ErrorMessage = ex.Message
                Dim errorResponse As HttpWebResponse = ex.Response
                If errorResponse IsNot Nothing Then
                    returnData.HttpStatus = errorResponse.StatusCode
                    Dim errorBody As String
                    Using errorReader As New IO.StreamReader(errorResponse.GetResponseStream())
                        errorBody = errorReader.ReadToEnd()
                    End Using
                    ' The response body replaces ex.Message, so callers see the server's own error
                    ' text.
                    returnData.ErrorMessage = errorBody
                    errorResponse.Close()
                End If

                ' Diagnostics only: it writes and then deletes a GUID-named file in the target
                ' folder to log whether that folder is writable. Every failure here is logged and
                ' swallowed, so returnData is unaffected.
                Try
                    Dim outDirectory As String = IO.Path.GetDirectoryName(LocalFilePath)
                    logger.LogInformation($"Z) Out Directory: @[{outDirectory}].")
                    logger.LogInformation($"Z) Path Exists?: {IO.Directory.Exists(outDirectory)}.")
                    Dim testFileName As String = Guid.NewGuid().ToString()
                    Dim testFilePath As String = IO.Path.Combine(outDirectory, testFileName)
                    Try
                        IO.File.WriteAllText(testFilePath, DateTime.UtcNow.ToLongDateString())
                        logger.LogInformation("Writing file to Out Directory test: Passed")
                    Catch writeEx As Exception
                        logger.LogInformation("Writing file to Out Directory test: Failed")
                        logger.LogError(writeEx, "Z) Exception occurred attempting to write a temp file in Out Directory.")
                    Finally
                        Try
                            IO.File.Delete(testFilePath)
                        Catch deleteEx As Exception
                            logger.LogError(deleteEx, "Z) Exception deleting temp file created in Out Directory.")
                        End Try
                    End Try
                Catch pathEx As Exception
                    logger.LogError(pathEx, "Z) Exception testing paths in CreateLocalFileFromRentManagerUrl.")
                End Try
            End Try
        End Using

        Return returnData
    End Function

    ''' <summary>
    ''' Async counterpart of AuthorizeUser. The same relative path resolves against BaseAddress, the
    ''' model is posted as JSON, and a success status returns the body without surrounding quotes.
    ''' Any 2xx status counts as success, any other status returns an empty string, and transport
    ''' failures propagate as exceptions.
    ''' </summary>
    Public Async Function AuthorizeUserAsync(RestURL As String, uam As RentManagerUserAuthorizationModel) As Task(Of String)
        Dim result As String
        Using client As New HttpClient() With {.BaseAddress = New Uri(RestURL)}
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue(JsonHeaderValue))

            Using response As HttpResponseMessage = Await client.PostAsJsonAsync(AuthenticationRequestUri, uam)
                If response.IsSuccessStatusCode Then
                    result = response.Content.ReadAsStringAsync().Result.Trim(""""c)
                Else
                    result = String.Empty
                End If
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Marks a multipart value as a file part. GetMultipartFormData uses the parameter key when
    ''' FileName is Nothing and application/octet-stream when ContentType is Nothing.
    ''' </summary>
    Public Class FileParameter
        Public Property File As Byte()
        Public Property FileName As String
        Public Property ContentType As String
    End Class

    ''' <summary>
    ''' Serialized with Json.NET as the POST body by the generic POST paging overload, which
    ''' overwrites PageNumber and PageSize on each pass.
    ''' </summary>
    Public Class GetOptionsModel

        Public Property Embeds As String
        Public Property Fields As String
        Public Property OrderingOptions As String
        Public Property FilterExpression As String
        Public Property [Filters] As String
        Public Property PageNumber As Integer
        Public Property PageSize As Integer

    End Class

End Class
