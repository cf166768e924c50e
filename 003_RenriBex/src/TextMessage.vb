' Wraps calls to a REST service made through RentManagerAPIHelper: sending a text, reading one or
' all broadcast templates, listing outgoing texts, and listing broadcast batches. Each call
' follows the same path. It builds a resource string with embeds, filters and fields query parts,
' then calls GetRentManagerData or PostRentManagerData. The raw reply goes to
' PFDataResponse.ProcessRMAPIError. ReturnData is parsed with Newtonsoft JSON only when ReturnCode
' is Success and the data is non-empty. Table-returning methods create their columns before that
' check, so a failed call still yields the full column layout with no rows.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class TextMessage

    ''' <summary>
    ''' Json.NET serializes public properties rather than these private fields, so SendText's
    ''' request body has the keys ParentID, ParentType, PhoneNumber and Message.
    ''' </summary>
    Private _ParentID As Int32
    Private _ParentType As Int32
    Private _PhoneNumber As String
    Private _Message As String

    Public Property ParentID() As Int32
        Get
            Return _ParentID
        End Get
        Set(ByVal value As Int32)
            _ParentID = value
        End Set
    End Property

    Public Property ParentType() As Int32
        Get
            Return _ParentType
        End Get
        Set(ByVal value As Int32)
            _ParentType = value
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumber
        End Get
        Set(ByVal value As String)
            _PhoneNumber = value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return _Message
        End Get
        Set(ByVal value As String)
            _Message = value
        End Set
    End Property


    ''' <summary>
    ''' Copies the arguments into this instance and posts the instance itself as JSON to
    ''' /TextMessagingConversations/SendText. It returns only the outcome recorded by
    ''' ProcessRMAPIError; no reply data is parsed. Callers must check ReturnCode. Each call
    ''' overwrites the four properties, so the instance keeps the values of the last send.
    ''' </summary>
    Public Function SendText(RestURL As String, APIToken As String, ParentID As Int32, ParentType As Int32, PhoneNumber As String, Message As String) As PFDataResponse
        Dim client As New RentManagerAPIHelper
        Dim pfRsp As New PFDataResponse
        Me.ParentID = ParentID
        Me.ParentType = ParentType
        Me.PhoneNumber = PhoneNumber
        Me.Message = Message
        ' The property assignments above must come first: serializing earlier would send the
        ' previous values, or 0 and null on a new instance.
        Dim jsonPayload = JsonConvert.SerializeObject(Me)
        Dim resource = "/TextMessagingConversations/SendText"
        Dim rmApiRsp = client.PostRentManagerData(RestURL, APIToken, resource, jsonPayload)
        pfRsp.ProcessRMAPIError(rmApiRsp, False)
        Return pfRsp
    End Function

    ''' <summary>
    ''' Fetches one template by ID, restricted to the MessageText field. For ID 12 the resource is
    ''' "/NDTTextBroadcasts/12?fields=MessageText". A non-success code or empty reply gives
    ''' String.Empty rather than Nothing, so callers cannot tell a failure from an empty template
    ''' text.
    ''' </summary>
    Public Function GetTextMessageTemplate(RestURL As String, APIToken As String, TextMessageTemplateID As Int32) As String
        Dim client As New RentManagerAPIHelper
        Dim pfRsp As New PFDataResponse
        Dim resource As String = "/NDTTextBroadcasts/" + TextMessageTemplateID.ToString + "?fields=MessageText"
        Dim rmApiRsp = client.GetRentManagerData(RestURL, APIToken, resource)
        pfRsp.ProcessRMAPIError(rmApiRsp, False)
        Dim MessageText As String
        If pfRsp.ReturnCode = PFDataResponse.ReturnCodeType.Success And Not String.IsNullOrEmpty(rmApiRsp.ReturnData) Then

            ' A single-record request returns one JSON object rather than an array, so the
            ' property is read straight off JObject.Parse.
            MessageText = JObject.Parse(rmApiRsp.ReturnData)("MessageText").ToString
        Else
            MessageText = String.Empty
        End If
        Return MessageText
    End Function

    ''' <summary>
    ''' Lists every template with five fields, one DataTable row per array element. The five typed
    ''' columns are always created, so a failed call returns an empty table with the same schema.
    ''' </summary>
    Public Function GetTextMessageTemplates(RestURL As String, APIToken As String) As DataTable
        Dim client As New RentManagerAPIHelper
        Dim pfRsp As New PFDataResponse
        Dim resource As String = "/NDTTextBroadcasts?fields=Description,MessageText,Name,NDTTextBroadcastID,ScriptingType"
        Dim rmApiRsp = client.GetRentManagerData(RestURL, APIToken, resource)
        pfRsp.ProcessRMAPIError(rmApiRsp, False)
        Dim tempTable As New DataTable
        tempTable.Columns.Add("NDTTextBroadcastID", Type.GetType("System.Int32"))
        tempTable.Columns.Add("Name", Type.GetType("System.String"))
        tempTable.Columns.Add("Description", Type.GetType("System.String"))
        tempTable.Columns.Add("MessageText", Type.GetType("System.String"))
        tempTable.Columns.Add("ScriptingType", Type.GetType("System.String"))
        If pfRsp.ReturnCode = PFDataResponse.ReturnCodeType.Success And Not String.IsNullOrEmpty(rmApiRsp.ReturnData) Then
            Dim jObject As JArray = JArray.Parse(rmApiRsp.ReturnData)
            ' Each element is one template object; its JValue tokens are placed into the typed
            ' columns declared above.
            For Each jToken As JObject In jObject
                Dim tempRow As DataRow = tempTable.NewRow()
                tempRow("NDTTextBroadcastID") = jToken("NDTTextBroadcastID")
                tempRow("Name") = jToken("Name")
                tempRow("Description") = jToken("Description")
                tempRow("MessageText") = jToken("MessageText")
                tempRow("ScriptingType") = jToken("ScriptingType")
                tempTable.Rows.Add(tempRow)
            Next
        End If
        Return tempTable
    End Function

    ''' <summary>
    ''' Lists outgoing texts whose SentDate falls between FromDate and ToDate, formatted as
    ''' yyyy-MM-dd, with the embedded tenant's names. For ParentType "" and ParentID 42 the filter
    ''' is "ParentType,eq,Tenant;ParentID,eq,42;SentDate,bt,(from,to)". With the default ParentID -1
    ''' the ParentID part is left out. Before rows are built, the reply's distinct parent IDs are
    ''' sent to Leases and Properties, which make their own calls for those tenants.
    ''' </summary>
    Public Function GetTextMessages(RestURL As String, APIToken As String, FromDate As Date, ToDate As Date, Direction As TextMessageDirection, Optional ParentType As String = "", Optional ParentID As Int32 = -1) As DataTable
        Dim myRMAPI As New RentManagerAPIHelper
        Dim pfRsp As New PFDataResponse
        Dim tempTable As New DataTable
        tempTable.Columns.Add("LocationID", Type.GetType("System.Int32"))
        tempTable.Columns.Add("Message", Type.GetType("System.String"))
        tempTable.Columns.Add("NDTBroadcastBatchID", Type.GetType("System.Int32"))
        tempTable.Columns.Add("OutgoingTextID", Type.GetType("System.Int32"))
        tempTable.Columns.Add("ParentID", Type.GetType("System.Int32"))
        tempTable.Columns.Add("ParentType", Type.GetType("System.String"))
        tempTable.Columns.Add("PhoneNumber", Type.GetType("System.String"))
        tempTable.Columns.Add("SentDate", Type.GetType("System.DateTime"))
        tempTable.Columns.Add("SentUser.Username", Type.GetType("System.String"))
        tempTable.Columns.Add("SentUser.FirstName", Type.GetType("System.String"))
        tempTable.Columns.Add("SentUser.LastName", Type.GetType("System.String"))
        tempTable.Columns.Add("SentUserID", Type.GetType("System.Int32"))
        tempTable.Columns.Add("Tenant.FirstName", Type.GetType("System.String"))
        tempTable.Columns.Add("Tenant.LastName", Type.GetType("System.String"))
        ' With no ParentType given, the ParentType,eq,Tenant filter makes every ParentID in the
        ' reply a tenant ID, which GetDistinctTenantIDsFromOutgoingTexts depends on. A ParentID
        ' other than -1 narrows to that parent. Filters inside one filters parameter are joined
        ' with ";".
        Dim resource = "/OutgoingTexts?embeds=Tenant" +
                        "&filters=ParentType,eq," + If(ParentType = "", "Tenant", ParentType) + If(ParentID <> -1, ";ParentID,eq," + ParentID.ToString, "") + ";SentDate,bt,(" + FromDate.ToString("yyyy-MM-dd") + "," + ToDate.ToString("yyyy-MM-dd") + ")"
        ' Tenant(FirstName,LastName) limits the embedded Tenant object to the two names read by
        ' SelectToken below; other fields here map to same-named columns.
        resource = resource + "&fields=LocationID,Message,NDTBroadcastBatchID,OutgoingTextID,ParentID,ParentType,PhoneNumber,SentDate,SentUserID,Tenant(FirstName,LastName)"
        Dim rmApiRsp = myRMAPI.GetRentManagerData(RestURL, APIToken, resource)
        pfRsp.ProcessRMAPIError(rmApiRsp, False)
        If pfRsp.ReturnCode = PFDataResponse.ReturnCodeType.Success And Not String.IsNullOrEmpty(rmApiRsp.ReturnData) Then
            ' The same ReturnData string is parsed twice, once inside the helper for IDs and once
            ' below for rows. The lease and property calls run once per request, not per text.
            Dim tenants = GetDistinctTenantIDsFromOutgoingTexts(rmApiRsp.ReturnData)
            Dim myLeases As New Leases
            myLeases.GetLeasesForTenants(RestURL, APIToken, tenants, True)
            Dim myProperties As New Properties
            myProperties.GetPropertiesForTenants(RestURL, APIToken, tenants)
            Dim jObject As JArray = JArray.Parse(rmApiRsp.ReturnData)

            ' One row per outgoing text, in the order the reply lists them.
            For Each jToken As JObject In jObject
                Dim tempRow As DataRow = tempTable.NewRow()
                tempRow("LocationID") = jToken("LocationID")
                tempRow("Message") = jToken("Message")
                tempRow("NDTBroadcastBatchID") = jToken("NDTBroadcastBatchID")
                tempRow("OutgoingTextID") = jToken("OutgoingTextID")
                tempRow("ParentID") = jToken("ParentID")
                tempRow("ParentType") = jToken("ParentType")
                tempRow("PhoneNumber") = jToken("PhoneNumber")
                tempRow("SentDate") = jToken("SentDate")
                tempRow("SentUserID") = jToken("SentUserID")
                ' SelectToken follows the dotted path into the embedded Tenant object and yields
                ' Nothing rather than throwing when Tenant is absent, unlike chained indexers.
                tempRow("Tenant.FirstName") = jToken.SelectToken("Tenant.FirstName")
                tempRow("Tenant.LastName") = jToken.SelectToken("Tenant.LastName")
                tempTable.Rows.Add(tempRow)
            Next
        End If
        Return tempTable
    End Function

    ''' <summary>
    ''' Reduces an outgoing-texts JSON array to one Tenants object per distinct ParentID, each with
    ''' only TenantID set. Distinct keeps first-seen order: ParentIDs 5, 9, 5 give tenants 5 and 9.
    ''' A text with no ParentID yields Nothing, which Convert.ToInt32 turns into 0, so such texts
    ''' add a tenant with ID 0.
    ''' </summary>
    Private Function GetDistinctTenantIDsFromOutgoingTexts(Json As String) As List(Of Tenants)
        Dim tenantList As New List(Of Tenants)
        Dim jArray As JArray = JArray.Parse(Json)
        Dim tenantIDList As List(Of Int32) = (From tn In jArray Select Convert.ToInt32(tn.SelectToken("ParentID"))).Distinct.ToList
        tenantList = (From t In tenantIDList Select New Tenants With {.TenantID = t}).ToList
        Return tenantList
    End Function

    ''' <summary>
    ''' Queries batches scheduled within the date range, embedding each batch's details and its
    ''' creating user. With PublishedOnly True the filter becomes
    ''' "ScheduledDate,bt,(from,to);IsCancelled,eq,false"; with False only the date range applies.
    ''' The call outcome is always in the returned PFDataResponse. Reply data is exposed only
    ''' through ReturnDataAsDataTable, and only when ReturnDatatable is True.
    ''' </summary>
    Public Function GetTextBroadcastBatchesForDateRange(RestURL As String, APIToken As String, FromDate As Date, ToDate As Date, Optional PublishedOnly As Boolean = True, Optional ReturnDatatable As Boolean = False) As PFDataResponse
        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim myPFDataRsp As New PFDataResponse
        Dim resource As String = "/NDTTextBroadcastBatches?embeds=NDTBroadcastBatchDetails,CreateUser" +
                                "&filters=ScheduledDate,bt,(" + FromDate.ToString("yyyy-MM-dd") + "," + ToDate.ToString("yyyy-MM-dd") + ")" +
                                If(PublishedOnly = True, ";IsCancelled,eq,false", String.Empty) +
                                "&fields=BroadcastType,IsCancelled,CreateUserID,MessageDescription,MessageName,NDTTextBroadcastBatchID,ScheduledDate," +
                                "ScriptingType,NDTBroadcastBatchDetails(NDTBroadcastBatchDetailID,NDTBroadcastBatchID,Name,PhoneNumber,ParentType,ParentID,MessageText)," +
                                "CreateUser(UserID,Username,Lastname,Firstname)"
        Dim rmApiRsp = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, resource)
        myPFDataRsp.ProcessRMAPIError(rmApiRsp, False)

        ' The column layout is built only when ReturnDatatable is True, and returned as
        ' ReturnDataAsDataTable. Otherwise the method only records the call's outcome in myPFDataRsp.
        If ReturnDatatable Then
            Dim dtOutputDataTable As New DataTable
            ' The table is attached before its columns and rows are added. The response holds this
            ' same object, so everything added later is visible to the caller, including the bare
            ' column layout when the call fails.
            myPFDataRsp.ReturnDataAsDataTable = dtOutputDataTable
            dtOutputDataTable.Columns.Add("BroadcastType", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("IsCancelled", Type.GetType("System.Boolean"))
            dtOutputDataTable.Columns.Add("CreateUserID", Type.GetType("System.Int32"))
            dtOutputDataTable.Columns.Add("OutgoingTextID", Type.GetType("System.Int32"))
            dtOutputDataTable.Columns.Add("MessageDescription", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("MessageName", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("NDTTextBroadcastBatchID", Type.GetType("System.Int32"))
            dtOutputDataTable.Columns.Add("ScheduledDate", Type.GetType("System.DateTime"))
            dtOutputDataTable.Columns.Add("ScriptingType", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("NDTBroadcastBatchDetailID", Type.GetType("System.Int32"))
            dtOutputDataTable.Columns.Add("NDTBroadcastBatchID", Type.GetType("System.Int32"))
            dtOutputDataTable.Columns.Add("Name", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("PhoneNumber", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("ParentType", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("ParentID", Type.GetType("System.Int32"))
            dtOutputDataTable.Columns.Add("MessageText", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("UserID", Type.GetType("System.Int32"))
            dtOutputDataTable.Columns.Add("Username", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("Lastname", Type.GetType("System.String"))
            dtOutputDataTable.Columns.Add("Firstname", Type.GetType("System.String"))

            ' Each array element is one batch object with its embedded details and creator. Each
            ' detail becomes one row, holding the batch's own fields, the detail's and the creator's.
            If myPFDataRsp.ReturnCode = PFDataResponse.ReturnCodeType.Success And Not String.IsNullOrEmpty(rmApiRsp.ReturnData) Then
                Dim jArray As JArray = JArray.Parse(rmApiRsp.ReturnData)
                ' Flattens the nesting. For each batch and each of its details, a new JObject
                ' merges three sets of properties: the batch's scalar properties only (the JValue
                ' test drops the embedded NDTBroadcastBatchDetails array and CreateUser object),
                ' the detail's properties, and CreateUser's. A batch with three details yields
                ' three objects repeating the batch fields; a batch with no details yields none.
                ' Property names must stay unique across the three parts, or the JObject
                ' constructor throws on the duplicate name.
                Dim myJToken As IEnumerable(Of JToken) = From bc In jArray From detail In bc("NDTBroadcastBatchDetails")
                                                         Select New JObject(bc.Children(Of JProperty).Where(Function(p) TypeOf p.Value Is JValue), detail.Children(), bc("CreateUser").Children())
                Dim dth As New DataStructureHelper
                ' The flattened tokens are handed to the helper together with the table already
                ' attached to myPFDataRsp, so the rows it adds reach the caller.
                dth.LINQResultToDataTable(myJToken, dtOutputDataTable)
            End If
        End If
        Return myPFDataRsp
    End Function

    ''' <summary>
    ''' Values: Incoming 0, Outgoing 1, IncomingAndOutgoing 2; GetTextMessages takes one as its
    ''' Direction argument.
    ''' </summary>
    Public Enum TextMessageDirection
        Incoming = 0
        Outgoing = 1
        IncomingAndOutgoing = 2
    End Enum

    ''' <summary>
    ''' Holds the batch-level fields requested by GetTextBroadcastBatchesForDateRange, plus a list
    ''' of its details.
    ''' </summary>
    Class NDTTextBroadcastBatchesModel
        Private _NDTTextBroadcastBatchID As Int32
        Private _BroadcastType As String
        Private _MessageName As String
        Private _MessageDescription As String
        Private _ScriptingType As String
        Private _ScheduledDate As Date
        Private _IsCancelled As Boolean
        Private _CreateUserID As Int32
        ''' <summary>
        ''' Created on construction, so the list is never Nothing unless the setter assigns Nothing.
        ''' </summary>
        Private _NDTBroadcastBatchDetails As New List(Of NDTBroadcastBatchDetailsModel)

        Public Property NDTTextBroadcastBatchID() As Int32
            Get
                Return _NDTTextBroadcastBatchID
            End Get
            Set(ByVal value As Int32)
                _NDTTextBroadcastBatchID = value
            End Set
        End Property

        Public Property BroadcastType() As String
            Get
                Return _BroadcastType
            End Get
            Set(ByVal value As String)
                _BroadcastType = value
            End Set
        End Property

        Public Property MessageName() As String
            Get
                Return _MessageName
            End Get
            Set(ByVal value As String)
                _MessageName = value
            End Set
        End Property

        Public Property MessageDescription() As String
            Get
                Return _MessageDescription
            End Get
            Set(ByVal value As String)
                _MessageDescription = value
            End Set
        End Property

        Public Property ScriptingType() As String
            Get
                Return _ScriptingType
            End Get
            Set(ByVal value As String)
                _ScriptingType = value
            End Set
        End Property

        Public Property ScheduledDate() As Date
            Get
                Return _ScheduledDate
            End Get
            Set(ByVal value As Date)
                _ScheduledDate = value
            End Set
        End Property

        Public Property IsCancelled() As Boolean
            Get
                Return _IsCancelled
            End Get
            Set(ByVal value As Boolean)
                _IsCancelled = value
            End Set
        End Property

        Public Property CreateUserID() As Int32
            Get
                Return _CreateUserID
            End Get
            Set(ByVal value As Int32)
                _CreateUserID = value
            End Set
        End Property

        Public Property NDTBroadcastBatchDetails() As List(Of NDTBroadcastBatchDetailsModel)
            Get
                Return _NDTBroadcastBatchDetails
            End Get
            Set(ByVal value As List(Of NDTBroadcastBatchDetailsModel))
                _NDTBroadcastBatchDetails = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds the seven detail fields that GetTextBroadcastBatchesForDateRange requests inside
    ''' NDTBroadcastBatchDetails(...).
    ''' </summary>
    Class NDTBroadcastBatchDetailsModel
        Private _NDTBroadcastBatchDetailID As Int32
        Private _NDTBroadcastBatchID As Int32
        Private _Name As String
        Private _PhoneNumber As String
        Private _ParentType As String
        Private _ParentID As Int32
        Private _MessageText As String

        Public Property NDTBroadcastBatchDetailID() As Int32
            Get
                Return _NDTBroadcastBatchDetailID
            End Get
            Set(ByVal value As Int32)
                _NDTBroadcastBatchDetailID = value
            End Set
        End Property

        Public Property NDTBroadcastBatchID() As Int32
            Get
                Return _NDTBroadcastBatchID
            End Get
            Set(ByVal value As Int32)
                _NDTBroadcastBatchID = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Public Property PhoneNumber() As String
            Get
                Return _PhoneNumber
            End Get
            Set(ByVal value As String)
                _PhoneNumber = value
            End Set
        End Property

        Public Property ParentType() As String
            Get
                Return _ParentType
            End Get
            Set(ByVal value As String)
                _ParentType = value
            End Set
        End Property

        Public Property ParentID() As Int32
            Get
                Return _ParentID
            End Get
            Set(ByVal value As Int32)
                _ParentID = value
            End Set
        End Property

        Public Property MessageText() As String
            Get
                Return _MessageText
            End Get
            Set(ByVal value As String)
                _MessageText = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds a PFDataResponse alongside a Name and PhoneNumber; the class only stores them, and
    ''' sets none of them itself.
    ''' </summary>
    Class TextResponse
        Private _PFDataRsp As PFDataResponse
        Private _Name As String
        Private _PhoneNumber As String

        Public Property PFDataRsp() As PFDataResponse
            Get
                Return _PFDataRsp
            End Get
            Set(ByVal value As PFDataResponse)
                _PFDataRsp = value
            End Set
        End Property


        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Public Property PhoneNumber() As String
            Get
                Return _PhoneNumber
            End Get
            Set(ByVal value As String)
                _PhoneNumber = value
            End Set
        End Property

    End Class


End Class
