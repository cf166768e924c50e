' Models one history record and reads and writes such records through a REST API, with one direct
' MySQL query for date ranges. Most methods follow the same path: build an endpoint plus filter,
' field and embed strings, hand them to a RentManagerAPIHelper, and wrap the result in a
' PFDataResponse whose ReturnCode is set by ProcessRMAPIError. Query methods take their criteria
' from the nested parameter classes, so callers fill a GetHistoryParameters or
' GetHistoryReportParameters first. EditServiceIssueHistory instead serializes the instance's own
' fields, so the caller must set ParentID and the fields to save before calling. The To... methods
' copy this record's properties into a new note, email, visit or call object.
Imports Newtonsoft.Json

Public Class History
    Private _HistoryID As Integer
    Private _HistoryCategoryID As Integer
    Private _HistoryDate As Date
    Private _HistoryEndDate As Date
    Private _Note As String
    Private _FileID As Integer
    Private _ParentID As Integer '- this contains the instance ID of where the History record came from - it can be a Tenant, a ServiceIssue, SM level etc
    Private _HistoryType As String
    Private _EntityType As String
    Private _Attachments As List(Of Attachment)
    Private _HistoryAttachments As List(Of HistoryAttachment)
    Private _HasAttachment As Boolean
    Private _CreateUserID As Integer
    Private _HistoryCategory As HistoryCategory
    Private _Tenant As Tenants
    Private _CreateUser As Users
    Private _ServiceManagerIssue As ServiceManager
    Private _ConcurrencyID As Integer
    ''' <summary>
    ''' Defaults to "History" and is exposed only through the Overridable read-only property below,
    ''' so a derived class can report a different endpoint name without changing this field.
    ''' </summary>
    Private _RMAPIEndPointName As String = "History"
    Property HistoryID() As Integer
        Get
            Return _HistoryID
        End Get
        Set(Value As Integer)
            _HistoryID = Value
        End Set
    End Property
    Property HistoryCategoryID() As Integer
        Get
            Return _HistoryCategoryID
        End Get
        Set(Value As Integer)
            _HistoryCategoryID = Value
        End Set
    End Property
    Property HistoryDate() As Date
        Get
            Return _HistoryDate
        End Get
        Set(Value As Date)
            _HistoryDate = Value
        End Set
    End Property
    Property HistoryEndDate() As Date
        Get
            Return _HistoryEndDate
        End Get
        Set(Value As Date)
            _HistoryEndDate = Value
        End Set
    End Property
    Property Note() As String
        Get
            Return _Note
        End Get
        Set(Value As String)
            _Note = Value
        End Set
    End Property
    Property FileID() As Integer
        Get
            Return _FileID
        End Get
        Set(Value As Integer)
            _FileID = Value
        End Set
    End Property
    Property ParentID() As Integer
        Get
            Return _ParentID
        End Get
        Set(Value As Integer)
            _ParentID = Value
        End Set
    End Property
    ''' <summary>
    ''' Overridable, so a derived record type can supply its own HistoryType in place of the stored
    ''' value.
    ''' </summary>
    Overridable Property HistoryType() As String
        Get
            Return _HistoryType
        End Get
        Set(Value As String)
            _HistoryType = Value
        End Set
    End Property
    Property EntityType() As String
        Get
            Return _EntityType
        End Get
        Set(Value As String)
            _EntityType = Value
        End Set
    End Property
    Property Attachments() As List(Of Attachment)
        Get
            Return _Attachments
        End Get
        Set(Value As List(Of Attachment))
            _Attachments = Value
        End Set
    End Property
    Property HistoryAttachments() As List(Of HistoryAttachment)
        Get
            Return _HistoryAttachments
        End Get
        Set(Value As List(Of HistoryAttachment))
            _HistoryAttachments = Value
        End Set
    End Property
    'NOTES WITH ATTACHMENTS PROPERTY
    Property HasAttachment() As Boolean
        Get
            Return _HasAttachment
        End Get
        Set(Value As Boolean)
            _HasAttachment = Value
        End Set
    End Property

    Property CreateUserID() As Integer
        Get
            Return _CreateUserID
        End Get
        Set(Value As Integer)
            _CreateUserID = Value
        End Set
    End Property

    Property HistoryCategory() As HistoryCategory
        Get
            Return _HistoryCategory
        End Get
        Set(Value As HistoryCategory)
            _HistoryCategory = Value
        End Set
    End Property
    Property Tenant() As Tenants
        Get
            Return _Tenant
        End Get
        Set(Value As Tenants)
            _Tenant = Value
        End Set
    End Property

    Property CreateUser() As Users
        Get
            Return _CreateUser
        End Get
        Set(Value As Users)
            _CreateUser = Value
        End Set
    End Property

    Property ServiceManagerIssue() As ServiceManager
        Get
            Return _ServiceManagerIssue
        End Get
        Set(Value As ServiceManager)
            _ServiceManagerIssue = Value
        End Set
    End Property
    Property ConcurrencyID() As Integer
        Get
            Return _ConcurrencyID
        End Get
        Set(Value As Integer)
            _ConcurrencyID = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the default endpoint name unless a derived class overrides it; no method in this
    ''' class reads it, since each builds its endpoint path inline.
    ''' </summary>
    Overridable ReadOnly Property RMAPIEndPointName() As String
        Get
            Return _RMAPIEndPointName
        End Get
    End Property
    ''' <summary>
    ''' Uses the HistoryID argument, not this instance's HistoryID property, to build the
    ''' attachments path. The result is left unset on any API error. On success the download URLs
    ''' are joined with "|", e.g. two attachments with URLs a and b give "a|b|", trimmed to "a|b".
    ''' </summary>
    Public Function GetPictureURLs(RestURL As String, APIToken As String, HistoryID As Integer) As PFDataResponse
        Dim picinfo As String = ""
        Dim resp As New PFDataResponse
        Dim RestEndPoint As String = "/History/" & HistoryID.ToString & "/Attachments"
        Dim r As New RentManagerAPIHelper
        Dim oResults As RMAPIResponse = r.GetRentManagerData(RestURL, APIToken, RestEndPoint)
        ' Sets resp.ReturnCode from the raw API result; the check below depends on it being 0
        ' before the payload is parsed.
        resp.ProcessRMAPIError(oResults, False)
        If resp.ReturnCode = 0 Then
            Dim atts As List(Of Attachment) = JsonConvert.DeserializeObject(Of List(Of Attachment))(oResults.ReturnData)
            For Each att In atts
                picinfo = picinfo & att.DownloadURL + "|"
            Next
            ' Only trims when at least one URL was appended, so an attachment list with no entries
            ' returns an empty string rather than failing on Left with length -1.
            If Len(picinfo) > 0 Then
                picinfo = Left(picinfo, Len(picinfo) - 1)
            End If
            resp.ReturnDataAsString = picinfo
        End If
        Return resp
    End Function

    ''' <summary>
    ''' Uploads a file to the note with the given ID and returns only the call's status; no response
    ''' data is parsed. This overload passes both FileLocation and LocalFilePath to the helper.
    ''' </summary>
    Public Function AttachFileToHistory(RestURL As String, APIToken As String, HistoryID As Integer, FileLocation As String, LocalFilePath As String) As PFDataResponse
        Dim resp As New PFDataResponse
        Dim r As New RentManagerAPIHelper
        Dim RestEndPoint As String = "/HistoryNotes/" & HistoryID.ToString & "/UploadAttachment"
        Dim oResults As RMAPIResponse = r.PostRentManagerFile(RestURL, APIToken, RestEndPoint, FileLocation, LocalFilePath)
        resp.ProcessRMAPIError(oResults, False)
        Return resp
    End Function

    ''' <summary>
    ''' Same upload path as the overload above, but passes only LocalFilePath; which file name or
    ''' location the helper then uses is decided inside PostRentManagerFile.
    ''' </summary>
    Function AttachFileToHistory(RestURL As String, APIToken As String, HistoryID As Integer, LocalFilePath As String) As PFDataResponse
        Dim resp As New PFDataResponse
        Dim r As New RentManagerAPIHelper
        Dim RestEndPoint As String = "/HistoryNotes/" & HistoryID.ToString & "/UploadAttachment"
        Dim oResults As RMAPIResponse = r.PostRentManagerFile(RestURL, APIToken, RestEndPoint, LocalFilePath)
        resp.ProcessRMAPIError(oResults, False)
        Return resp
    End Function

    ''' <summary>
    ''' Queries the database directly, not the API. Date() on the column compares whole days, so
    ''' both bounds are inclusive. When ToDate is omitted it stays at the Date default and no upper
    ''' bound is added.
    ''' </summary>
    Public Function GetHistoryForDateRange(ConnectionString As String, FromDate As Date, Optional ToDate As Date = Nothing) As DataTable
        Dim mysql As New MySQLHelper
        Dim sql As String = "SELECT * from History H WHERE Date(H.HistoryDate) >= '" & FromDate.ToString("yyyy-MM-dd") & "' "
        ' Comparing to Nothing tests for the default Date value, which marks "no end date" for the
        ' optional parameter.
        If ToDate <> Nothing Then
            sql = sql & "AND Date(H.HistoryDate) <= '" & ToDate.ToString("yyyy-MM-dd") & "' "
        End If
        Return mysql.GetDataTable(ConnectionString, sql)
    End Function

    'This will get a list of History Notes for the given tenant list and history category list
    Public Function GetHistoryNotesAttachmentsForTenantsAndCategories(RestURL As String, APIToken As String, TenantList As List(Of Integer), HistoryCategoryList As List(Of Integer)) As PFDataResponse(Of History)
        Dim r As New RentManagerAPIHelper
        Dim resp As New PFDataResponse
        Dim dt As New DataTable
        Dim OptCondString As String
        Dim RestEndPoint As String = "/HistoryNotes/Search"
        ' TrimEnd removes the trailing comma, leaving "HistoryAttachments.File" so the file
        ' details of each attachment are embedded.
        Dim EmbedString As String = "HistoryAttachments.File,".TrimEnd(",")

        ' TrimEnd binds to the last literal only, which is the one carrying the trailing comma, so
        ' the joined field list still ends cleanly.
        Dim FieldString As String = "HistoryAttachments(HistoryAttachmentID,File.FileID,File.Extension,File.Name,File.DownloadURL,File.CreateDate,File.Path)," &
            "HistoryCategoryID,HistoryID,ParentID,HistoryDate,".TrimEnd(",")

        ' A -1 anywhere in the category list means all categories. The category filter is then
        ' left out here, and the local re-filter after the call is skipped too.
        Dim histcatIsAll As Boolean = HistoryCategoryList.Contains(-1)
        'Build the history category section of the filter expression
        Dim lHistoryCategoryFilter As String = String.Empty
        If Not histcatIsAll Then
            lHistoryCategoryFilter = "HistoryCategoryID,in,(" & String.Join(",", (From x In HistoryCategoryList Select s = x.ToString)) & ");"
        End If

        ' Terms are separated by ";" and the trailing one is trimmed. Example: tenants 5 and 7
        ' with category 2 give
        ' "HistoryCategoryID,in,(2);ParentID,in,(5,7);EntityType,eq,Tenant;HistoryAttachments,hv,true".
        ' Only tenant-owned notes that have attachments are requested.
        OptCondString = lHistoryCategoryFilter & "ParentID,in,(" & String.Join(",", (From x In TenantList Select s = x.ToString)) & ");" &
            "EntityType,eq,Tenant;" &
            "HistoryAttachments,hv,true;"
        OptCondString = OptCondString.TrimEnd(";")

        ' This search endpoint takes its conditions through FilterExpression, unlike GetHistory,
        ' which uses Filters.
        Dim Options As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = EmbedString,
            .Fields = FieldString,
            .FilterExpression = OptCondString
        }
        Dim hist = r.PostRentManagerData(Of History)(RestURL, APIToken, RestEndPoint, Options)

        ' Re-applies the category restriction to the returned list. ValueListOrEmpty lets this run
        ' even when the response carries no list, giving an empty result instead.
        If Not histcatIsAll Then
            hist.ValueList = hist.ValueListOrEmpty().Where(Function(x) HistoryCategoryList.Contains(x.HistoryCategoryID)).ToList
        End If
        Return hist
    End Function

    ''' <summary>
    ''' Each optional criterion becomes one "Field,op,value;" segment, added only when its list is
    ''' non-null and non-empty or its date is set. An empty GetHistoryParameters therefore sends no
    ''' filter at all. Segments are concatenated in a fixed order and the final ";" trimmed.
    ''' </summary>
    Public Function GetHistory(RestURL As String, APIToken As String, Filter As GetHistoryParameters) As PFDataResponse(Of History)
        Dim histIDFilter As String = String.Empty
        If Filter.HistoryIDs IsNot Nothing AndAlso Filter.HistoryIDs.Count > 0 Then
            histIDFilter = "HistoryID,in,(" & String.Join(",", (From x In Filter.HistoryIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim lparentIDFilter As String = String.Empty
        If Filter.ParentIDs IsNot Nothing AndAlso Filter.ParentIDs.Count > 0 Then
            lparentIDFilter = "ParentID,in,(" & String.Join(",", (From x In Filter.ParentIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim hcIDFilter As String = String.Empty
        If Filter.HistoryCategoryIDs IsNot Nothing AndAlso Filter.HistoryCategoryIDs.Count > 0 Then
            hcIDFilter = "HistoryCategoryID,in,(" & String.Join(",", (From x In Filter.HistoryCategoryIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim historyTypeFilter As String = String.Empty
        If Filter.HistoryTypes IsNot Nothing AndAlso Filter.HistoryTypes.Count > 0 Then
            ' HistoryTypes and EntityTypes are joined as given, without quoting or conversion.
            historyTypeFilter = "HistoryType,in,(" & String.Join(",", Filter.HistoryTypes.ToArray) & ");"
        End If

        Dim historyEntityTypeFilter As String = String.Empty
        If Filter.EntityTypes IsNot Nothing AndAlso Filter.EntityTypes.Count > 0 Then
            historyEntityTypeFilter = "EntityType,in,(" & String.Join(",", Filter.EntityTypes.ToArray) & ");"
        End If

        Dim fromHistDateFilter As String = String.Empty
        ' A date left at its default value means no lower bound.
        If Filter.FromHistoryDate <> Nothing Then
            fromHistDateFilter = "HistoryDate,ge," & Filter.FromHistoryDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim toHistDateFilter As String = String.Empty
        If Filter.ToHistoryDate <> Nothing Then
            ' Uses "less than the next day" so the whole end day is included. A ToHistoryDate of
            ' day D becomes "HistoryDate,lt,D+1", which keeps records with a time of day on D.
            toHistDateFilter = "HistoryDate,lt," & Filter.ToHistoryDate.AddDays(1).ToString("yyyy-MM-dd") & ";"
        End If


        Dim fullFilterString As String = histIDFilter & historyEntityTypeFilter & lparentIDFilter & hcIDFilter & historyTypeFilter & fromHistDateFilter & toHistDateFilter
        fullFilterString = fullFilterString.TrimEnd(";")


        ' The base fields are always requested. CreateUser and HistoryCategory sub-fields are
        ' added only with their flags, and the embeds below are built from the same flags. If the
        ' field list is changed, the matching embed must change with it.
        Dim FieldString As String = ("EntityType,HistoryCategoryID,HistoryDate,HistoryEndDate,HistoryID,HistoryType,Note,ParentID," &
            If(Filter.IncludeCreateUserInfo, "CreateUser(UserID,Username,Firstname,Lastname,Name,IsActive),", String.Empty) &
            If(Filter.IncludeHistoryCategoryInfo, "HistoryCategory(Name),", String.Empty)).TrimEnd(",")

        Dim EmbedString As String = If(Filter.IncludeCreateUserInfo, "CreateUser,", String.Empty) &
            If(Filter.IncludeHistoryCategoryInfo, "HistoryCategory,", String.Empty)
        EmbedString = EmbedString.TrimEnd(",")


        Dim RestEndPoint As String = "/History/GetByPost"
        ' Passes -1 for both page number and page size to the helper.
        Dim Options As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = EmbedString,
            .Filters = fullFilterString,
            .Fields = FieldString,
            .PageNumber = -1,
            .PageSize = -1
        }
        Dim r As New RentManagerAPIHelper
        Dim historyList = r.PostRentManagerData(Of History)(RestURL, APIToken, RestEndPoint, Options)
        Return historyList
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetHistory but calls the notes search endpoint through
    ''' FilterExpression. It adds a Tenant.PropertyID filter and has no HistoryType filter. It
    ''' always requests CreateUserID, and it can also embed Tenant and ServiceManagerIssue.
    ''' </summary>
    Public Function GetHistoryNotes(RestURL As String, APIToken As String, Filter As GetHistoryParameters) As PFDataResponse(Of History)
        Dim TenantPropertyIDFilter As String = String.Empty
        If Filter.TenantPropertyIDs IsNot Nothing AndAlso Filter.TenantPropertyIDs.Count > 0 Then
            ' Filters on a property of the embedded tenant, so notes are matched by the tenant's
            ' PropertyID rather than by the note's own fields.
            TenantPropertyIDFilter = "Tenant.PropertyID,in,(" & String.Join(",", (From x In Filter.TenantPropertyIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim histIDFilter As String = String.Empty
        If Filter.HistoryIDs IsNot Nothing AndAlso Filter.HistoryIDs.Count > 0 Then
            histIDFilter = "HistoryID,in,(" & String.Join(",", (From x In Filter.HistoryIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim lparentIDFilter As String = String.Empty
        If Filter.ParentIDs IsNot Nothing AndAlso Filter.ParentIDs.Count > 0 Then
            lparentIDFilter = "ParentID,in,(" & String.Join(",", (From x In Filter.ParentIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim hcIDFilter As String = String.Empty
        If Filter.HistoryCategoryIDs IsNot Nothing AndAlso Filter.HistoryCategoryIDs.Count > 0 Then
            hcIDFilter = "HistoryCategoryID,in,(" & String.Join(",", (From x In Filter.HistoryCategoryIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim historyEntityTypeFilter As String = String.Empty
        If Filter.EntityTypes IsNot Nothing AndAlso Filter.EntityTypes.Count > 0 Then
            historyEntityTypeFilter = "EntityType,in,(" & String.Join(",", Filter.EntityTypes.ToArray) & ");"
        End If

        Dim fromHistDateFilter As String = String.Empty
        If Filter.FromHistoryDate <> Nothing Then
            fromHistDateFilter = "HistoryDate,ge," & Filter.FromHistoryDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim toHistDateFilter As String = String.Empty
        If Filter.ToHistoryDate <> Nothing Then
            toHistDateFilter = "HistoryDate,lt," & Filter.ToHistoryDate.AddDays(1).ToString("yyyy-MM-dd") & ";"
        End If


        Dim fullFilterString As String = histIDFilter & TenantPropertyIDFilter & historyEntityTypeFilter & lparentIDFilter & hcIDFilter & fromHistDateFilter & toHistDateFilter
        fullFilterString = fullFilterString.TrimEnd(";")


        ' Example: with only IncludeTenantInfo set, the base list is followed by
        ' "Tenant(TenantID,PropertyID,FirstName,LastName,TenantDisplayID)", and TrimEnd drops the
        ' final comma. The Embeds value is then "Tenant".
        Dim FieldString As String = ("EntityType,HistoryCategoryID,HistoryDate,HistoryEndDate,HistoryID,HistoryType,Note,ParentID,CreateUserID," &
            If(Filter.IncludeHistoryCategoryInfo, "HistoryCategory(Name),", String.Empty) &
            If(Filter.IncludeTenantInfo, "Tenant(TenantID,PropertyID,FirstName,LastName,TenantDisplayID),", String.Empty) &
            If(Filter.IncludeCreateUserInfo, "CreateUser(UserID,Username,Lastname,Firstname,Name,IsActive,Email),", String.Empty) &
            If(Filter.IncludeServiceIssueInfo, "ServiceManagerIssue(ServiceManagerIssueID,Title,CategoryID,StatusID,PriorityID,IsClosed,VendorID,AssignedToUserID),", String.Empty)).TrimEnd(",")

        Dim EmbedString As String = If(Filter.IncludeHistoryCategoryInfo, "HistoryCategory,", String.Empty) &
            If(Filter.IncludeTenantInfo, "Tenant,", String.Empty) &
            If(Filter.IncludeCreateUserInfo, "CreateUser,", String.Empty) &
            If(Filter.IncludeServiceIssueInfo, "ServiceManagerIssue,", String.Empty)
        EmbedString = EmbedString.TrimEnd(",")

        Dim RestEndPoint As String = "/HistoryNotes/Search"
        Dim Options As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = EmbedString,
            .FilterExpression = fullFilterString,
            .Fields = FieldString,
            .PageNumber = -1,
            .PageSize = -1
        }
        Dim r As New RentManagerAPIHelper
        Dim historyList = r.PostRentManagerData(Of History)(RestURL, APIToken, RestEndPoint, Options)
        Return historyList
    End Function

    ''' <summary>
    ''' Posts this whole instance as the request body, so every field set on it is serialized.
    ''' ParentID must hold the service issue's ID before the call, because it is placed in the path.
    ''' FieldsToSave is appended unencoded as the fields query value. Only the status comes back.
    ''' </summary>
    Public Function EditServiceIssueHistory(RestURL As String, APIToken As String, FieldsToSave As String) As PFDataResponse
        Dim resp As New PFDataResponse

        Dim r As New RentManagerAPIHelper
        ' Unspecified zone handling makes the serializer write each date without converting it or
        ' adding an offset.
        Dim jsonSerializationSettings = New Newtonsoft.Json.JsonSerializerSettings With {.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified}
        Dim requestBody As String = JsonConvert.SerializeObject(Me, jsonSerializationSettings)
        Dim RestEndPoint As String = "/ServiceManagerIssues/" & ParentID & "/History?fields=" & FieldsToSave
        Dim oResults As RMAPIResponse = r.PostRentManagerData(RestURL, APIToken, RestEndPoint, requestBody)
        resp.ProcessRMAPIError(oResults, False)
        Return resp
    End Function

    Public Function GetHistoryReport(RestURL As String, APIToken As String, Parms As GetHistoryReportParameters) As PFDataResponse
        Dim r As New RentManagerAPIHelper
        ' The composite format items apply yyyy-MM-dd to both dates. ReturnType is turned into its
        ' GetOptions text by the helper, and the report parameters are passed in the query string.
        Dim RestEndPoint As String = String.Format("/Reports/17/RunReport?parameters=StartDate,{0:yyyy-MM-dd};EndDate,{1:yyyy-MM-dd}&GetOptions={2}", Parms.StartDate, Parms.EndDate, RentManagerAPIHelper.GetOptionsReturnTypeAsString(Parms.ReturnType))
        Dim oResults As RMAPIResponse = r.GetRentManagerData(RestURL, APIToken, RestEndPoint)
        Dim resp As New PFDataResponse
        resp.ProcessRMAPIError(oResults, False)
        ' On success the JSON payload is copied into ReturnDataAsString, so callers read the
        ' report text from the same property GetPictureURLs uses.
        If resp.ReturnCode = 0 Then
            resp.ReturnDataAsString = resp.ReturnDataAsJSON
        End If
        Return resp
    End Function

    ''' <summary>
    ''' Creates an empty note and lets PFDataSystem.CopyProperties, typed as History, fill it from
    ''' this record. The three methods below do the same for email, visit and call records.
    ''' </summary>
    Function ToHistoryNote() As HistoryNote
        Dim hn As New HistoryNote
        PFDataSystem.CopyProperties(Of History)(Me, hn)
        Return hn
    End Function

    Function ToHistoryEmail() As HistoryEmail
        Dim he As New HistoryEmail
        PFDataSystem.CopyProperties(Of History)(Me, he)
        Return he
    End Function

    Function ToHistoryVisit() As HistoryVisit
        Dim hv As New HistoryVisit
        PFDataSystem.CopyProperties(Of History)(Me, hv)
        Return hv
    End Function

    Function ToHistoryCall() As HistoryCall
        Dim hc As New HistoryCall
        PFDataSystem.CopyProperties(Of History)(Me, hc)
        Return hc
    End Function

    ''' <summary>
    ''' Flat row shape in which the tenant's ID, names and property ID are plain columns instead of
    ''' a nested Tenant object.
    ''' </summary>
    Public Class HistoryFlattenedModel
        Property HistoryID() As Integer
        Property HistoryCategoryID() As Integer
        Property HistoryDate() As Date
        Property HistoryEndDate() As Date
        Property ParentID() As Integer
        Property HistoryType() As String
        Property EntityType() As String
        Property CreateUserID As Integer
        Property TenantID As Integer
        Property TenantFirstName As String
        Property TenantLastName As String
        Property TenantPropertyID As Integer
        Property Note() As String
    End Class
    ''' <summary>
    ''' Search criteria for GetHistory and GetHistoryNotes; a null or empty list or a default date
    ''' adds no condition. TenantPropertyIDs, IncludeTenantInfo and IncludeServiceIssueInfo are read
    ''' only by GetHistoryNotes, and HistoryTypes only by GetHistory.
    ''' </summary>
    Public Class GetHistoryParameters
        Property HistoryIDs As List(Of Integer)
        Property ParentIDs As List(Of Integer)
        Property HistoryCategoryIDs As List(Of Integer)
        Property TenantPropertyIDs As List(Of Integer)
        Property EntityTypes As List(Of String)
        Property HistoryTypes As List(Of String)
        ''' <summary>
        ''' Both dates compare against the Date default to decide whether a bound is sent;
        ''' ToHistoryDate is made inclusive by querying up to the following day.
        ''' </summary>
        Property FromHistoryDate As Date
        Property ToHistoryDate As Date
        Property IncludeHistoryCategoryInfo As Boolean
        Property IncludeTenantInfo As Boolean
        Property IncludeServiceIssueInfo As Boolean
        Property IncludeCreateUserInfo As Boolean
    End Class

    ''' <summary>
    ''' Only the day part of each date reaches the report, because both are formatted as yyyy-MM-dd.
    ''' </summary>
    Public Class GetHistoryReportParameters
        Property StartDate As Date
        Property EndDate As Date
        Property ReturnType As RentManagerAPIHelper.GetOptionsReturnType
    End Class

    ''' <summary>
    ''' Report result shape with eleven grid lists that share the single Grid row type below.
    ''' </summary>
    Public Class HistoryReportOutput
        Property Grid1 As List(Of Grid)
        Property Grid2 As List(Of Grid)
        Property Grid3 As List(Of Grid)
        Property Grid4 As List(Of Grid)
        Property Grid5 As List(Of Grid)
        Property Grid6 As List(Of Grid)
        Property Grid7 As List(Of Grid)
        Property Grid8 As List(Of Grid)
        Property Grid9 As List(Of Grid)
        Property Grid10 As List(Of Grid)
        Property Grid11 As List(Of Grid)

        ''' <summary>
        ''' One report row with account, customer, history, category and user values side by side.
        ''' </summary>
        Public Class Grid
            Property AccountsName As String
            Property AccountsAccountID As Integer
            Property CustomerIsProspect As Boolean
            Property HistoryHistoryID As Integer
            Property HistoryEntityTypeID As Integer
            Property HistoryEntityKeyID As Integer
            Property HistoryHistoryTypeID As Integer
            Property HistoryType As String
            Property HistoryCategoriesName As String
            Property HistoryHistoryDate As Date
            Property HistoryCreateUserID As Integer
            Property UsersUsername As String
            Property HistoryNoteText As String
        End Class

    End Class


End Class
