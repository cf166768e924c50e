' Reads and writes inspection data from two sources: a MySQL database reached through MySQLHelper
' for make-ready work, and a REST API reached through RentManagerAPIHelper for everything else.
' Each API method builds a resource path with embeds, fields and filters parameters, sends it, and
' passes the response to PFDataResponse.ProcessRMAPIError. Only when ReturnCode is 0 does it parse
' the JSON into a DataTable or a string. Lookup methods add their DataTable columns before
' checking for errors, so callers always get the schema, even when the call fails or returns no
' rows. Every method creates its own helper objects, so the only state shared between calls is the
' instance properties that EditInspection and CreateInspectionForTemplate serialize as the request
' body.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds the fields of one inspection plus the methods that query and change inspections; apart
''' from the two methods that serialize Me, the methods use only their arguments and not this
''' instance's properties.
''' </summary>
Public Class Inspection

    ''' <summary>
    ''' The public properties below form the JSON body built by EditInspection and
    ''' CreateInspectionForTemplate, so adding or renaming a property changes what is sent to the
    ''' API.
    ''' </summary>
    Public Property InspectionID As Integer
    Public Property Description As String
    Public Property InspectionDate As Date
    Public Property InspectorID As Integer
    Public Property InspectionTypeID As Integer
    Public Property InspectionStatusID As Integer
    Public Property Notes As String
    ''' <summary>
    ''' Date properties that are never set are still serialized, carrying Date's default value
    ''' rather than being left out.
    ''' </summary>
    Public Property ScheduledDate As Date
    Public Property PropertyID As Integer
    Public Property UnitID As Integer
    Public Property TenantID As Integer


    ''' <summary>
    ''' Returns the action items of every inspection linked to one make-ready post, read from the
    ''' local database rather than the API, using the same seven column names that
    ''' GetInspectionItemsForInspection produces.
    ''' </summary>
    Public Function GetInspectionItemsForMakeReady(ConnectionString As String, MakeReadyPostID As Integer) As DataTable
        Dim MySQLHelper As MySQLHelper = New MySQLHelper
        Dim ReturnDataTable As DataTable
        Dim QueryString As String

        ' Pics is a correlated subquery counting media rows per item, so items with no media get 0
        ' rather than being dropped as an inner join would drop them; the post ID is an Integer,
        ' so its ToString can only add digits and a sign to the SQL.
        QueryString = "SELECT IA.InspectionAreaID, IAI.InspectionAreaItemID, IA.Name as Area, IAI.Name as Item, " &
            "IAI.Status, " &
            "(select count(*)  from InspectionAreaItemMedia IM  where IM.InspectionAreaItemID = IAI.InspectionAreaItemID) AS Pics, " &
            "IAI.Note From inspections I " &
            "INNER JOIN makereadypostitems MI On MI.InspectionID = I.InspectionID " &
            "INNER Join inspectionareas IA ON I.InspectionID = IA.InspectionID " &
            "INNER Join inspectionareaitems IAI ON IA.InspectionAreaID = IAI.InspectionAreaID " &
            "WHERE MI.MakeReadyPostID = " & MakeReadyPostID.ToString() & " And IAI.StatusIsActionItem = 1 "

        ' The rows come from the joins through makereadypostitems, so an inspection linked to the
        ' post more than once yields its items more than once.
        ReturnDataTable = MySQLHelper.GetDataTable(ConnectionString, QueryString)
        Return ReturnDataTable
    End Function


    ''' <summary>
    ''' Builds a single pipe-delimited string of download URLs for one inspection area item's
    ''' attachments, returned in ReturnDataAsString of the PFDataResponse.
    ''' </summary>
    Public Function GetPictureURLs(RestURL As String, APIToken As String, InspectionAreaItemID As Integer) As PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String = ""
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnPictureURLs As String = ""

        'GET Resource URL
        QueryString = "/InspectionAreaItems/" & InspectionAreaItemID.ToString() & "/InspectionAreaItemAttachments?embeds=Attachment"

        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)

        ' On any error, ReturnDataAsString is not set here, and the caller has to inspect
        ' ReturnCode.
        If PFDataResponse.ReturnCode = 0 Then
            Dim InspectionItemAttachmentList As List(Of InspectionAreaItemAttachment) = New List(Of InspectionAreaItemAttachment)
            Dim InspectionItemAttachment As InspectionAreaItemAttachment
            ' The deserialized list replaces the empty list created above.
            InspectionItemAttachmentList = JsonConvert.DeserializeObject(Of List(Of InspectionAreaItemAttachment))(RentManagerLeasesResponse.ReturnData)
            For Each InspectionItemAttachment In InspectionItemAttachmentList
                ' Each URL is followed by a pipe; for example, two attachments with URLs a and b
                ' give "a|b|" after the loop.
                ReturnPictureURLs += InspectionItemAttachment.Attachment.DownloadURL & "|"
            Next
            ' Removes the trailing pipe, so "a|b|" becomes "a|b"; with no attachments, the string
            ' stays empty and nothing is trimmed.
            If Len(ReturnPictureURLs) > 0 Then ReturnPictureURLs = Left(ReturnPictureURLs, Len(ReturnPictureURLs) - 1)
            PFDataResponse.ReturnDataAsString = ReturnPictureURLs
        End If

        Return PFDataResponse
    End Function

    ''' <summary>
    ''' Lists the inspections attached to one make-ready post, limited to the given comma-separated
    ''' action IDs and, optionally, to inspections with no completion date, ordered by scheduled
    ''' date.
    ''' </summary>
    Public Function GetInspectionsForMakeReadyUnit(ConnectionString As String, MakeReadyPostID As Integer, MakeReadyActionIDs As String, Optional OpenInspectionsOnly As Boolean = False) As DataTable
        Dim MySQLHelper As MySQLHelper = New MySQLHelper
        Dim ReturnDataTable As DataTable
        Dim QueryString As String
        Dim SafeActionIDs As New List(Of String)

        ' Only numeric action IDs are passed on to the query
        For Each ActionID As String In If(MakeReadyActionIDs, String.Empty).Split(","c)
            Dim ParsedActionID As Integer
            ' Parsing and re-formatting each entry means only integer text reaches the SQL; for
            ' example, "5, x,12" yields the list 5 and 12, and "x" is dropped.
            If Integer.TryParse(ActionID.Trim(), ParsedActionID) Then SafeActionIDs.Add(ParsedActionID.ToString())
        Next

        QueryString = "select IP.InspectionID, MP.MakeReadyPostID, MPI.MakeReadyTemplateItemID, MRA.MakeReadyActionID, IP.Description, IP.InspectorID, " &
            "IP.InspectionStatusID, U.UserName as Inspector, IP.ScheduledDate, IP.InspectionDate, " &
            "IP.CompletionDate, s.Name As Status, IP.Notes, IP.InspectionTypeID, T.Name as Type From MakeReadyPostItems MPI " &
            " INNER Join MakeReadyPosts MP ON MPI.MakeReadyPostID = MP.MakeReadyPostID " &
            " INNER Join MakeReadyActions MRA ON MPI.MakeReadyActionID = MRA.MakeReadyActionID " &
            " INNER Join inspections IP ON MPI.InspectionID = IP.InspectionID " &
            "LEFT OUTER Join Users U ON IP.InspectorID = U.UserID " &
            " INNER Join InspectionStatuses S ON IP.InspectionStatusID = S.InspectionStatusID " &
            " INNER JOIN InspectionTypes T ON IP.InspectionTypeID = T.InspectionTypeID " &
            "WHERE MPI.MakeReadyActionID In (" & If(SafeActionIDs.Count > 0, String.Join(",", SafeActionIDs), "NULL") & ") " &
            " And MP.MakeReadyPostID = " & MakeReadyPostID.ToString() & " "

        ' This condition is appended before ORDER BY, which must stay last in the string for the
        ' SQL to be valid.
        If OpenInspectionsOnly = True Then
            QueryString += "And IP.CompletionDate Is NULL "
        End If

        QueryString += "ORDER BY IP.ScheduledDate "

        ReturnDataTable = MySQLHelper.GetDataTable(ConnectionString, QueryString)

        Return ReturnDataTable
    End Function
    ''' <summary>
    ''' Flattens the inspection areas of one inspection into one row per area item, with the area
    ''' name repeated on each row and the attachment count as Pics.
    ''' </summary>
    Public Function GetInspectionItemsForInspection(RestURL As String, APIToken As String, InspectionID As Integer, Optional ActionItemsOnly As Boolean = True) As DataTable

        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnDataTable As New DataTable
        Dim Row As DataRow

        ' Get Resource URL
        QueryString = "/InspectionAreas?embeds=InspectionAreaItems.InspectionAreaItemAttachments" &
                        "&fields=InspectionAreaID,InspectionAreaItems.InspectionAreaItemID,Name,InspectionAreaItems.Name,InspectionAreaItems.Note,InspectionAreaItems.Status,InspectionAreaItems.IsActionItem,InspectionAreaItems.InspectionAreaItemAttachments.InspectionAreaItemAttachmentID" &
                        "&filters=InspectionID,eq," & InspectionID.ToString()

        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)

        ' Setup Columns
        ReturnDataTable.Columns.Add("Area", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("InspectionAreaID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("InspectionAreaItemID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Item", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Status", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Pics", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Note", Type.GetType("System.String"))

        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RentManagerLeasesResponse.ReturnData) Then
            Dim JToken As JToken
            Dim InspectionAreaArray As JArray
            Dim InspectionAreaItemsArray As JArray
            Dim InspectionAreaItemAttachmentsArray As JArray
            Dim InspectionAreaObject As JObject
            Dim InspectionAreaItemObject As JObject
            Dim IsActionItem As Boolean

            ' Service returns JSON Data - parse the data into jarray
            InspectionAreaArray = JArray.Parse(RentManagerLeasesResponse.ReturnData)
            For Each JToken In InspectionAreaArray
                    InspectionAreaObject = CType(JToken, JObject)

                    'Get all inspection area items
                    InspectionAreaItemsArray = CType(InspectionAreaObject.Item("InspectionAreaItems"), JArray)
                    If InspectionAreaItemsArray.Count > 0 Then
                        For Each InspectionAreaItemObject In InspectionAreaItemsArray

                            'Check to see if we should add this item to the list
                            IsActionItem = InspectionAreaItemObject.Item("IsActionItem")

                            ' With the default ActionItemsOnly = True, only items flagged
                            ' IsActionItem are kept; passing False keeps every item, whatever its
                            ' flag.
                            If Not ActionItemsOnly Or IsActionItem Then
                                Row = ReturnDataTable.NewRow

                                ' JToken values are assigned directly into typed columns; the
                                ' DataTable converts them to the column type when the row is set.
                                Row("Area") = InspectionAreaObject.Item("Name")
                                Row("InspectionAreaID") = InspectionAreaObject.Item("InspectionAreaID")
                                Row("InspectionAreaItemID") = InspectionAreaItemObject.Item("InspectionAreaItemID")
                                Row("Item") = InspectionAreaItemObject.Item("Name")
                                Row("Note") = InspectionAreaItemObject.Item("Note")
                                Row("Status") = InspectionAreaItemObject.Item("Status")

                                'Get the number of pictures available for each item
                                InspectionAreaItemAttachmentsArray = CType(InspectionAreaItemObject.Item("InspectionAreaItemAttachments"), JArray)
                                ' Pics counts the attachment entries of the item; for example, an
                                ' item with three attachments gets Pics = 3.
                                Row("Pics") = InspectionAreaItemAttachmentsArray.Count

                                ReturnDataTable.Rows.Add(Row)
                            End If
                        Next
                    End If

            Next
        End If

        Return ReturnDataTable
    End Function
    ''' <summary>
    ''' Sends this instance's properties as JSON to the Inspections resource; FieldsToSave is
    ''' appended unchanged as the fields query parameter and must already be a comma-separated list
    ''' of field names.
    ''' </summary>
    Public Function EditInspection(RestURL As String, APIToken As String, FieldsToSave As String) As PFDataResponse
        Dim PFDataResponse As New PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim JSONString As String
        Dim QueryString As String
        Dim APIResponse As RMAPIResponse
        ' Unspecified makes the serializer write dates without a time-zone offset, so the values
        ' are sent as they stand and not shifted to UTC or local time.
        Dim JSONSerializerSetings As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
    }

        ' Serialize Object
        JSONString = JsonConvert.SerializeObject(Me, JSONSerializerSetings)

        ' Get Resource URL
        QueryString = "/Inspections?fields=" & FieldsToSave

        ' Send Resource Post
        APIResponse = RentManagerAPIHelper.PostRentManagerData(RestURL, APIToken, QueryString, JSONString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(APIResponse, False)

        Return PFDataResponse
    End Function
    ''' <summary>
    ''' Returns users flagged as inspectors, sorted by username, and by default limited to active
    ''' users.
    ''' </summary>
    Public Function GetInspectors(RestURL As String, APIToken As String, Optional ActiveOnly As Boolean = True) As DataTable
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnDataTable As New DataTable
        Dim Row As DataRow

        ' Get Resource URL
        QueryString = "/Users?orderingOptions=Username&fields=Email,Firstname,Lastname,UserID,Username" &
                      "&filters=IsInspector,eq,1" & If(ActiveOnly, ";IsActive,eq,1", String.Empty)

        ' Send Resource Get
        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)

        ReturnDataTable.Columns.Add("UserID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("UserName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("LastName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("FirstName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Email", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("UserFullName", Type.GetType("System.String"))

        ' Where the error check leaves ReturnData empty or ReturnCode non-zero, the table is
        ' returned with its columns and no rows.
        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RentManagerLeasesResponse.ReturnData) Then
            Dim JToken As JToken
            Dim dataArray As JArray
            dataArray = JArray.Parse(RentManagerLeasesResponse.ReturnData)
            For Each JToken In dataArray
                Dim inspectorObject As JObject = CType(JToken, JObject)
                Row = ReturnDataTable.NewRow
                Row("UserID") = inspectorObject.Item("UserID")
                ' The JSON keys use the API's casing (Username, Lastname, Firstname), which
                ' differs from the column names they are copied into.
                Row("UserName") = inspectorObject.Item("Username")
                Row("LastName") = inspectorObject.Item("Lastname")
                Row("FirstName") = inspectorObject.Item("Firstname")
                Row("Email") = inspectorObject.Item("Email")
                ' Builds a display name as last, comma, first; for example, Lastname "Smith" and
                ' Firstname "Ann" give "Smith, Ann".
                Row("UserFullName") = Row("LastName") & ", " & Row("FirstName")
                ReturnDataTable.Rows.Add(Row)
            Next
        End If

        Return ReturnDataTable
    End Function
    ''' <summary>
    ''' Returns every inspection status with its final-status flag and sort order; the API's Name
    ''' field is exposed as the Status column.
    ''' </summary>
    Public Function GetInspectionStatuses(RestURL As String, APIToken As String) As DataTable
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnDataTable As New DataTable
        Dim Row As DataRow

        ' Get Resource URL
        QueryString = "/InspectionStatuses?fields=InspectionStatusID,IsFinalStatus,Name,SortOrder"

        ' Send Resource Get
        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)

        ReturnDataTable.Columns.Add("InspectionStatusID", Type.GetType("System.Int32"))
        ' IsFinalStatus is stored in an Int32 column even though it is a flag, so consumers
        ' compare it as a number.
        ReturnDataTable.Columns.Add("IsFinalStatus", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Status", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("SortOrder", Type.GetType("System.Int32"))

        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RentManagerLeasesResponse.ReturnData) Then
            Dim JToken As JToken
            Dim dataArray As JArray
            dataArray = JArray.Parse(RentManagerLeasesResponse.ReturnData)
            For Each JToken In dataArray
                Dim inspectorStatusObject As JObject = CType(JToken, JObject)
                Row = ReturnDataTable.NewRow
                Row("InspectionStatusID") = inspectorStatusObject.Item("InspectionStatusID")
                Row("IsFinalStatus") = inspectorStatusObject.Item("IsFinalStatus")
                Row("Status") = inspectorStatusObject.Item("Name")
                Row("SortOrder") = inspectorStatusObject.Item("SortOrder")
                ReturnDataTable.Rows.Add(Row)
            Next
        End If

        Return ReturnDataTable
    End Function
    ''' <summary>
    ''' Returns the inspection types as ID and name pairs, with the name exposed as the Type column.
    ''' </summary>
    Public Function GetInspectionTypes(RestURL As String, APIToken As String) As DataTable
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnDataTable As New DataTable
        Dim Row As DataRow

        ' Get Resource URL
        QueryString = "/InspectionTypes?fields=InspectionTypeID,Name"

        ' Send Resource Get
        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)

        ReturnDataTable.Columns.Add("InspectionTypeID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Type", Type.GetType("System.String"))

        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RentManagerLeasesResponse.ReturnData) Then
            Dim JToken As JToken
            Dim dataArray As JArray
            dataArray = JArray.Parse(RentManagerLeasesResponse.ReturnData)
            For Each JToken In dataArray
                Dim inspectionTypeObject As JObject = CType(JToken, JObject)
                Row = ReturnDataTable.NewRow
                Row("InspectionTypeID") = inspectionTypeObject.Item("InspectionTypeID")
                Row("Type") = inspectionTypeObject.Item("Name")
                ReturnDataTable.Rows.Add(Row)
            Next
        End If

        Return ReturnDataTable
    End Function
    ''' <summary>
    ''' Returns the inspection templates as ID and name pairs, with the name exposed as the Template
    ''' column; a template ID from here is what CreateInspectionForTemplate expects.
    ''' </summary>
    Public Function GetInspectionTemplates(RestURL As String, APIToken As String) As DataTable
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnDataTable As New DataTable
        Dim Row As DataRow

        ' Get Resource URL
        QueryString = "/InspectionTemplates?fields=InspectionTemplateID,Name"

        ' Send Resource Get
        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)

        ReturnDataTable.Columns.Add("InspectionTemplateID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Template", Type.GetType("System.String"))

        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RentManagerLeasesResponse.ReturnData) Then
            Dim JToken As JToken
            Dim dataArray As JArray
            dataArray = JArray.Parse(RentManagerLeasesResponse.ReturnData)
            For Each JToken In dataArray
                Dim inspectionTemplateObject As JObject = CType(JToken, JObject)
                Row = ReturnDataTable.NewRow
                Row("InspectionTemplateID") = inspectionTemplateObject.Item("InspectionTemplateID")
                Row("Template") = inspectionTemplateObject.Item("Name")
                ReturnDataTable.Rows.Add(Row)
            Next
        End If

        Return ReturnDataTable
    End Function
    ''' <summary>
    ''' Lists inspections with their embedded property, unit, tenant, inspector, status and type,
    ''' filtered by any given properties and, unless InspectionStatusID is -1, by one status.
    ''' </summary>
    Public Function GetInspectionsForPropertiesAndStatus(RestURL As String, APIToken As String, PropertyIDs As List(Of Properties), InspectionStatusID As Integer) As DataTable
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnDataTable As New DataTable
        Dim Row As DataRow

        ' Get Resource URL
        QueryString = "/Inspections?embeds=Inspector,Property,Status,Tenant,Type,Unit" & "&fields=CompletionDate,ScheduledDate,CreateDate,Description,InspectionDate,InspectionID,Notes,Property.PropertyID,Property.Name,Property.ShortName,Unit.UnitID,Unit.Name,Tenant.TenantID,Tenant.LastName,Tenant.Firstname,Inspector.UserID,Inspector.Username,Type.InspectionTypeID,Type.Name,Status.InspectionStatusID,Status.Name"

        If PropertyIDs.Count > 0 Then
            Dim ids As String = String.Empty
            For Each [Property] As RenriBex.Properties In PropertyIDs
                ids += [Property].PropertyID.ToString & "," 'This will result in "1,2,3,", and we trim off the last comma below
            Next
            If ids.Length > 0 Then
                ' Drops the trailing comma, so properties 3 and 7 give "3,7" and the filter
                ' "PropertyID,in,(3,7)".
                ids = ids.Remove(ids.Length - 1)
            End If
            QueryString += "&filters=PropertyID,in,(" & ids & ")"
        End If
        ' -1 means no status filter; for example, status 2 with properties 3 and 7 gives
        ' "&filters=PropertyID,in,(3,7);InspectionStatusID,eq,2", and with no properties gives
        ' "&filters=InspectionStatusID,eq,2".
        If InspectionStatusID <> -1 Then
            ' The separator depends on whether the property filter was already written, because
            ' both conditions must share one filters parameter.
            If PropertyIDs.Count > 0 Then
                QueryString += ";"
            Else
                QueryString += "&filters="
            End If
            QueryString += "InspectionStatusID,eq," & InspectionStatusID.ToString()
        End If

        ' Send Resource Get
        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)


        ReturnDataTable.Columns.Add("Description", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("InspectionID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("InspectionDate", Type.GetType("System.DateTime"))
        ReturnDataTable.Columns.Add("ScheduledDate", Type.GetType("System.DateTime"))
        ReturnDataTable.Columns.Add("CompletionDate", Type.GetType("System.DateTime"))
        ReturnDataTable.Columns.Add("CreateDate", Type.GetType("System.DateTime"))
        ReturnDataTable.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Property", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("ShortName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("UnitID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Unit", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("TenantID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("FirstName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("LastName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("FullName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("InspectorID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Inspector", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("InspectionTypeID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Type", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("InspectionStatusID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Status", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Notes", Type.GetType("System.String"))

        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RentManagerLeasesResponse.ReturnData) Then
            Dim JToken As JToken
            Dim dataArray As JArray
            dataArray = JArray.Parse(RentManagerLeasesResponse.ReturnData)
            For Each JToken In dataArray
                Dim inspection As JObject = CType(JToken, JObject)
                Row = ReturnDataTable.NewRow

                Row("InspectionID") = inspection.Item("InspectionID")
                Row("Description") = inspection.Item("Description")
                Row("Notes") = inspection.Item("Notes")
                Row("InspectionDate") = inspection.Item("InspectionDate")
                Row("ScheduledDate") = inspection.Item("ScheduledDate")
                Row("CompletionDate") = inspection.Item("CompletionDate")
                Row("CreateDate") = inspection.Item("CreateDate")


                Dim [Property] As JObject = CType(inspection.Item("Property"), JObject)
                ' An embedded object with no values is stored as ID -1 with empty strings, so the
                ' rows always hold a value in these columns; the same pattern is repeated for
                ' unit, tenant and inspector.
                If [Property].HasValues Then
                    Row("PropertyID") = [Property].Item("PropertyID")
                    Row("Property") = [Property].Item("Name")
                    Row("ShortName") = [Property].Item("ShortName")
                Else
                    Row("PropertyID") = -1
                    Row("Property") = String.Empty
                    Row("ShortName") = String.Empty
                End If

                Dim Unit As JObject = CType(inspection.Item("Unit"), JObject)
                If Unit.HasValues Then
                    Row("UnitID") = Unit.Item("UnitID")
                    Row("Unit") = Unit.Item("Name")
                Else
                    Row("UnitID") = -1
                    Row("Unit") = String.Empty
                End If

                Dim Tenant As JObject = CType(inspection.Item("Tenant"), JObject)
                If Tenant.HasValues Then
                    Row("TenantID") = Tenant.Item("TenantID")
                    Row("FirstName") = Tenant.Item("FirstName")
                    Row("LastName") = Tenant.Item("LastName")
                    ' FullName follows the same last-name-first format as UserFullName in
                    ' GetInspectors.
                    Row("FullName") = Row("LastName") & ", " & Row("FirstName")
                Else
                    Row("TenantID") = -1
                    Row("FirstName") = String.Empty
                    Row("LastName") = String.Empty
                    Row("FullName") = String.Empty
                End If

                Dim Inspector As JObject = CType(inspection.Item("Inspector"), JObject)
                If Inspector.HasValues Then
                    Row("InspectorID") = Inspector.Item("UserID")
                    Row("Inspector") = Inspector.Item("Username")
                Else
                    Row("InspectorID") = -1
                    Row("Inspector") = String.Empty
                End If

                Dim Status As JObject = CType(inspection.Item("Status"), JObject)
                ' Status and type get no empty-object branch, so the row takes whatever the nested
                ' object holds.
                Row("InspectionStatusID") = Status.Item("InspectionStatusID")
                Row("Status") = Status.Item("Name")

                Dim InspectionType As JObject = CType(inspection.Item("Type"), JObject)
                Row("InspectionTypeID") = InspectionType.Item("InspectionTypeID")
                Row("Type") = InspectionType.Item("Name")

                ReturnDataTable.Rows.Add(Row)
            Next
        End If

        Return ReturnDataTable
    End Function

    ''' <summary>
    ''' Posts this instance as JSON to the given template's AddInspection action, so the request
    ''' body carries the values of the current properties.
    ''' </summary>
    Public Function CreateInspectionForTemplate(RestURL As String, APIToken As String, InspectionTemplateID As Integer) As PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String = "/InspectionTemplates/" & InspectionTemplateID.ToString() & "/AddInspection"
        Dim jsonData As String
        Dim RentManagerAPIResponse As RMAPIResponse
        Dim JSONSerializerSetings As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
    }

        ' Serialize Object
        jsonData = JsonConvert.SerializeObject(Me, JSONSerializerSetings)

        ' Send Resource Post
        RentManagerAPIResponse = RentManagerAPIHelper.PostRentManagerData(RestURL, APIToken, QueryString, jsonData)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerAPIResponse, False)

        Return PFDataResponse
    End Function
    ''' <summary>
    ''' Posts the whole supplied list in one request to the Inspections resource; this instance's
    ''' own properties are not sent.
    ''' </summary>
    Public Function CreateInspections(RestURL As String, APIToken As String, Inspections As List(Of Inspection)) As PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String = "/Inspections"
        Dim jsonData As String
        Dim RentManagerAPIResponse As RMAPIResponse
        ' Same date handling as EditInspection, so the dates of every item in the list are written
        ' without a time-zone offset.
        Dim JSONSerializerSetings As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
    }


        ' Serialize Object
        jsonData = JsonConvert.SerializeObject(Inspections, JSONSerializerSetings)

        ' Send Resource Post
        RentManagerAPIResponse = RentManagerAPIHelper.PostRentManagerData(RestURL, APIToken, QueryString, jsonData)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerAPIResponse, False)

        Return PFDataResponse
    End Function
    ''' <summary>
    ''' Returns only the IDs of inspections whose InspectionDate falls within the range, both ends
    ''' inclusive because of ge and le.
    ''' </summary>
    Public Function GetInspectionsForDateRange(RestURL As String, APIToken As String, FromDateTime As Date, ToDateTime As Date) As DataTable
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim QueryString As String
        Dim RentManagerLeasesResponse As RMAPIResponse

        Dim ReturnDataTable As New DataTable
        Dim Row As DataRow

        ' Get Resource URL
        QueryString = "/Inspections?filters=InspectionDate,ge," & FromDateTime.ToString("o") & ";InspectionDate,le," & ToDateTime.ToString("o")

        ' Send Resource Get
        RentManagerLeasesResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerLeasesResponse, False)


        ' The table has a single InspectionID column, which the loop fills from each returned
        ' object.
        ReturnDataTable.Columns.Add("InspectionID", Type.GetType("System.Int32"))

        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RentManagerLeasesResponse.ReturnData) Then
            If RentManagerLeasesResponse.ReturnData.Length > 0 Then
                Dim JToken As JToken
                Dim dataArray As JArray
                dataArray = JArray.Parse(RentManagerLeasesResponse.ReturnData)
                For Each JToken In dataArray
                    Dim inspection As JObject = CType(JToken, JObject)
                    Row = ReturnDataTable.NewRow

                    Row("InspectionID") = inspection.Item("InspectionID")

                    ReturnDataTable.Rows.Add(Row)
                Next
            End If
        End If

        Return ReturnDataTable
    End Function
    ''' <summary>
    ''' Deletes one inspection by ID through the API's delete call; the result is only the
    ''' PFDataResponse from the error check, with no data.
    ''' </summary>
    Public Function DeleteInspection(RestURL As String, APIToken As String, InspectionID As Integer) As PFDataResponse
        Dim PFDataResponse As New PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim RentManagerAPIResponse As RMAPIResponse
        Dim QueryString As String

        ' Get Resource URL
        QueryString = "/Inspections/" & InspectionID.ToString

        ' Send Resource Delete
        RentManagerAPIResponse = RentManagerAPIHelper.DeleteRentManagerData(RestURL, APIToken, QueryString)

        'Check for any errors
        PFDataResponse.ProcessRMAPIError(RentManagerAPIResponse, False)

        Return PFDataResponse
    End Function

End Class
