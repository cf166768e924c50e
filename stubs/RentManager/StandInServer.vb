' Stand-in for the Rent Manager REST service, written from the program's callers.
' StandInServer: the HttpListener on 127.0.0.1, the routes, the token checks and the answers.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class StandInServer
    Implements IDisposable

    ''' <summary>Who a token stands for: a user (0 for the partner token) at one location.</summary>
    Private Class Session
        Public UserID As Integer
        Public LocationID As Integer
        Public IsPartner As Boolean
    End Class

    Private Class Reply
        Public Status As Integer = 200
        Public ContentType As String = "application/json; charset=utf-8"
        Public Body As Byte() = {}
        Public ReadOnly Headers As New NameValueCollection
    End Class

    Private Shared ReadOnly WriteSettings As New JsonSerializerSettings With {
        .DateFormatString = "yyyy'-'MM'-'dd'T'HH':'mm':'ss", .Formatting = Formatting.None}

    Private ReadOnly _outbox As String
    Private ReadOnly _lock As New Object
    Private ReadOnly _tokens As New Dictionary(Of String, Session)
    Private ReadOnly _store As DataStore
    Private ReadOnly _query As Query
    Private _listener As HttpListener
    Private _thread As Thread
    Private _emailCount As Integer

    ''' <summary>The port served on, known after Start.</summary>
    Public ReadOnly Property Port As Integer
    ''' <summary>"http://127.0.0.1:PORT", known after Start.</summary>
    Public ReadOnly Property BaseUrl As String
    ''' <summary>When set, one line per request is written to it.</summary>
    Public Property Log As TextWriter

    ''' <summary>The records in memory (read them only while no request is being served).</summary>
    Public ReadOnly Property Data As DataStore
        Get
            Return _store
        End Get
    End Property

    Sub New(dataFile As String, outboxFolder As String)
        _outbox = outboxFolder
        _store = New DataStore(dataFile)
        _query = New Query(_store)
    End Sub

    ''' <summary>Serves on a background thread; port 0 picks a free loopback port.</summary>
    Sub Start(Optional port As Integer = 0)
        If port <= 0 Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        _Port = port
        _BaseUrl = $"http://127.0.0.1:{port}"
        SyncLock _lock
            _store.BaseUrl = _BaseUrl
            _store.Derive()
        End SyncLock
        Directory.CreateDirectory(_outbox)
        _emailCount = Directory.GetFiles(_outbox, "email-*.json").Length
        _listener = New HttpListener
        _listener.Prefixes.Add(_BaseUrl & "/")
        _listener.Start()
        _thread = New Thread(AddressOf Listen) With {.IsBackground = True, .Name = "RentManager stand-in"}
        _thread.Start()
    End Sub

    Sub [Stop]()
        If _listener Is Nothing Then Return
        Try
            _listener.Stop()
            _listener.Close()
        Catch ex As ObjectDisposedException
        End Try
        _listener = Nothing
        _thread?.Join(2000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    Private Sub Listen()
        Dim listener = _listener
        Do While listener IsNot Nothing AndAlso listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            ThreadPool.QueueUserWorkItem(Sub(state) Handle(context))
        Loop
    End Sub

    Private Sub Handle(context As HttpListenerContext)
        Dim request = context.Request
        Dim reply As Reply
        Try
            Dim body As Byte()
            Using buffer As New MemoryStream
                request.InputStream.CopyTo(buffer)
                body = buffer.ToArray()
            End Using
            SyncLock _lock
                reply = Dispatch(request, body)
            End SyncLock
        Catch ex As ApiException
            reply = ErrorReply(ex.Status, ex.Message)
        Catch ex As Exception
            reply = ErrorReply(500, $"{ex.GetType().Name}: {ex.Message}")
        End Try
        Try
            Dim response = context.Response
            response.StatusCode = reply.Status
            For Each name As String In reply.Headers
                response.Headers.Add(name, reply.Headers(name))
            Next
            If reply.Status <> 204 Then
                response.ContentType = reply.ContentType
                response.ContentLength64 = reply.Body.Length
                response.OutputStream.Write(reply.Body, 0, reply.Body.Length)
            End If
            response.Close()
        Catch ex As Exception
            ' The client went away; nothing to answer.
        End Try
        Dim log = Me.Log
        If log IsNot Nothing Then
            SyncLock log
                log.WriteLine($"{Date.Now:HH:mm:ss} {request.HttpMethod} {request.RawUrl} -> {reply.Status}")
                log.Flush()
            End SyncLock
        End If
    End Sub

#Region "Routing"
    Private Function Dispatch(request As HttpListenerRequest, body As Byte()) As Reply
        Dim raw = request.RawUrl
        Dim mark = raw.IndexOf("?"c)
        Dim query = HttpUtility.ParseQueryString(If(mark >= 0, raw.Substring(mark + 1), ""))
        Dim segments = If(mark >= 0, raw.Substring(0, mark), raw).Split("/"c).Where(Function(s) s <> "").Select(AddressOf Uri.UnescapeDataString).ToArray()
        Dim path = String.Join("/", segments)
        Dim method = request.HttpMethod.ToUpperInvariant()
        Dim text = Encoding.UTF8.GetString(body)

        ' Served without a token.
        If method = "POST" AndAlso Same(path, "Authentication/AuthorizeUser") Then Return AuthorizeUser(text)
        If method = "GET" AndAlso segments.Length = 3 AndAlso Same(segments(0), "Files") AndAlso Same(segments(2), "Download") Then Return Download(segments(1))

        Dim session = Authenticate(request)

        If method = "GET" AndAlso Same(path, "Current/Location") Then Return One(_store.Resource("Locations"), session.LocationID, query)
        If method = "GET" AndAlso Same(path, "Current/User") Then
            If session.IsPartner Then Throw New ApiException(404, "The partner token has no current user.")
            Return One(_store.Resource("Users"), session.UserID, query)
        End If
        If method = "GET" AndAlso Same(path, "Users/UserDefinedFields") Then
            Return List(_store.Resource("UserDefinedFields"), OptionsFromQuery(query), PageLink(path, query),
                        Function(r) String.Equals(CStr(r("ParentType")), "User", StringComparison.OrdinalIgnoreCase))
        End If
        If method = "POST" AndAlso Same(path, "Emails/SendEmail") Then Return SendEmail(text, session)
        If method = "POST" AndAlso segments.Length = 3 AndAlso Same(segments(0), "Tenants") AndAlso Same(segments(2), "HistoryNotes") Then
            Return AddTenantNote(segments(1), text, session)
        End If
        If method = "POST" AndAlso segments.Length = 3 AndAlso Same(segments(0), "HistoryNotes") AndAlso Same(segments(2), "UploadAttachment") Then
            Return Upload(segments(1), request.ContentType, body)
        End If

        ' The resources of the data file: /X, /X/Search, /X/{id}.
        Dim res As Resource = Nothing, rest As String() = Nothing
        For n = Math.Min(2, segments.Length) To 1 Step -1
            res = _store.Resource(String.Join("/", segments.Take(n)))
            If res IsNot Nothing Then
                rest = segments.Skip(n).ToArray()
                path = String.Join("/", segments.Take(n))
                Exit For
            End If
        Next
        If res Is Nothing Then Throw New ApiException(404, $"There is no resource at /{String.Join("/", segments)}.")
        Dim id As Integer
        If rest.Length = 0 Then
            If method = "GET" Then Return List(res, OptionsFromQuery(query), PageLink(path, query))
            If method = "POST" Then Return Save(res, text, query)
        ElseIf rest.Length = 1 AndAlso Same(rest(0), "Search") Then
            If method = "GET" Then Return List(res, OptionsFromQuery(query), PageLink(path & "/Search", query))
            If method = "POST" Then
                Dim options = OptionsFromBody(text, query)
                Return List(res, options, Function(page) $"{BaseUrl}/{path}/Search?pagesize={options.PageSize}&pagenumber={page}")
            End If
        ElseIf rest.Length = 1 AndAlso Integer.TryParse(rest(0), id) Then
            If method = "GET" Then Return One(res, id, query)
            If method = "DELETE" Then Return Delete(res, id)
        Else
            Throw New ApiException(404, $"There is no resource at /{String.Join("/", segments)}.")
        End If
        Throw New ApiException(405, $"{method} is not served at /{String.Join("/", segments)}.")
    End Function

    Private Shared Function Same(a As String, b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function Authenticate(request As HttpListenerRequest) As Session
        Dim apiToken = request.Headers("X-RM12Api-ApiToken")
        If Not String.IsNullOrEmpty(apiToken) Then
            Dim session As Session = Nothing
            If _tokens.TryGetValue(apiToken, session) Then Return session
            Throw New ApiException(401, "The API token is not valid.")
        End If
        Dim partnerToken = request.Headers("X-RM12Api-PartnerToken")
        If Not String.IsNullOrEmpty(partnerToken) Then
            If partnerToken <> _store.PartnerToken Then Throw New ApiException(401, "The partner token is not valid.")
            Dim location As Integer
            If Not Integer.TryParse(request.Headers("X-RM12Api-LocationID"), location) OrElse _store.Resource("Locations").Find(location) Is Nothing Then
                Throw New ApiException(401, "A partner token needs a valid X-RM12Api-LocationID header.")
            End If
            Return New Session With {.LocationID = location, .IsPartner = True}
        End If
        Throw New ApiException(401, "No API token was given.")
    End Function
#End Region

#Region "Lists and records"
    Private Shared Function First(query As NameValueCollection, key As String) As String
        Dim values = query.GetValues(key)
        Return If(values Is Nothing OrElse values.Length = 0, Nothing, values(0))
    End Function

    Private Shared Function Number(text As String, name As String) As Integer
        If String.IsNullOrWhiteSpace(text) Then Return 0
        Dim n As Integer
        If Not Integer.TryParse(text, n) Then Throw New ApiException(400, $"{name} must be a whole number, not '{text}'.")
        Return n
    End Function

    Private Shared Function OptionsFromQuery(query As NameValueCollection) As ListOptions
        Return New ListOptions With {
            .Filters = First(query, "filters"), .FilterExpression = First(query, "filterExpression"),
            .Fields = First(query, "fields"), .Embeds = First(query, "embeds"), .OrderingOptions = First(query, "orderingOptions"),
            .PageSize = Number(First(query, "pagesize"), "pagesize"), .PageNumber = Number(First(query, "pagenumber"), "pagenumber")}
    End Function

    ''' <summary>The GetOptionsModel body of a POST search; a value missing there comes from the query string.</summary>
    Private Shared Function OptionsFromBody(text As String, query As NameValueCollection) As ListOptions
        Dim options = OptionsFromQuery(query)
        If String.IsNullOrWhiteSpace(text) Then Return options
        Dim body = TryCast(DataStore.ParseJson(text), JObject)
        If body Is Nothing Then Throw New ApiException(400, "A search body must be a JSON object.")
        Dim read = Function(name As String, current As String) As String
                       Dim value = CStr(body.GetValue(name, StringComparison.OrdinalIgnoreCase))
                       Return If(String.IsNullOrEmpty(value), current, value)
                   End Function
        options.Embeds = read("Embeds", options.Embeds)
        options.Fields = read("Fields", options.Fields)
        options.OrderingOptions = read("OrderingOptions", options.OrderingOptions)
        options.FilterExpression = read("FilterExpression", options.FilterExpression)
        options.Filters = read("Filters", options.Filters)
        Dim size = Number(read("PageSize", Nothing), "PageSize"), page = Number(read("PageNumber", Nothing), "PageNumber")
        If size <> 0 Then options.PageSize = size
        If page <> 0 Then options.PageNumber = page
        Return options
    End Function

    ''' <summary>The address of another page of a GET list: the same query with another pagenumber.</summary>
    Private Function PageLink(path As String, query As NameValueCollection) As Func(Of Integer, String)
        Return Function(page)
                   Dim parts As New List(Of String)
                   For Each key As String In query.AllKeys
                       If key Is Nothing OrElse Same(key, "pagenumber") Then Continue For
                       parts.Add(Uri.EscapeDataString(key) & "=" & Uri.EscapeDataString(First(query, key)))
                   Next
                   parts.Add("pagenumber=" & page)
                   Return $"{BaseUrl}/{path}?{String.Join("&", parts)}"
               End Function
    End Function

    ''' <summary>
    ''' Filters, orders and pages a resource. Answers the total in x-total-results and, while
    ''' more pages follow, a Link header with rel="next".
    ''' </summary>
    Private Function List(res As Resource, options As ListOptions, nextPage As Func(Of Integer, String), Optional only As Func(Of JObject, Boolean) = Nothing) As Reply
        Dim filters = _query.ParseFilter(options.Filters, res)
        Dim expression = _query.ParseFilter(options.FilterExpression, res)
        Dim fields = _query.ParseFields(options.Fields, res)
        Dim embeds = _query.ParseEmbeds(options.Embeds, res)
        Dim rows = _query.Order(res, res.Rows.Where(Function(r) (only Is Nothing OrElse only(r)) AndAlso filters(r) AndAlso expression(r)), options.OrderingOptions)
        Dim total = rows.Count
        Dim reply As New Reply
        If options.PageSize > 0 Then
            Dim page = Math.Max(options.PageNumber, 1)
            Dim skip = CLng(page - 1) * options.PageSize
            If skip + options.PageSize < total Then reply.Headers("Link") = $"<{nextPage(page + 1)}>; rel=""next"""
            rows = If(skip >= total, New List(Of JObject), rows.Skip(CInt(skip)).Take(options.PageSize).ToList())
        End If
        reply.Headers("x-total-results") = total.ToString()
        reply.Body = ToJson(New JArray(rows.Select(Function(r) _query.Project(res, r, fields, embeds))))
        Return reply
    End Function

    Private Function One(res As Resource, id As Integer, query As NameValueCollection) As Reply
        Dim row = res.Find(id)
        If row Is Nothing Then Throw New ApiException(404, $"{res.Name} record {id} was not found.")
        Dim fields = _query.ParseFields(First(query, "fields"), res)
        Dim embeds = _query.ParseEmbeds(First(query, "embeds"), res)
        Return JsonReply(_query.Project(res, row, fields, embeds))
    End Function

    ''' <summary>
    ''' POST /X with an array of records (a single object is taken as an array of one). "fields="
    ''' limits what an update changes; SaveOptions are accepted and have no effect here.
    ''' </summary>
    Private Function Save(res As Resource, text As String, query As NameValueCollection) As Reply
        Dim token = DataStore.ParseJson(text)
        Dim items = If(TypeOf token Is JArray, CType(token, JArray), If(TypeOf token Is JObject, New JArray(token), Nothing))
        If items Is Nothing Then Throw New ApiException(400, $"The body must be a JSON array of {res.Name} records.")
        Dim onlyFields As HashSet(Of String) = Nothing
        Dim fieldList = First(query, "fields")
        If Not String.IsNullOrWhiteSpace(fieldList) Then
            onlyFields = New HashSet(Of String)
            For Each name In fieldList.Split(","c).Select(Function(s) s.Trim()).Where(Function(s) s <> "")
                Dim field = res.FieldName(name)
                If field Is Nothing Then Throw New ApiException(400, $"{res.Name} has no field '{name}'.")
                onlyFields.Add(field)
            Next
        End If
        Dim plans = _store.Plan(res, items, onlyFields)
        Dim saved = _store.Commit(res, plans)
        _store.Derive()
        Dim embeds As FieldNode = Nothing
        For Each child In plans.SelectMany(Function(p) p.Children)
            If embeds Is Nothing Then embeds = New FieldNode
            embeds.Child(child.Item1.Name)
        Next
        Return JsonReply(New JArray(saved.Select(Function(r) _query.Project(res, r, Nothing, embeds))))
    End Function

    Private Function Delete(res As Resource, id As Integer) As Reply
        Dim row = res.Find(id)
        If row Is Nothing Then Throw New ApiException(404, $"{res.Name} record {id} was not found.")
        res.Remove(row)
        _store.Derive()
        Return New Reply With {.Status = 204}
    End Function
#End Region

#Region "Special routes"
    ''' <summary>Body {"UserName","Password","LocationID"}; answers a new token as a JSON string.</summary>
    Private Function AuthorizeUser(text As String) As Reply
        Dim body = TryCast(DataStore.ParseJson(text), JObject)
        If body Is Nothing Then Throw New ApiException(400, "The body must be {""UserName"",""Password"",""LocationID""}.")
        Dim userName = CStr(body.GetValue("UserName", StringComparison.OrdinalIgnoreCase))
        Dim password = CStr(body.GetValue("Password", StringComparison.OrdinalIgnoreCase))
        Dim location = DataStore.ToInt(body.GetValue("LocationID", StringComparison.OrdinalIgnoreCase))
        Dim users = _store.Resource("Users")
        Dim user = users.Rows.FirstOrDefault(Function(u) Not CBool(u("IsGroup")) AndAlso Same(CStr(u("Username")), userName))
        Dim stored = If(user Is Nothing, Nothing, CStr(user("_Password")))
        If String.IsNullOrEmpty(stored) OrElse stored <> password Then Throw New ApiException(401, "The user name or password is incorrect.")
        If Not CBool(user("IsActive")) Then Throw New ApiException(401, $"The user {userName} is not active.")
        Dim allowed = TryCast(user("_LocationIDs"), JArray)
        If _store.Resource("Locations").Find(location) Is Nothing OrElse allowed Is Nothing OrElse Not allowed.Any(Function(x) DataStore.ToInt(x) = location) Then
            Throw New ApiException(401, $"The user {userName} may not use location {location}.")
        End If
        Dim token = Guid.NewGuid().ToString("N")
        _tokens(token) = New Session With {.UserID = users.IdOf(user), .LocationID = location}
        Return JsonReply(New JValue(token))
    End Function

    ''' <summary>The bytes of a stored file; served without a token, as the export downloads it with a plain WebClient.</summary>
    Private Function Download(idText As String) As Reply
        Dim id As Integer
        Dim files = _store.Resource("Files")
        Dim row = If(Integer.TryParse(idText, id), files.Find(id), Nothing)
        Dim bytes As Byte() = Nothing
        If row Is Nothing OrElse Not _store.FileContents.TryGetValue(id, bytes) Then Throw New ApiException(404, $"File {idText} was not found.")
        Dim extension = CStr(row("Extension")).ToLowerInvariant()
        Dim reply As New Reply With {.Body = bytes, .ContentType = If(extension = ".pdf", "application/pdf", If(extension = ".txt", "text/plain", "application/octet-stream"))}
        reply.Headers("Content-Disposition") = $"attachment; filename=""{row("Name")}{row("Extension")}"""
        Return reply
    End Function

    ''' <summary>POST /Tenants/{id}/HistoryNotes with one History object; answers an array holding the new note.</summary>
    Private Function AddTenantNote(idText As String, text As String, session As Session) As Reply
        Dim tenantId As Integer
        If Not Integer.TryParse(idText, tenantId) OrElse _store.Resource("Tenants").Find(tenantId) Is Nothing Then
            Throw New ApiException(404, $"Tenant {idText} was not found.")
        End If
        Dim token = DataStore.ParseJson(text)
        If TypeOf token Is JArray AndAlso token.Count = 1 Then token = token(0)
        Dim note = TryCast(token, JObject)
        If note Is Nothing Then Throw New ApiException(400, "The body must be one History object.")
        SetValue(note, "HistoryID", -1)
        SetValue(note, "ParentID", tenantId)
        SetValue(note, "EntityType", "Tenant")
        Dim notes = _store.Resource("HistoryNotes")
        Dim plans = _store.Plan(notes, New JArray(note), Nothing)
        Dim row = plans(0).Row
        If Not DataStore.HasValue(row("HistoryDate")) Then row("HistoryDate") = DataStore.Convert(notes, "HistoryDate", New JValue(Date.Now))
        If Not DataStore.HasValue(row("HistoryType")) Then row("HistoryType") = "Note"
        If DataStore.ToInt(row("CreateUserID")) <= 0 Then row("CreateUserID") = session.UserID
        Dim saved = _store.Commit(notes, plans)
        _store.Derive()
        Dim answer As New JArray(saved.Select(Function(r) _query.Project(notes, r, Nothing, Nothing)))
        ' The caller reads the answer into History, whose dates are not nullable: unset values are left out.
        For Each p In answer.Children(Of JObject)().SelectMany(Function(o) o.Properties()).Where(Function(x) x.Value.Type = JTokenType.Null).ToList()
            p.Remove()
        Next
        Return JsonReply(answer)
    End Function

    Private Shared Sub SetValue(item As JObject, name As String, value As JToken)
        For Each p In item.Properties.Where(Function(x) Same(x.Name, name)).ToList()
            p.Remove()
        Next
        item(name) = value
    End Sub

    ''' <summary>
    ''' POST /HistoryNotes/{id}/UploadAttachment, multipart with a "Payload" part
    ''' ({"Description":…}) and a "fileToUpload" file part: stores a File linked to the note.
    ''' </summary>
    Private Function Upload(idText As String, contentType As String, body As Byte()) As Reply
        Dim noteId As Integer
        If Not Integer.TryParse(idText, noteId) OrElse _store.Resource("HistoryNotes").Find(noteId) Is Nothing Then
            Throw New ApiException(404, $"History note {idText} was not found.")
        End If
        Dim parts = Multipart.Parse(contentType, body)
        If parts Is Nothing Then Throw New ApiException(400, "An upload must be multipart/form-data.")
        Dim filePart = parts.FirstOrDefault(Function(p) Same(p.Name, "fileToUpload") AndAlso Not String.IsNullOrEmpty(p.FileName))
        If filePart Is Nothing Then Throw New ApiException(400, "The upload has no file part named fileToUpload.")
        Dim fileName = filePart.FileName.Substring(filePart.FileName.LastIndexOfAny({"\"c, "/"c}) + 1)
        Dim description = fileName
        Dim payload = parts.FirstOrDefault(Function(p) Same(p.Name, "Payload"))
        If payload IsNot Nothing Then
            Try
                Dim value = CStr(JObject.Parse(payload.Text).GetValue("Description", StringComparison.OrdinalIgnoreCase))
                If Not String.IsNullOrEmpty(value) Then description = value
            Catch ex As JsonException
                ' The caller does not escape the payload; a broken one keeps the file name.
            End Try
        End If
        Dim files = _store.Resource("Files"), links = _store.Resource("HistoryAttachments")
        Dim fileRow As New JObject From {
            {"FileID", -1}, {"Name", Path.GetFileNameWithoutExtension(fileName)}, {"Extension", Path.GetExtension(fileName)},
            {"Path", fileName}, {"Description", description}, {"CreateDate", Date.Now}}
        Dim file = _store.Commit(files, _store.Plan(files, New JArray(fileRow), Nothing))(0)
        _store.FileContents(files.IdOf(file)) = filePart.Data
        Dim link As New JObject From {{"HistoryAttachmentID", -1}, {"HistoryID", noteId}, {"FileID", files.IdOf(file)}}
        Dim saved = _store.Commit(links, _store.Plan(links, New JArray(link), Nothing))
        _store.Derive()
        Dim embeds As New FieldNode
        embeds.Child("File")
        Return JsonReply(New JArray(saved.Select(Function(r) _query.Project(links, r, Nothing, embeds))))
    End Function

    ''' <summary>POST /Emails/SendEmail: writes the email as a JSON file into the outbox folder.</summary>
    Private Function SendEmail(text As String, session As Session) As Reply
        Dim email = TryCast(DataStore.ParseJson(text), JObject)
        If email Is Nothing Then Throw New ApiException(400, "The body must be one Emails object.")
        If String.IsNullOrWhiteSpace(CStr(email.GetValue("ToAddresses", StringComparison.OrdinalIgnoreCase))) Then
            Throw New ApiException(400, "An email needs ToAddresses.")
        End If
        _emailCount += 1
        Dim sent = Date.Now
        email("EmailID") = _emailCount
        email("SentDate") = sent.ToString("yyyy-MM-ddTHH:mm:ss")
        email("SentByUserID") = session.UserID
        email("SentFromLocationID") = session.LocationID
        Dim target = Path.Combine(_outbox, $"email-{sent:yyyyMMdd-HHmmss}-{_emailCount:000}.json")
        File.WriteAllText(target, email.ToString(Formatting.Indented), New UTF8Encoding(False))
        Return JsonReply(email)
    End Function
#End Region

#Region "Answers"
    Private Shared Function ToJson(token As JToken) As Byte()
        Return Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(token, WriteSettings))
    End Function

    Private Shared Function JsonReply(token As JToken) As Reply
        Return New Reply With {.Body = ToJson(token)}
    End Function

    ''' <summary>An RMAPIError body.</summary>
    Private Shared Function ErrorReply(status As Integer, message As String) As Reply
        Dim body As New JObject From {{"ErrorCode", status}, {"DeveloperMessage", message}, {"UserMessage", message}, {"MoreInfoUri", Nothing}}
        Return New Reply With {.Status = status, .Body = ToJson(body)}
    End Function
#End Region
End Class
