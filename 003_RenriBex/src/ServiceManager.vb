' Reads and writes service issues by two routes: SQL text run through MySQLHelper or DataProvider
' for list, lookup and report queries, and REST paths sent through RentManagerAPIHelper for
' lookups, creates, edits and deletes. The class is also the issue model, since CreateServiceIssue
' and EditServiceIssue serialize the instance itself with Json.NET as the request body, and
' GetServiceIssues asks for results typed as this class. Most SQL list methods join three pieces:
' GetServiceIssueListSelectClause, an optional Zone subquery, and GetServiceIssueListFromClause.
' That last piece ends in WHERE 1 = 1, so each caller can append its own AND conditions and an
' ORDER BY. REST methods pass the raw RMAPIResponse to PFDataResponse.ProcessRMAPIError and then
' return or check its ReturnCode. UpdateReviewedFlag uses both routes, reading the issue by SQL
' before it writes the reviewed value over REST.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Each method creates its own helpers and keeps nothing between calls. The only state that matters
''' is the set of public properties, and only methods that serialize Me (CreateServiceIssue,
''' EditServiceIssue) read them, so an instance used just to run queries needs none of them set.
''' </summary>
Public Class ServiceManager

    ''' <summary>
    ''' In GetServiceIssuesForFilter, All adds no condition, Yes keeps issues whose reviewed-date
    ''' user-defined value is non-empty, and No keeps those where it is empty or missing.
    ''' </summary>
    Public Enum EnumReviewed
        EnumReviewedAll
        EnumReviewedYes
        EnumReviewedNo
    End Enum
    ''' <summary>
    ''' All adds no condition, while Open and Closed add I.IsClosed = 0 and I.IsClosed = 1
    ''' respectively in GetServiceIssuesForFilter.
    ''' </summary>
    Public Enum EnumOpenClosed
        EnumOpenClosedAll
        EnumOpenClosedOpen
        EnumOpenClosedClosed
    End Enum
    Public Enum EnumChargeResident
        EnumChargeResidentAll
        EnumChargeResidentYes
        EnumChargeResidentNo
    End Enum
    Public Enum EnumChargeAssessed
        EnumChargeAssessedAll
        EnumChargeAssessedYes
        EnumChargeAssessedNo
    End Enum
    ''' <summary>
    ''' Chooses which issue date column ConvertEnumDateFilterToString returns for
    ''' Date(I.&lt;column&gt;) range conditions.
    ''' </summary>
    Public Enum EnumDateFilter
        EnumDateFilterOpen
        EnumDateFilterClose
        EnumDateFilterDue
        EnumDateFilterScheduled
    End Enum

    Public Enum SendServiceIssueMethod
        SendServiceIssueText
        SendServiceIssueEmail
        SendServiceIssueTextAndEmail
    End Enum

#Region "Private"

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' These three are set only by UpdateUserDefinedField, which serializes a fresh instance as the
    ''' user-defined-value body, so every other property goes into that JSON at its default value.
    ''' </summary>
    Public Property UserDefinedFieldID As Integer
    Public Property ParentID As Integer
    Public Property Value As String

    Public Property ServiceManagerIssueID As Integer
    Public Property StatusID As Integer
    ''' <summary>
    ''' DateTime properties that are never assigned stay at DateTime.MinValue and are still written
    ''' into any JSON body built from the instance.
    ''' </summary>
    Public Property AssignedOpenDate As DateTime
    Public Property DueDate As DateTime
    Public Property ScheduledDate As DateTime
    Public Property CloseDate As DateTime
    Public Property AssignedCloseDate As DateTime
    Public Property IsClosed As Boolean
    Public Property CategoryID As Integer
    ''' <summary>
    ''' Category and AssignedToUser are requested from GetServiceIssues only when
    ''' IncludeCategoryInfo or IncludeAssignedToUserInfo is set.
    ''' </summary>
    Public Property Category As ServiceManagerCategories

    Public Property AssignedToUserID As Integer
    Public Property AssignedToUser As UserListItem

    ''' <summary>
    ''' The collection properties start as empty lists, so CreateServiceIssue can read Count without
    ''' null checks; assigning Nothing to any of them makes that method throw a
    ''' NullReferenceException.
    ''' </summary>
    Public Property UserDefinedValues As New List(Of UserDefinedFields)
    Public Property Title As String
    Public Property Description As String
    Public Property PriorityID As Integer

    ''' <summary>
    ''' Input to GetServiceIssues. A null or empty ID list, a Date left at Nothing, or IsClosed with
    ''' no value adds no filter segment, and each Include flag adds both a fields entry and an
    ''' embed.
    ''' </summary>
    Public Class ServiceIssueFilterParameters
        Public Property ServiceManagerIssuesIDs As List(Of Integer)
        Public Property PropertyIDs As List(Of Integer)
        Public Property ProspectIDs As List(Of Integer)
        Public Property AssignedToUserIDs As List(Of Integer)
        ''' <summary>
        ''' Nothing for a Date is DateTime.MinValue, and GetServiceIssues compares against that
        ''' value to decide that a bound is absent.
        ''' </summary>
        Public Property FromAssignedOpenDate As Date = Nothing
        Public Property ToAssignedOpenDate As Date = Nothing
        Public Property FromAssignedClosedDate As Date = Nothing
        Public Property ToAssignedClosedDate As Date = Nothing
        ''' <summary>
        ''' Nullable so that having no value returns open and closed issues alike; True or False
        ''' adds an IsClosed,eq segment.
        ''' </summary>
        Public Property IsClosed As Boolean?
        Public Property IncludePropertyInfo As Boolean
        Public Property IncludeUnitInfo As Boolean
        Public Property IncludeAssignedToUserInfo As Boolean
        Public Property IncludeProspectInfo As Boolean
        Public Property IncludeTenantInfo As Boolean
        Public Property IncludeCategoryInfo As Boolean
    End Class


    ''' <summary>
    ''' Serialized with the issue body; CreateServiceIssue names this list in its embeds parameter
    ''' only when it has items, and the same rule holds for the other linked lists below.
    ''' </summary>
    Public Property ServiceManagerIssueLinkedProperties As New List(Of ServiceManagerLinkedPropertyModel)
    Public Class ServiceManagerLinkedPropertyModel
        Public Property ServiceManagerIssueLinkedPropertyID As Integer
        Public Property ServiceManagerIssueID As Integer
        Public Property PropertyID As Integer
        Public Property [Property] As Properties
    End Class

    Public Property ServiceManagerIssueLinkedUnits As New List(Of ServiceManagerLinkedUnitModel)
    Public Class ServiceManagerLinkedUnitModel
        Public Property ServiceManagerIssueLinkedUnitID As Integer
        Public Property ServiceManagerIssueID As Integer
        Public Property UnitID As Integer
        Public Property Unit As Units
    End Class

    Public Property ServiceManagerIssueLinkedTenants As New List(Of ServiceManagerIssueLinkedTenantModel)
    Public Class ServiceManagerIssueLinkedTenantModel
        Public Property ServiceManagerIssueLinkedTenantID As Integer
        Public Property ServiceManagerIssueID As Integer
        Public Property TenantID As Integer
        Public Property Tenant As Tenants
    End Class

    Public Property ServiceManagerIssueLinkedProspects As New List(Of ServiceManagerIssueLinkedProspectModel)
    Public Class ServiceManagerIssueLinkedProspectModel
        Public Property ServiceManagerIssueLinkedProspectID As Integer
        Public Property ServiceManagerIssueID As Integer
        Public Property ProspectID As Integer
        Public Property Prospect As Prospects
    End Class

    Public Property PayeeAccountID As Integer
    Public Property HistoryNotes As New List(Of History)
    Public Property Hours As Decimal
#End Region

#Region "Constants"
    ''' <summary>
    ''' Column names returned by ConvertEnumDateFilterToString and pasted straight into
    ''' Date(I.&lt;column&gt;) conditions, so they must match ServiceManagerIssues columns exactly.
    ''' </summary>
    Const DBColumnAssignedOpenDate As String = "AssignedOpenDate"
    Const DBColumnAssignedClosedDate As String = "AssignedClosedDate"
    Const DBColumnDueDate As String = "DueDate"
    Const DBColumnScheduledDate As String = "ScheduledDate"
#End Region

    ''' <summary>
    ''' Builds a four-column table of priorities from the REST search endpoint and returns it
    ''' ordered by SortOrder.
    ''' </summary>
    Function GetServiceManagerPriorities(ByVal RestURL As String, ByVal APIToken As String, Optional ExcludeUnassigned As Boolean = True) As DataTable
        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        Dim rsValues As New DataTable
        Dim rsRow As DataRow

        ' When ExcludeUnassigned is True, the filter expression drops the priority whose ID is 1;
        ' when False, no filterExpression is sent at all.
        Dim getPath As String = "/ServiceManagerPriorities/Search?fields=Description,Name,ServiceManagerPriorityID,SortOrder" & If(ExcludeUnassigned, "&filterExpression=ServiceManagerPriorityID,ne,1", String.Empty)
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.GetRentManagerData(RestURL, APIToken, getPath)
        ' ProcessRMAPIError sets ReturnCode on response; a nonzero code or an empty body skips the
        ' parse below, so callers get a table with columns and no rows instead of an exception.
        response.ProcessRMAPIError(rentManagerResponse, False)

        rsValues.Columns.Add("ServiceManagerPriorityID", Type.GetType("System.Int32"))
        rsValues.Columns.Add("Name", Type.GetType("System.String"))
        rsValues.Columns.Add("Description", Type.GetType("System.String"))
        rsValues.Columns.Add("SortOrder", Type.GetType("System.Int32"))

        If response.ReturnCode = 0 And Not String.IsNullOrEmpty(rentManagerResponse.ReturnData) Then
            Dim jsonArray As JArray = JArray.Parse(rentManagerResponse.ReturnData)
            ' Each array element must be a JSON object, because the loop variable is typed JObject
            ' and a non-object element would fail the cast.
            For Each jToken As JObject In jsonArray
                rsRow = rsValues.NewRow
                rsRow("ServiceManagerPriorityID") = jToken("ServiceManagerPriorityID")
                rsRow("Name") = jToken("Name")
                rsRow("Description") = jToken("Description")
                rsRow("SortOrder") = jToken("SortOrder")
                rsValues.Rows.Add(rsRow)
            Next
        End If

        ' DataView.ToTable copies rows into a new table in view order, so SortOrder values 3, 1, 2
        ' come back as 1, 2, 3; the unsorted rsValues is discarded.
        Return New DataView(rsValues) With {.Sort = "SortOrder"}.ToTable
    End Function
    ''' <summary>
    ''' Works like GetServiceManagerPriorities without the exclusion filter, except that the API's
    ''' Name field lands in a column called Status, which callers must read by that name.
    ''' </summary>
    Function GetServiceManagerStatuses(ByVal RestURL As String, ByVal APIToken As String) As DataTable

        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        Dim rsValues As New DataTable
        Dim rsRow As DataRow

        Dim getPath As String = "/ServiceManagerStatuses/Search?fields=Description,Name,ServiceManagerStatusID,SortOrder"
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.GetRentManagerData(RestURL, APIToken, getPath)
        response.ProcessRMAPIError(rentManagerResponse, False)

        rsValues.Columns.Add("ServiceManagerStatusID", Type.GetType("System.Int32"))
        rsValues.Columns.Add("Status", Type.GetType("System.String"))
        rsValues.Columns.Add("Description", Type.GetType("System.String"))
        rsValues.Columns.Add("SortOrder", Type.GetType("System.Int32"))

        If response.ReturnCode = 0 And Not String.IsNullOrEmpty(rentManagerResponse.ReturnData) Then
            Dim jsonArray As JArray = JArray.Parse(rentManagerResponse.ReturnData)
            For Each jToken As JObject In jsonArray
                rsRow = rsValues.NewRow
                rsRow("ServiceManagerStatusID") = jToken("ServiceManagerStatusID")
                rsRow("Status") = jToken("Name")
                rsRow("Description") = jToken("Description")
                rsRow("SortOrder") = jToken("SortOrder")
                rsValues.Rows.Add(rsRow)
            Next
        End If

        Return New DataView(rsValues) With {.Sort = "SortOrder"}.ToTable
    End Function

    ''' <summary>
    ''' Runs the shared list query narrowed to one issue ID and returns zero rows when no issue
    ''' matches or when the issue lacks a row in any inner-joined table. UpdateReviewedFlag and
    ''' ServiceIssueExists depend on that row count.
    ''' </summary>
    Function GetServiceIssue(ByVal ConnectionString As String, ByVal ServiceManagerIssueID As Integer, ByVal ServiceIssueUDFIDReviewedDate As Integer, ByVal ServiceIssueUDFIDType As Integer, ByVal PropertyUDFIDMaintenanceZone As Integer) As DataTable

        Dim MySQLHelper As New MySQLHelper
        Dim rsValues As DataTable

        Dim strSQL As String
        Dim strSQL2 As String

        strSQL = GetServiceIssueListSelectClause(ServiceIssueUDFIDReviewedDate, ServiceIssueUDFIDType)
        ' Zone is the property's user-defined value for the given field ID, or an empty string
        ' when the issue has no property or the property has no such value.
        strSQL &= ", COALESCE((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.EntityKeyID = EP.EntityID And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceZone.ToString & "),'') AS Zone "
        strSQL &= GetServiceIssueListFromClause()
        ' The condition starts with AND because the FROM clause ends in WHERE 1 = 1 followed by a
        ' space; String.Format then simply joins the two parts.
        strSQL2 = "AND I.ServiceManagerIssueID = " & ServiceManagerIssueID.ToString
        strSQL = String.Format("{0}{1}", strSQL, strSQL2)

        rsValues = MySQLHelper.GetDataTable(ConnectionString, strSQL)

        Return rsValues
    End Function

    ''' <summary>
    ''' Public entry point that supplies a connection string; the private overload is called with no
    ''' bridge parameters.
    ''' </summary>
    Function GetGLAccountForServiceManagerCategory(ByVal ConnectionString As String, ClientID As Integer, ServiceManagerCategoryID As Integer) As Integer
        Return GetGLAccountForServiceManagerCategory(ConnectionString, Nothing, ClientID, ServiceManagerCategoryID)
    End Function
    ''' <summary>
    ''' Public entry point that supplies bridge parameters; the private overload is called with no
    ''' connection string.
    ''' </summary>
    Function GetGLAccountForServiceManagerCategory(ByVal BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ServiceManagerCategoryID As Integer) As Integer
        Return GetGLAccountForServiceManagerCategory(Nothing, BridgeParams, ClientID, ServiceManagerCategoryID)
    End Function
    ''' <summary>
    ''' Does the lookup for both public overloads, and DataProvider.GetDataTable receives whichever
    ''' of ConnectionString or BridgeParams the caller filled in.
    ''' </summary>
    Private Function GetGLAccountForServiceManagerCategory(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ServiceManagerCategoryID As Integer) As Integer
        Dim dataHelper As New DataProvider
        Dim strSQL As String
        Dim rsValues As DataTable

        strSQL = "select GLAccountID from ClientServiceManagerCategory where ClientID = " & ClientID.ToString & " and ServiceManagerCategoryId = " & ServiceManagerCategoryID.ToString & " "
        rsValues = dataHelper.GetDataTable(ConnectionString, BridgeParams, strSQL)

        ' Anything other than exactly one row counts as no mapping, so a missing row and duplicate
        ' rows for the same client and category both return -1.
        If rsValues.Rows.Count <> 1 Then
            Return -1
        Else
            ' The column value is converted implicitly to the Integer return type.
            Return rsValues(0)("GLAccountID")
        End If

    End Function

    ''' <summary>
    ''' Builds the shared list query, appends one AND condition for each filter that is set, and
    ''' sorts by zone, property, unit and resident. For StatusID and AssignedUserID, -1 and -2 both
    ''' mean no filter; TurnoverInclusion uses 0 and 1, and any other value adds no category filter.
    ''' </summary>
    Function GetServiceIssuesForFilter(ByVal ConnectionString As String, ByVal ServiceIssueUDFIDReviewedDate As Integer, ByVal ServiceIssueUDFIDType As Integer, ByVal PropertyUDFIDMaintenanceZone As Integer, ByVal TurnoverCategoryID As Integer, Optional ByVal StatusID As Integer = -2, Optional ByVal AssignedUserID As Integer = -2, Optional ByVal ServiceIssueType As String = "", Optional ByVal TurnoverInclusion As Integer = -2, Optional ByVal Reviewed As EnumReviewed = ServiceManager.EnumReviewed.EnumReviewedAll, Optional ByVal OpenClosed As EnumOpenClosed = ServiceManager.EnumOpenClosed.EnumOpenClosedAll, Optional DateFilter As EnumDateFilter = ServiceManager.EnumDateFilter.EnumDateFilterOpen, Optional FromDate As DateTime = Nothing, Optional ToDate As DateTime = Nothing) As DataTable
        Dim strSQL As String
        Dim strSQL2 As String = String.Empty
        Dim MySQLHelper As New MySQLHelper
        Dim rsValues As DataTable
        Dim PFDS As New PFDataSystem
        Dim DateField As String
        strSQL = GetServiceIssueListSelectClause(ServiceIssueUDFIDReviewedDate, ServiceIssueUDFIDType)
        strSQL &= ", COALESCE((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.EntityKeyID = EP.EntityID And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceZone.ToString & "),'') AS Zone "
        strSQL &= GetServiceIssueListFromClause()
        ' -1 or -2 leaves out the status condition.
        If StatusID <> -1 AndAlso StatusID <> -2 Then
            strSQL2 &= "And I.ServiceManagerStatusID = " & StatusID & " "
        End If

        ' Uses the same -1/-2 rule as StatusID, so the default of -2 returns issues for every
        ' assigned user.
        If AssignedUserID <> -1 AndAlso AssignedUserID <> -2 Then
            strSQL2 &= "And I.AssignedToUserID = " & AssignedUserID & " "
        End If

        'If TurnoverInclusion is 0, only show the service issues of the TurnoverCategoryID. If it is 1, show all but the TurnoverCategory
        If TurnoverInclusion = 0 Then
            strSQL2 &= "And I.ServiceManagerCategoryID = " & TurnoverCategoryID & " "
        ElseIf TurnoverInclusion = 1 Then
            strSQL2 &= "And I.ServiceManagerCategoryID <> " & TurnoverCategoryID & " "
        End If

        ' The column is resolved even when no dates are given; it is used only by the FromDate and
        ' ToDate conditions below.
        DateField = ConvertEnumDateFilterToString(DateFilter)

        ' EnumOpenClosedAll matches no Case and so adds no IsClosed condition.
        Select Case OpenClosed
            Case EnumOpenClosed.EnumOpenClosedOpen
                strSQL2 &= "And I.IsClosed = 0 "
            Case EnumOpenClosed.EnumOpenClosedClosed
                strSQL2 &= "And I.IsClosed = 1 "
        End Select

        ' The subquery reads the issue's reviewed-date value and treats a missing row as an empty
        ' string, so "reviewed" means any non-empty stored value.
        If Reviewed <> EnumReviewed.EnumReviewedAll Then
            strSQL2 &= "And Coalesce((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.EntityKeyID = I.ServiceManagerIssueID And UDV.UserDefinedFieldID = " & ServiceIssueUDFIDReviewedDate & "),'') "
            If Reviewed = EnumReviewed.EnumReviewedYes Then
                strSQL2 &= " <> '' "
            Else
                strSQL2 &= " = '' "
            End If
        End If

        If ServiceIssueType <> "" Then
            ' Backslashes are doubled and single quotes doubled before the value is embedded; for
            ' example O'Brien\A becomes O''Brien\\A inside the quoted literal, and the comparison
            ' is an exact match on the type value.
            strSQL2 &= "AND Coalesce((SELECT UDV2.UDFValue From UserDefinedValues UDV2 Where UDV2.EntityKeyID = I.ServiceManagerIssueID And UDV2.UserDefinedFieldID = " & ServiceIssueUDFIDType & "),'') = '" & ServiceIssueType.Replace("\", "\\").Replace("'", "''") & "' "
        End If

        ' A FromDate left at Nothing equals DateTime.MinValue and adds no bound. Date() drops the
        ' time part, so the bound includes the whole From day.
        If FromDate <> Nothing Then
            Dim FromDateString As String = FromDate.ToString("yyyy-MM-dd")
            strSQL2 &= "And Date(I." & DateField & ") >= '" & FromDateString & "' "
        End If


        ' Date() on the column makes the To bound inclusive, so an issue at 23:59 on the To day
        ' still matches.
        If ToDate <> Nothing Then
            Dim ToDateString As String = ToDate.ToString("yyyy-MM-dd")
            strSQL2 &= "AND Date(I." & DateField & ") <= '" & ToDateString & "' "
        End If

        strSQL += strSQL2
        ' Zone, Property, Unit and Resident are all coalesced to empty strings, so rows with no
        ' property or unit sort first.
        strSQL += "Order By Zone, Property, Unit, Resident "

        rsValues = MySQLHelper.GetDataTable(ConnectionString, strSQL)

        Return rsValues

    End Function

    ''' <summary>
    ''' Returns issues that have no row at all for the given user-defined field. A row that stores
    ''' an empty string still counts as present here, unlike the Reviewed filter, which treats an
    ''' empty value as missing; the inner join also leaves out issues without a category.
    ''' </summary>
    Function GetServiceIssuesWithoutUDFValue(ByVal ConnectionString As String, ByVal UDFFieldID As Integer) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim strSQL As String
        Dim rsValues As DataTable
        strSQL = "SELECT I.ServiceManagerIssueID, I.Title, I.ServiceManagerCategoryID, C.NAME From ServiceManagerIssues I " &
        "INNER Join ServiceManagerCategories C ON I.ServiceManagerCategoryID = C.ServiceManagerCategoryID " &
        "Where Not EXISTS( Select * From UserDefinedValues UDV Where UDV.UserDefinedFieldID = " & UDFFieldID.ToString & " And I.ServiceManagerIssueID = UDV.EntityKeyID)"
        rsValues = MySQLHelper.GetDataTable(ConnectionString, strSQL)
        Return rsValues
    End Function


    ''' <summary>
    ''' Delegates to UserDefinedFields.GetUserDefinedFieldComboList for the type field's allowed
    ''' values; nothing is read from this instance.
    ''' </summary>
    Function GetServiceIssuesTypes(ByVal RestURL As String, ByVal APIToken As String, ByVal ServiceIssueTypeUDFID As Integer) As DataTable
        Dim UDF As New UserDefinedFields
        Dim PFDS As New PFDataSystem
        Dim rsValues As DataTable = UDF.GetUserDefinedFieldComboList(RestURL, APIToken, ServiceIssueTypeUDFID)

        Return rsValues
    End Function

    ''' <summary>
    ''' Posts one user-defined value to the issue's UserDefinedValues path. The body is a new
    ''' ServiceManager carrying the field ID, the issue ID as ParentID, and the value.
    ''' </summary>
    Function UpdateUserDefinedField(ByVal RestURL As String, ByVal APIToken As String, ByVal ServiceManagerIssueID As Integer, ByVal UserDefinedFieldID As Integer, ByVal UserDefinedValue As String) As PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim response As New PFDataResponse

        Dim ServiceManagerUserDefinedField As New ServiceManager
        ServiceManagerUserDefinedField.UserDefinedFieldID = UserDefinedFieldID
        ServiceManagerUserDefinedField.ParentID = ServiceManagerIssueID
        ServiceManagerUserDefinedField.Value = UserDefinedValue

        Dim postPath As String = "/ServiceManagerIssues/" & ServiceManagerIssueID.ToString & "/UserDefinedValues"
        ' Json.NET writes every public property of the temporary instance, so the body also
        ' carries the model's defaults, such as empty lists and DateTime.MinValue dates.
        Dim postData As String = JsonConvert.SerializeObject(ServiceManagerUserDefinedField)
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.PostRentManagerData(RestURL, APIToken, postPath, postData)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response
    End Function

    ''' <summary>
    ''' Sets or clears an issue's reviewed value, but only for an issue the SQL side reports as
    ''' closed. It returns -2 when the issue is not found and -1 when it is still open, and
    ''' otherwise passes on the REST response.
    ''' </summary>
    Function UpdateReviewedFlag(ByVal RestURL As String, ByVal APIToken As String, ByVal ConnectionString As String, ByVal ServiceManagerIssueID As Integer, ByVal ServiceIssueUDFIDReviewed As Integer, ByVal ServiceIssueUDFIDType As Integer, ByVal PropertyUDFIDMaintenanceZone As Integer, ByVal ReviewedDate As Date) As PFDataResponse
        Dim PFDS As New PFDataSystem
        Dim Value As String
        Dim response As New PFDataResponse

        ' A ReviewedDate of Nothing stores an empty string, which the Reviewed filters read as not
        ' reviewed; other dates are formatted with the current culture's default ToString.
        If ReviewedDate <> Nothing Then
            Value = ReviewedDate.ToString
        Else
            Value = ""
        End If

        ' The reviewed field ID is passed in the reviewed-date position, where it only feeds the
        ' Reviewed column of the lookup; the decision below uses the row count and IsClosed alone.
        Dim Table As DataTable = GetServiceIssue(ConnectionString, ServiceManagerIssueID, ServiceIssueUDFIDReviewed, ServiceIssueUDFIDType, PropertyUDFIDMaintenanceZone)

        If Table.Rows.Count = 1 Then
            ' IsClosed comes back from the database as a numeric or boolean value and is converted
            ' implicitly, so 1 means closed.
            If Table(0).Item("IsClosed") Then
                response = UpdateUserDefinedField(RestURL, APIToken, ServiceManagerIssueID, ServiceIssueUDFIDReviewed, Value)
            Else
                response.ReturnCode = -1
                response.ErrorMessage = "Cannot mark a service issue as Reviewed until it has been closed."
            End If
        Else
            response.ReturnCode = -2
            response.ErrorMessage = "Service issue " & ServiceManagerIssueID.ToString & " does not exist."
        End If

        Return response
    End Function

    ''' <summary>
    ''' True only when the shared lookup returns at least one row whose ServiceManagerIssueID is
    ''' numeric; rows lost through the lookup's inner joins make an existing issue report False.
    ''' </summary>
    Function ServiceIssueExists(ByVal ConnectionString As String, ByVal ServiceManagerIssueID As Integer, ByVal ServiceIssueUDFIDReviewedDate As Integer, ByVal ServiceIssueUDFIDType As Integer, ByVal PropertyUDFIDMaintenanceZone As Integer) As Boolean
        Dim Table As DataTable = GetServiceIssue(ConnectionString, ServiceManagerIssueID, ServiceIssueUDFIDReviewedDate, ServiceIssueUDFIDType, PropertyUDFIDMaintenanceZone)

        If Table.Rows.Count > 0 Then
            If IsNumeric(Table(0).Item("ServiceManagerIssueID")) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the run of digits right after the first # in a memo, so "Paid for #482, thanks" gives
    ''' 482 and "#12a" gives 12. Results: -1 when there is no #, -2 when # is the last character,
    ''' and -3 when no digit follows it, as in "# 5". A Nothing memo throws on IndexOf.
    ''' </summary>
    Function ExtractServiceIssueFromMemo(ByVal Memo As String) As Integer
        Dim Pound As Integer
        Dim StartPosition As Integer
        Dim KeepGoing As Boolean
        Dim Character As Char
        Dim Length As Integer
        Dim Value As String
        Dim Output As Integer

        ' Only the first # is looked at; in "#x #7" the search stops at "x" and returns -3 without
        ' trying the second #.
        Pound = Memo.IndexOf("#")


        If Pound < 0 Then
            Return -1
        End If

        'We know there is an "#" in the string
        Length = Memo.Length
        If Pound + 1 = Length Then
            'The # is the last character in the memo
            Return -2
        Else
            StartPosition = Pound + 1
            Value = ""
            ' Checks one character per pass and stops at the first non-digit or at the end of the
            ' string; StartPosition is always below Length on entry because the -2 case was
            ' handled above.
            Do
                Character = Memo.Chars(StartPosition)
                If IsNumeric(Character) Then
                    KeepGoing = True
                    Value &= Character
                Else
                    KeepGoing = False
                End If
                StartPosition += 1
            Loop While KeepGoing = True And StartPosition < Length

            If Value.Length <= 0 Then
                Return -3
            Else
                ' Digit runs longer than Int32 allows, such as "#99999999999", make
                ' Convert.ToInt32 throw an OverflowException instead of returning a code.
                Output = Convert.ToInt32(Value)
            End If

            Return Output
        End If

    End Function

    ''' <summary>
    ''' The column order is a contract. Callers append Zone as column 27 and sort by ordinals, so
    ''' GetServiceIssuesForUser's ORDER BY 27, 10, 12, 8, 1 means Zone, Property, Unit, Category,
    ''' ServiceManagerIssueID. Inserting or removing a column here moves those sort keys. Each
    ''' coalesce turns a missing property, unit, tenant or vendor into -1 or an empty string.
    ''' </summary>
    Private Function GetServiceIssueListSelectClause(ByVal ServiceIssueUDFIDReviewedDate As Integer, ByVal ServiceIssueUDFIDType As Integer) As String
        Dim SQL As String

        SQL = "SELECT I.ServiceManagerIssueID, I.IsClosed, I.Title, I.Description, U.username as User, S.Name as Status, C.ServiceManagerCategoryID, C.NAME AS Category, coalesce(EP.EntityID, -1) as PropertyID, coalesce(EP.shortname, '') AS Property, coalesce(EU.SubEntityID, -1) as UnitID, Coalesce(EU.NAME, '') AS Unit, coalesce(A.AccountID, -1) as TenantID, Coalesce(A.NAME, '') AS Resident, I.AssignedOpenDate, I.ScheduledDate, I.DueDate, I.AssignedClosedDate, " &
            "COALESCE((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.EntityKeyID = I.ServiceManagerIssueID And UDV.UserDefinedFieldID = " & ServiceIssueUDFIDReviewedDate.ToString & "),'') AS Reviewed, " &
            "coalesce(A2.Name, '') As Vendor, " &
            "COALESCE(( SELECT UDV2.UDFValue From UserDefinedValues UDV2 Where UDV2.EntityKeyID = I.ServiceManagerIssueID And UDV2.UserDefinedFieldID = " & ServiceIssueUDFIDType.ToString & "),'') AS Type, S.ServiceManagerStatusID, U.UserID, coalesce(A2.AccountID, -1) as VendorID, P.ServiceManagerPriorityID, P.Name as Priority "
        Return SQL
    End Function

    ''' <summary>
    ''' The inner joins drop issues that lack a matching status, category, assigned user or
    ''' priority, while property, unit, tenant, vendor and project are optional left joins. The
    ''' closing WHERE 1 = 1 with a trailing space lets callers append AND conditions directly.
    ''' </summary>
    Private Function GetServiceIssueListFromClause() As String
        Dim SQL As String

        SQL = "FROM ServiceManagerIssues I " &
            "INNER JOIN ServiceManagerStatuses S ON I.ServiceManagerStatusID = S.ServiceManagerStatusID " &
            "INNER JOIN ServiceManagerCategories C ON I.servicemanagercategoryid = C.servicemanagercategoryid " &
            "LEFT outer JOIN entities EP ON I.EntityID = EP.EntityID " &
            "LEFT outer JOIN subentities EU ON I.subentityid = EU.subentityid " &
            "LEFT OUTER JOIN accounts A ON I.accountID = A.accountID " &
            "LEFT OUTER JOIN accounts A2 ON I.PayeeAccountID = A2.AccountID " &
            "INNER JOIN Users U ON I.assignedtouserid = U.userid " &
            "INNER JOIN ServiceManagerPriorities P ON I.ServiceManagerPriorityID = P.ServiceManagerPriorityID " &
            "LEFT OUTER JOIN ServiceManagerProjects PR ON I.ServiceManagerProjectID = PR.ServiceManagerProjectID " &
            "WHERE 1 = 1 "
        Return SQL

    End Function

    ''' <summary>
    ''' Lists active, non-group users who hold the given role, each with closed-issue counts and
    ''' hours for EndDate alone (the Day columns) and for StartDate through EndDate (the Week
    ''' columns). Hour sums come back NULL when a user has no matching time rows, since SQL SUM over
    ''' no rows is NULL. The join to Users through UR.RoleID requires the role ID to exist as a
    ''' Users row.
    ''' </summary>
    Function GetServiceTechScoreBoard(ByVal ConnectionString As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal ServiceTechRoleID As Integer) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper

        strSQL = "SELECT U.UserName, " &
                 " (SELECT COUNT(I.ServiceManagerIssueID) From ServiceManagerIssues I Where I.AssignedToUserID = U.UserID And DATE(I.AssignedClosedDate) >= '" & EndDate.ToString("yyyy-MM-dd") & "' And DATE(I.AssignedClosedDate) <= '" & EndDate.ToString("yyyy-MM-dd") & "') AS ClosedForDay, " &
                 "(SELECT SUM(TT.Hours) From ServiceManagerTechTimes TT Where TT.UserID = U.UserID And DATE(TT.CheckInTime) >= '" & EndDate.ToString("yyyy-MM-dd") & "' And DATE(TT.CheckOutTime) <= '" & EndDate.ToString("yyyy-MM-dd") & "') AS HoursForDay, " &
                 "(SELECT COUNT(I.ServiceManagerIssueID) From ServiceManagerIssues I Where I.AssignedToUserID = U.UserID And DATE(I.AssignedClosedDate) >= '" & StartDate.ToString("yyyy-MM-dd") & "' And DATE(I.AssignedClosedDate) <= '" & EndDate.ToString("yyyy-MM-dd") & "') AS ClosedForWeek, " &
                 "(SELECT SUM(TT.Hours) From ServiceManagerTechTimes TT Where TT.UserID = U.UserID And DATE(TT.CheckInTime) >= '" & StartDate.ToString("yyyy-MM-dd") & "' And DATE(TT.CheckOutTime) <= '" & EndDate.ToString("yyyy-MM-dd") & "') AS HoursForWeek " &
                 "From Users U " &
                 "INNER Join UserRoles UR ON U.UserID = UR.UserID " &
                 "INNER Join Users R ON R.UserID = UR.RoleID " &
                 "WHERE U.IsActive = 1 And U.IsGroup = 0 And UR.RoleID = " & ServiceTechRoleID.ToString &
                 " ORDER BY U.UserName "

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)

    End Function

    ''' <summary>
    ''' Posts one history note under the issue named by History.ParentID, so ParentID must be set
    ''' before the call.
    ''' </summary>
    Function AddServiceIssueHistoryNote(ByVal RestURL As String, ByVal APIToken As String, ByVal History As History) As PFDataResponse
        Dim response As New PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper


        Dim JSONSetting As New Newtonsoft.Json.JsonSerializerSettings
        ' With DateTimeZoneHandling.Unspecified, Json.NET writes DateTime values without
        ' converting them to or from UTC, so dates go out as they are held in memory.
        JSONSetting.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

        Dim postBody As String = JsonConvert.SerializeObject(History, JSONSetting)
        Dim postPath As String = "/ServiceManagerIssues/" & History.ParentID.ToString & "/HistoryNotes"
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.PostRentManagerData(RestURL, APIToken, postPath, postBody)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response
    End Function

    ''' <summary>
    ''' Deletes one note, chosen by HistoryID through the ids query parameter, under the issue given
    ''' by History.ParentID.
    ''' </summary>
    Function DeleteServiceIssueHistoryNote(ByVal RestURL As String, ByVal APIToken As String, ByVal History As History) As PFDataResponse

        Dim response As New PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim rentManagerResponse As RMAPIResponse
        Dim deletePath As String

        deletePath = "/ServiceManagerIssues/" & History.ParentID & "/HistoryNotes?ids=" & History.HistoryID.ToString
        rentManagerResponse = rentManagerDAL.DeleteRentManagerData(RestURL, APIToken, deletePath)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response
    End Function

    ''' <summary>
    ''' Deletes by ID with no deleteOptions; the overload further down adds the three Ignore flags.
    ''' </summary>
    Function DeleteServiceIssue(ByVal RestURL As String, ByVal APIToken As String, ByVal IssueID As Integer) As PFDataResponse
        Dim response As New PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper

        Dim deletePath As String = "/ServiceManagerIssues/" & IssueID.ToString
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.DeleteRentManagerData(RestURL, APIToken, deletePath)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response

    End Function

    ''' <summary>
    ''' Posts this instance to the collection path as a save. FieldsToSave is passed unchanged as
    ''' the fields parameter, and UserDefinedValues is always named in embeds.
    ''' </summary>
    Function EditServiceIssue(ByVal RestURL As String, ByVal APIToken As String, ByVal FieldsToSave As String) As PFDataResponse
        Dim response As New PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim JSONSetting As New Newtonsoft.Json.JsonSerializerSettings
        JSONSetting.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

        Dim postBody As String = JsonConvert.SerializeObject(Me, JSONSetting)
        Dim postPath As String = "/ServiceManagerIssues?embeds=UserDefinedValues&fields=" & FieldsToSave
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.PostRentManagerData(RestURL, APIToken, postPath, postBody)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response
    End Function

    ''' <summary>
    ''' Same request as EditServiceIssue, but the body is a JSON array of every issue in the list,
    ''' sent in one call and handled with one response.
    ''' </summary>
    Function EditServiceIssues(ByVal RestURL As String, ByVal APIToken As String, ByVal ServiceIssues As List(Of ServiceManager), ByVal FieldsToSave As String) As PFDataResponse
        Dim response As New PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim JSONSetting As New Newtonsoft.Json.JsonSerializerSettings
        JSONSetting.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

        Dim postBody As String = JsonConvert.SerializeObject(ServiceIssues, JSONSetting)
        Dim postPath As String = "/ServiceManagerIssues?embeds=UserDefinedValues&fields=" & FieldsToSave
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.PostRentManagerData(RestURL, APIToken, postPath, postBody)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response
    End Function
    ''' <summary>
    ''' Posts this instance as a new issue, naming each non-empty child collection in the embeds
    ''' parameter so those rows go with the issue.
    ''' </summary>
    Function CreateServiceIssue(ByVal RestURL As String, ByVal APIToken As String) As PFDataResponse
        Dim response As New PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim postPath As String

        postPath = "/ServiceManagerIssues/"
        ' The sum guarantees that at least one name ending in a comma is appended below, which the
        ' Left call relies on when it trims one character.
        If (UserDefinedValues.Count + ServiceManagerIssueLinkedProperties.Count + ServiceManagerIssueLinkedUnits.Count + ServiceManagerIssueLinkedTenants.Count + HistoryNotes.Count + ServiceManagerIssueLinkedProspects.Count) > 0 Then
            postPath &= "?embeds="
            If UserDefinedValues.Count > 0 Then postPath &= "UserDefinedValues,"
            If ServiceManagerIssueLinkedProperties.Count > 0 Then postPath &= "ServiceManagerIssueLinkedProperties,"
            If ServiceManagerIssueLinkedUnits.Count > 0 Then postPath &= "ServiceManagerIssueLinkedUnits,"
            If ServiceManagerIssueLinkedTenants.Count > 0 Then postPath &= "ServiceManagerIssueLinkedTenants,"
            If ServiceManagerIssueLinkedProspects.Count > 0 Then postPath &= "ServiceManagerIssueLinkedProspects,"
            If HistoryNotes.Count > 0 Then postPath &= "HistoryNotes,"
            ' Removes the trailing comma, so two user-defined values plus one history note produce
            ' "/ServiceManagerIssues/?embeds=UserDefinedValues,HistoryNotes".
            postPath = Left(postPath, Len(postPath) - 1)
        End If

        Dim JSONSetting As New Newtonsoft.Json.JsonSerializerSettings
        JSONSetting.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

        Dim postBody As String = JsonConvert.SerializeObject(Me, JSONSetting)
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.PostRentManagerData(RestURL, APIToken, postPath, postBody)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response
    End Function

    ''' <summary>
    ''' Lists active users in the role with NumIssues counting their open issues; users with none
    ''' show 0, and rows are sorted by "LastName, FirstName".
    ''' </summary>
    Function GetUsersAndServiceIssueCountForRole(ByVal ConnectionString As String, ByVal RoleID As Integer) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper

        strSQL = "SELECT U.UserID, UR.RoleID, U.UserName, U.FirstName, U.LastName, U.Email, CONCAT(U.LastName, ', ', U.FirstName) AS FullName, " &
                 "(SELECT COUNT(*) From servicemanagerissues I Where I.AssignedToUserID = U.UserID And I.IsClosed = 0) AS NumIssues " &
                  "From UserRoles UR INNER Join users U ON UR.userID = U.UserID WHERE U.IsActive = 1 And UR.RoleID = " & RoleID.ToString & " " &
                "ORDER BY FullName "

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)

    End Function

    ''' <summary>
    ''' Lists one user's issues with Zone as column 27 and total tech Hours as column 28. Hours is
    ''' NULL when no time has been logged, and OpenServiceIssuesOnly limits the list to IsClosed =
    ''' 0.
    ''' </summary>
    Function GetServiceIssuesForUser(ByVal ConnectionString As String, ByVal UserID As Integer, ByVal ServiceIssueUDFIDReviewedDate As Integer, ByVal ServiceIssueUDFIDType As Integer, ByVal PropertyUDFIDMaintenanceZone As Integer, Optional ByVal OpenServiceIssuesOnly As Boolean = True) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper

        strSQL = GetServiceIssueListSelectClause(ServiceIssueUDFIDReviewedDate, ServiceIssueUDFIDType)
        strSQL &= ", COALESCE((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.EntityKeyID = EP.EntityID And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceZone.ToString & "),'') AS Zone "
        strSQL &= ", (Select sum(TT.Hours) from ServiceManagerTechTimes TT Where TT.ServiceManagerIssueID = I.ServiceManagerIssueID) as Hours "
        strSQL &= GetServiceIssueListFromClause()

        strSQL &= "AND I.AssignedToUserID = " & UserID.ToString & " " &
            If(OpenServiceIssuesOnly, "AND I.IsClosed = 0 ", "")
        ' Ordinals refer to the select clause order: Zone, Property, Unit, Category, then issue
        ' ID.
        strSQL &= "ORDER BY 27, 10, 12, 8, 1"

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function
    ''' <summary>
    ''' Lists open issues assigned to any of the given user IDs. TurnoverInclusion follows the same
    ''' 0/1 rule as GetServiceIssuesForFilter; its default of -1 adds no category filter.
    ''' </summary>
    Function GetOpenUnAssignedServiceIssues(ByVal ConnectionString As String, ByVal ServiceIssueUDFIDReviewedDate As Integer, ByVal ServiceIssueUDFIDType As Integer, ByVal UnassignedServiceIssueUserIDs As String, ByVal PropertyUDFIDMaintenanceZone As Integer, ByVal TurnoverCategoryID As Integer, Optional ByVal IncludeOfficeType As Boolean = False, Optional ByVal TurnoverInclusion As Integer = -1) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper

        strSQL = GetServiceIssueListSelectClause(ServiceIssueUDFIDReviewedDate, ServiceIssueUDFIDType)
        strSQL &= ", COALESCE((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.EntityKeyID = EP.EntityID And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceZone.ToString & "),'') AS Zone "
        strSQL &= GetServiceIssueListFromClause()
        ' UnassignedServiceIssueUserIDs is pasted into IN (...) as given, so it must be a
        ' comma-separated list of numeric IDs; an empty string yields invalid SQL.
        strSQL &= "AND I.AssignedToUserID IN (" & UnassignedServiceIssueUserIDs & ") AND I.IsClosed = 0 "
        If TurnoverInclusion = 0 Then
            strSQL &= "AND I.ServiceManagerCategoryID = " & TurnoverCategoryID & " "
        ElseIf TurnoverInclusion = 1 Then
            strSQL &= "AND I.ServiceManagerCategoryID <> " & TurnoverCategoryID & " "
        End If


        ' By default, issues whose type value is exactly 'Office' are left out; a missing type
        ' becomes '' and is kept.
        If IncludeOfficeType = False Then
            strSQL &= "AND Coalesce((SELECT UDV2.UDFValue From UserDefinedValues UDV2 Where UDV2.EntityKeyID = I.ServiceManagerIssueID And UDV2.UserDefinedFieldID = " & ServiceIssueUDFIDType & "),'') <> 'Office' "
        End If
        strSQL &= "ORDER BY 27, 10, 12, 8, 1"

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function

    ''' <summary>
    ''' Lists the issues linked through MakeReadyPostItems to one make-ready post, in action
    ''' SortOrder and then issue ID order. Note that alias A is the payee vendor and A2 the resident
    ''' here, the reverse of the shared FROM clause.
    ''' </summary>
    Function GetServiceIssuesForMakeReadyUnit(ByVal ConnectionString As String, ByVal MakeReadyPostID As Integer, ByVal ServiceIssueUDFIDType As Integer, ByVal MaintenanceMakeReadyActionIDs As String, ByVal WhichMakeReadyActionIDsToUse As MakeReady.MakeReadyActionIDsToUse, Optional ByVal OpenServiceIssuesOnly As Boolean = False) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper

        strSQL = "Select I.ServiceManagerIssueID, MP.MakeReadyPostID, MPI.MakeReadyTemplateItemID, MRA.MakeReadyActionID, I.Title, U.UserID, I.ServiceManagerStatusID, I.ServiceManagerCategoryID, I.Description, U.UserName as User, s.Name As Status, (Select Sum(TT.Hours ) From ServiceManagerTechTimes TT Where TT.ServiceManagerIssueID = I.ServiceManagerIssueID) As Hours, I.ScheduledDate, I.DueDate, I.AssignedClosedDate, coalesce(I.EntityID, -1) As PropertyID, coalesce(EP.ShortName, '') As Property, coalesce(I.SubEntityID, -1) As UnitID, coalesce(EU.Name, '') As Unit, coalesce(I.AccountID, -1) As TenantID, coalesce(A2.Name, '') As Resident, coalesce(I.PayeeAccountID, -1) As VendorID, coalesce(A.Name, '') As Vendor, COALESCE(( Select UDV2.UDFValue From UserDefinedValues UDV2 Where UDV2.EntityKeyID = I.ServiceManagerIssueID And UDV2.UserDefinedFieldID = " & ServiceIssueUDFIDType.ToString & "),'') AS Type, P.ServiceManagerPriorityID, P.Name as Priority From MakeReadyPostItems MPI " &
                  "INNER Join MakeReadyPosts MP ON MPI.MakeReadyPostID = MP.MakeReadyPostID " &
                  "INNER Join MakeReadyActions MRA ON MPI.MakeReadyActionID = MRA.MakeReadyActionID " &
                  "INNER Join ServiceManagerIssues I ON MPI.ServiceIssueID = I.ServiceManagerIssueID " &
                  "INNER Join Users U ON I.AssignedToUserID = U.UserID " &
                  "INNER Join ServiceManagerStatuses S ON I.ServiceManagerStatusID = S.ServiceManagerStatusID " &
                  "Left OUTER JOIN Accounts A On I.PayeeAccountID = A.AccountID " &
                  "LEFT outer JOIN entities EP ON I.EntityID = EP.EntityID " &
                  "LEFT outer JOIN subentities EU ON I.subentityid = EU.subentityid " &
                  "LEFT OUTER JOIN accounts A2 ON I.accountID = A2.accountID " &
                  "INNER JOIN ServiceManagerPriorities P ON I.ServiceManagerPriorityID = P.ServiceManagerPriorityID " &
                  "WHERE MP.MakeReadyPostID = " & MakeReadyPostID.ToString & " "

        ' Both adds no action filter, NonMaintenance keeps actions not in the given ID list, and
        ' any other value keeps only actions in it; the list is pasted into IN (...) as given.
        If Not WhichMakeReadyActionIDsToUse = MakeReady.MakeReadyActionIDsToUse.Both Then
            strSQL &= "And MPI.MakeReadyActionID " & If(WhichMakeReadyActionIDsToUse = MakeReady.MakeReadyActionIDsToUse.NonMaintenance, "not", String.Empty) & " In (" & MaintenanceMakeReadyActionIDs & ") "
        End If

        If OpenServiceIssuesOnly Then
            ' Open is judged here by a null AssignedClosedDate, not by IsClosed as in the other
            ' list methods.
            strSQL &= "And I.AssignedClosedDate Is NULL "
        End If

        strSQL &= "ORDER BY MRA.SortOrder, I.ServiceManagerIssueID "

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function

    ''' <summary>
    ''' Returns one row for the post, holding Closed (linked issues with IsClosed = 1) and Total
    ''' (all linked issues). The action filter is added to both subqueries, so the two counts always
    ''' cover the same action set; a post ID with no row returns no rows.
    ''' </summary>
    Function GetMaintenanceOpenAndTotalServiceIssueCountForMakeReadyUnit(ByVal ConnectionString As String, ByVal MakeReadyPostID As Integer, ByVal MaintenanceMakeReadyActionIDs As String, ByVal WhichMakeReadyActionIDsToUse As MakeReady.MakeReadyActionIDsToUse) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper

        strSQL = "Select MP.MakeReadyPostID, MP.UnitID, " &
                "(Select COUNT(*) From MakeReadyPostItems MPI " &
                  "INNER Join MakeReadyPosts MP2 On MPI.MakeReadyPostID = MP2.MakeReadyPostID " &
                  "INNER Join ServiceManagerIssues I On MPI.ServiceIssueID = I.ServiceManagerIssueID " &
                  "WHERE I.IsClosed = 1 "
        ' This condition is inserted inside the Closed subquery before its closing parenthesis, so
        ' the order of these appends has to stay as it is.
        If Not WhichMakeReadyActionIDsToUse = MakeReady.MakeReadyActionIDsToUse.Both Then
            strSQL &= "AND MPI.MakeReadyActionID " & If(WhichMakeReadyActionIDsToUse = MakeReady.MakeReadyActionIDsToUse.NonMaintenance, "not", String.Empty) & " In (" & MaintenanceMakeReadyActionIDs & ") "
        End If
        strSQL &= "And MP2.MakeReadyPostID = " & MakeReadyPostID.ToString & ") As Closed, " &
                  "(Select COUNT(*) From MakeReadyPostItems MPI " &
                  "INNER Join MakeReadyPosts MP2 On MPI.MakeReadyPostID = MP2.MakeReadyPostID " &
                  "INNER Join ServiceManagerIssues I On MPI.ServiceIssueID = I.ServiceManagerIssueID " &
                  "WHERE MP2.MakeReadyPostID = " & MakeReadyPostID.ToString & " "
        If Not WhichMakeReadyActionIDsToUse = MakeReady.MakeReadyActionIDsToUse.Both Then
            strSQL &= "AND MPI.MakeReadyActionID " & If(WhichMakeReadyActionIDsToUse = MakeReady.MakeReadyActionIDsToUse.NonMaintenance, "not", String.Empty) & " In (" & MaintenanceMakeReadyActionIDs & ") "
        End If
        ' Closes the Total subquery; the outer query reads MakeReadyPosts only to carry the post
        ' and unit IDs.
        strSQL &= ") as Total " &
                  "From MakeReadyPosts MP " &
                  "Where MP.MakeReadyPostID = " & MakeReadyPostID.ToString & " "

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)

    End Function

    ''' <summary>
    ''' Returns every column of issues whose chosen date falls on or between the two days; Date()
    ''' removes times, so both ends include the whole day.
    ''' </summary>
    Function GetServiceIssuesForDateRange(ByVal ConnectionString As String, ByVal DateFilter As EnumDateFilter, ByVal FromDate As DateTime, ByVal ToDate As DateTime) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper
        Dim strFromDate As String = FromDate.ToString("yyyy-MM-dd")
        Dim strToDate As String = ToDate.ToString("yyyy-MM-dd")
        Dim FilterAs As String = ConvertEnumDateFilterToString(DateFilter)


        strSQL = "Select * from servicemanagerissues I Where Date(I." & FilterAs & ") >= '" & strFromDate & "' AND Date(I." & FilterAs & ") <= '" & strToDate & "' "
        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function

    ''' <summary>
    ''' Maps each enum value to its column constant; a value outside the four defined members
    ''' returns an empty string.
    ''' </summary>
    Function ConvertEnumDateFilterToString(ByVal DateFilter As EnumDateFilter) As String
        Select Case DateFilter
            Case EnumDateFilter.EnumDateFilterOpen
                Return DBColumnAssignedOpenDate
            Case EnumDateFilter.EnumDateFilterClose
                Return DBColumnAssignedClosedDate
            Case EnumDateFilter.EnumDateFilterDue
                Return DBColumnDueDate
            Case EnumDateFilter.EnumDateFilterScheduled
                Return DBColumnScheduledDate
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Runs the shared list query for one project without the Zone column, so ordinal sorts that
    ''' depend on Zone do not apply here.
    ''' </summary>
    Function GetServiceIssuesForProject(ByVal ConnectionString As String, ByVal ProjectID As Integer, ByVal ServiceIssueUDFIDReviewedDate As Integer, ByVal ServiceIssueUDFIDType As Integer) As DataTable
        Dim strSQL As String
        Dim MySQLHelper As New MySQLHelper

        strSQL = GetServiceIssueListSelectClause(ServiceIssueUDFIDReviewedDate, ServiceIssueUDFIDType)
        strSQL &= GetServiceIssueListFromClause()

        strSQL &= "AND I.ServiceManagerProjectID = " & ProjectID.ToString & " "

        ' Ordinal 1 is ServiceManagerIssueID.
        strSQL &= "ORDER BY 1 "

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function


    ''' <summary>
    ''' Posts an empty body to the issue's CreateAndLinkVendorBills action and returns the processed
    ''' response.
    ''' </summary>
    Function CreateAndLinkVendorBills(ByVal RestURL As String, ByVal APIToken As String, ByVal IssueID As Integer) As PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper

        Dim response As New PFDataResponse
        Dim postPath As String
        Dim postBody As String = String.Empty

        postPath = "/ServiceManagerIssues/" & IssueID.ToString & "/CreateAndLinkVendorBills"
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.PostRentManagerData(RestURL, APIToken, postPath, postBody)
        response.ProcessRMAPIError(rentManagerResponse, False)
        Return response

    End Function

    ''' <summary>
    ''' Passes the processed response, including a failed one, to
    ''' UserDefinedFields.CreateUserDefinedFieldDatatable, which builds the table.
    ''' </summary>
    Function GetUserDefinedFields(ByVal RestURL As String, ByVal APIToken As String) As DataTable
        Dim rentManagerDAL As New RentManagerAPIHelper

        Dim getPath As String = "/ServiceManagerIssues/UserDefinedFields"
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.GetRentManagerData(RestURL, APIToken, getPath)
        Dim response As New PFDataResponse
        response.ProcessRMAPIError(rentManagerResponse, False)

        Dim UserDefinedField As New UserDefinedFields
        Return UserDefinedField.CreateUserDefinedFieldDatatable(response)

    End Function

    ''' <summary>
    ''' Searches the REST API for the issues assigned to the given users and returns only
    ''' AssignedToUserID and Title, raw in the response.
    ''' </summary>
    Function GetServiceIssuesForUsers(ByVal RestURL As String, ByVal APIToken As String, ByVal UserList As List(Of Users), Optional ByVal OpenServiceIssuesOnly As Boolean = True) As PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        Dim rentManagerResponse As RMAPIResponse
        Dim getPath As String


        ' An empty list returns a new, unprocessed response without calling the API.
        If UserList.Count <= 0 Then
            Return response
        End If

        ' Conditions are separated by ";", so with open-only set and users 4 and 9 the filter
        ' reads "IsClosed,eq,false;AssignedToUserID,in,(4,9)", given that ConvertUserListToString
        ' returns "4,9".
        getPath = "/ServiceManagerIssues/Search?filterExpression=" & If(OpenServiceIssuesOnly, "IsClosed,eq,false;", String.Empty) & "AssignedToUserID,in,(" & Users.ConvertUserListToString(UserList) & ")&fields=AssignedToUserID,Title"
        rentManagerResponse = rentManagerDAL.GetRentManagerData(RestURL, APIToken, getPath)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response

    End Function

    ''' <summary>
    ''' Builds a REST search from the filter object as three strings (filterExpression, fields,
    ''' embeds), each assembled from optional segments with its trailing separator trimmed, and
    ''' returns the result typed as ServiceManager.
    ''' </summary>
    Public Function GetServiceIssues(ByVal RestURL As String, ByVal APIToken As String, ByVal Filter As ServiceIssueFilterParameters) As PFDataResponse(Of ServiceManager)
        Dim sqlWhereSegment As String = String.Empty

        If Filter.ServiceManagerIssuesIDs IsNot Nothing AndAlso Filter.ServiceManagerIssuesIDs.Count > 0 Then
            sqlWhereSegment = "ServiceManagerIssueID,in,(" & String.Join(",", Filter.ServiceManagerIssuesIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If
        Dim ProspectSegment As String = String.Empty

        If Filter.ProspectIDs IsNot Nothing AndAlso Filter.ProspectIDs.Count > 0 Then
            ProspectSegment = "ServiceManagerIssueLinkedProspects.ProspectID,in,(" & String.Join(",", Filter.ProspectIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        Dim sqlWhereAssignedOpenDateFromSegment As String = String.Empty
        If Filter.FromAssignedOpenDate <> Nothing Then
            sqlWhereAssignedOpenDateFromSegment = "AssignedOpenDate,ge," & Filter.FromAssignedOpenDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim sqlWhereAssignedOpenDateToSegment As String = String.Empty
        If Filter.ToAssignedOpenDate <> Nothing Then
            ' The To bound becomes "less than the next day", so a To date of day D matches every
            ' time on D; using le D would drop anything after midnight.
            sqlWhereAssignedOpenDateToSegment = "AssignedOpenDate,lt," & Filter.ToAssignedOpenDate.AddDays(1).ToString("yyyy-MM-dd") & ";"
        End If

        Dim sqlWhereAssignedClosedDateFromSegment As String = String.Empty
        If Filter.FromAssignedClosedDate <> Nothing Then
            sqlWhereAssignedClosedDateFromSegment = "AssignedCloseDate,ge," & Filter.FromAssignedClosedDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim sqlWhereAssignedClosedDateToSegment As String = String.Empty
        If Filter.ToAssignedClosedDate <> Nothing Then
            sqlWhereAssignedClosedDateToSegment = "AssignedCloseDate,lt," & Filter.ToAssignedClosedDate.AddDays(1).ToString("yyyy-MM-dd") & ";"
        End If

        Dim sqlWhereIsClosedSegment As String = String.Empty
        If Filter.IsClosed.HasValue Then
            sqlWhereIsClosedSegment = "IsClosed,eq,"
            ' Nullable(Of Boolean).ToString gives "True" or "False".
            sqlWhereIsClosedSegment &= Filter.IsClosed.ToString & ";"
        End If

        Dim sqlWhereUserSegment As String = String.Empty
        If Filter.AssignedToUserIDs IsNot Nothing AndAlso Filter.AssignedToUserIDs.Count > 0 Then
            sqlWhereUserSegment = "AssignedToUserID,in,(" & String.Join(",", Filter.AssignedToUserIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        ' The segments are joined in a fixed order and the final ";" is trimmed, so IDs 5 and 9
        ' with IsClosed False give "IsClosed,eq,False;ServiceManagerIssueID,in,(5,9)"; with no
        ' filters set the expression is empty.
        Dim sqlWhereClause As String = (ProspectSegment & sqlWhereAssignedOpenDateFromSegment & sqlWhereAssignedOpenDateToSegment & sqlWhereAssignedClosedDateFromSegment & sqlWhereAssignedClosedDateToSegment & sqlWhereIsClosedSegment & sqlWhereSegment & sqlWhereUserSegment).TrimEnd(";"c)

        ' Base fields always go out. Each Include flag adds a nested field list in the form
        ' Name(sub,fields), and the trailing comma is trimmed just below.
        Dim sqlServiceManagerIssueFieldDisplay As String = "ServiceManagerIssueID,AssignedToUserID,AssignedOpenDate,AssignedCloseDate,CategoryID,Description,DueDate,IsClosed,PriorityID,ScheduledDate,Title,Hours,StatusID," &
                If(Filter.IncludePropertyInfo, "ServiceManagerIssueLinkedProperties(ServiceManagerIssueLinkedPropertyID,PropertyID,Property.PropertyID,Property.ShortName,Property.Name),", String.Empty) &
                If(Filter.IncludeUnitInfo, "ServiceManagerIssueLinkedUnits(ServiceManagerIssueLinkedUnitID,UnitID,Unit.UnitID,Unit.Name),", String.Empty) &
                If(Filter.IncludeAssignedToUserInfo, "AssignedToUser(UserID,Username,Lastname,Firstname,Name),", String.Empty) &
                If(Filter.IncludeProspectInfo, "ServiceManagerIssueLinkedProspects(ServiceManagerIssueLinkedProspectID,ProspectID,Prospect.ProspectID,Prospect.Name),", String.Empty) &
                If(Filter.IncludeCategoryInfo, "Category(ServiceManagerCategoryID,Name,SortOrder,IsActive),", String.Empty) &
                If(Filter.IncludeTenantInfo, "ServiceManagerIssueLinkedTenants(ServiceManagerIssueLinkedTenantID,TenantID,Tenant.TenantID,Tenant.Name),", String.Empty)

        sqlServiceManagerIssueFieldDisplay = sqlServiceManagerIssueFieldDisplay.TrimEnd(","c)

        Dim sqlServiceManagerIssueEmbeds As String = String.Empty
        ' Embeds mirror the Include flags, so every nested field group requested above has a
        ' matching embed path.
        sqlServiceManagerIssueEmbeds = (If(Filter.IncludePropertyInfo, "ServiceManagerIssueLinkedProperties.Property,", String.Empty) &
            If(Filter.IncludeUnitInfo, "ServiceManagerIssueLinkedUnits.Unit,", String.Empty) &
            If(Filter.IncludeAssignedToUserInfo, "AssignedToUser,", String.Empty) &
            If(Filter.IncludeProspectInfo, "ServiceManagerIssueLinkedProspects.Prospect,", String.Empty) &
            If(Filter.IncludeCategoryInfo, "Category,", String.Empty) &
            If(Filter.IncludeTenantInfo, "ServiceManagerIssueLinkedTenants.Tenant,", String.Empty)).TrimEnd(","c)

        Dim path As String = "/ServiceManagerIssues/Search"
        Dim Options As New RentManagerAPIHelper.GetOptionsModel With {.Embeds = sqlServiceManagerIssueEmbeds, .FilterExpression = sqlWhereClause, .Fields = sqlServiceManagerIssueFieldDisplay, .PageNumber = -1, .PageSize = -1}
        Dim rentManagerDAL As New RentManagerAPIHelper
        Return rentManagerDAL.PostRentManagerData(Of ServiceManager)(RestURL, APIToken, path, Options)
    End Function


    ''' <summary>
    ''' Deletes an issue with the three deleteOptions flags; the ChargeID parameter is the issue ID
    ''' that goes into the path.
    ''' </summary>
    Function DeleteServiceIssue(ByVal RestURL As String, ByVal APIToken As String, ByVal ChargeID As Integer, Optional IgnoreCOGSJournalImpacted As Boolean = False, Optional IgnoreHardClose As Boolean = False, Optional IgnoreReconcileWarning As Boolean = False) As PFDataResponse
        Dim response As New PFDataResponse
        Dim rentManagerDAL As New RentManagerAPIHelper

        ' Boolean.ToString writes True or False, so the defaults give
        ' "?deleteOptions=IgnoreCOGSJournalImpacted,False;IgnoreHardClose,False;IgnoreReconcileWarning,False".
        Dim deletePath As String = "/ServiceManagerIssues/" & ChargeID.ToString & "?deleteOptions=IgnoreCOGSJournalImpacted," & IgnoreCOGSJournalImpacted.ToString & ";IgnoreHardClose," & IgnoreHardClose.ToString & ";IgnoreReconcileWarning," & IgnoreReconcileWarning.ToString
        Dim rentManagerResponse As RMAPIResponse = rentManagerDAL.DeleteRentManagerData(RestURL, APIToken, deletePath)
        response.ProcessRMAPIError(rentManagerResponse, False)

        Return response
    End Function

End Class
