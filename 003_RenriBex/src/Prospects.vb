' Wraps prospect operations against a remote REST API: searching and reading prospects, reading
' history and address types, creating and editing prospects and their history, and moving a
' prospect in. Each method builds an endpoint path, often with embeds and fields in the query
' string or in a search body of filter expression, embeds and fields. It sends the request through
' the API helper's GET or POST call and hands the raw reply to a PFDataResponse through
' ProcessRMAPIError. Methods that return DataTables then parse the reply text with Json.NET and
' copy chosen tokens into fixed columns; when a call reports a nonzero ReturnCode or no data, they
' return the table with its columns but no rows. CreateProspect and EditProspect post the current
' instance itself as the request body, while the other methods work only from their arguments.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RenriBex.Charge
Imports RenriBex.PFDataResponse
Imports RenriBex.ProspectStages
Imports RenriBex.RecurringCharge
Imports RenriBex.RentManagerAPIHelper
Imports RenriBex.UserDefinedFields

''' <summary>
''' Serves both as the prospect data model that Json.NET writes into request bodies and as the
''' holder of the API calls; only the create and edit methods read this instance's own values.
''' </summary>
Public Class Prospects
	Public Property ProspectID As Integer
	Public Property IsCompany As Boolean
	Public Property ProspectDisplayID As Integer
	Public Property Name As String
	Public Property FirstName As String
	Public Property LastName As String
	Public Property PropertyID As Integer
	Public Property ReservedUnitID As Integer
	Public Property ProspectLostReasonID As Integer
	Public Property CurrentProspectStageID As Integer
	Public Property ProspectStatus As String
	Public Property ProspectColorID As Integer
	Public Property LeasingAgentID As Integer
	Public Property LeadSourceID As Integer
	Public Property ExpectedLeaseStart As Date
	Public Property ExpectedLeaseEnd As Date
	Public Property Comment As String
	''' <summary>
	''' The collection properties start as empty lists so that CreateProspect can read Count on a
	''' new instance without a null check; EditProspect also tests for Nothing in case a caller has
	''' replaced a list.
	''' </summary>
	Public Property UserDefinedValues As New List(Of UserDefinedValue)
	Public Property ProspectLostReason As New ProspectLostReasons
	Public Property ProspectStageHistory As New List(Of ProspectStages)
	''' <summary>
	''' Unlike the collection and lost-reason properties beside it, this one stays Nothing until
	''' something assigns it.
	''' </summary>
	Public Property CurrentProspectStage As ProspectStages
	Public Property Addresses As New List(Of Address)
	Public Property Contacts As New List(Of Contact)
	Public Property History As New List(Of History)
	Public Property HistoryNotes As New List(Of History)
	Public Property HistoryCalls As New List(Of History)
	Public Property HistoryVisits As New List(Of History)
	Public Property HistoryEmails As New List(Of History)
	''' <summary>
	''' Bracketed because Property is a reserved word in Visual Basic.
	''' </summary>
	Public Property [Property] As Properties
	''' <summary>
	''' Lost-reason ID with its creation date; every new prospect gets an empty instance by default.
	''' </summary>
	Public Class ProspectLostReasons
		Public Property ProspectLostReasonID As Integer
		Public Property CreateDate As Date
	End Class
	''' <summary>
	''' Posts the move-in model to the MoveIn endpoint of the prospect given by the ProspectID
	''' argument, not this instance's property. The embeds query asks the reply to include leases
	''' with their renewals and renewal user-defined values, plus addresses, charges, recurring
	''' charges and user-defined values.
	''' </summary>
	Public Function MoveIn(RestURL As String, APIToken As String, ProspectID As Integer, Prospect As MoveInModel) As PFDataResponse
		Dim APIHelper As New RentManagerAPIHelper
		Dim PFDataResponse As New PFDataResponse
		Dim EndPoint = $"/Prospects/{ProspectID.ToString}/MoveIn?embeds=Leases.LeaseRenewals,Leases.LeaseRenewals.UserDefinedValues,Leases,Addresses,Charges,RecurringCharges,UserDefinedValues"
		Dim Payload = JsonConvert.SerializeObject(Prospect)

		Dim response As RMAPIResponse = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse.ProcessRMAPIError(response, False)
		Return PFDataResponse
	End Function
	''' <summary>
	''' Request body for MoveIn; its lists start empty, so any section the caller leaves alone is
	''' serialized as an empty array rather than null.
	''' </summary>
	Public Class MoveInModel
		Public Property Name As String
		Public Property FirstName As String
		Public Property LastName As String
		Public Property RentDueDay As Integer
		Public Property RentPeriod As Integer
		Public Property PropertyID As Integer
		Public Property IsCompany As Boolean
		Public Property Leases As New List(Of Leases.MoveInLeaseModel)
		Public Property Addresses As New List(Of Address)
		Public Property Charges As New List(Of Charge.MoveInModel)
		Public Property RecurringCharges As New List(Of RecurringCharge.MoveInModel)
		Public Property UserDefinedValues As New List(Of UserDefinedFields)
	End Class
	Public Class ProspectsFlattendModel
		Public Property ProspectID As Integer
		Public Property PropertyID As Integer
		Public Property PropertyName As String
		Public Property ProspectLostReasonID As Integer
		Public Property ProspectLostReason As New ProspectLostReasons
		Public Property ProspectStageHistoryID As Integer
		Public Property ProspectStageHistoryStageID As Integer
		Public Property ProspectStageHistoryFromDate As Date
		Public Property ProspectStageHistoryToDate As Date
		Public Property ProspectStageHistoryCreateDate As Date
		Public Property CurrentProspectStage As ProspectStages
		Public Property EntityType As String
		Public Property FirstName As String
		Public Property LastName As String
		Public Property ProspectStatus As String
	End Class
	''' <summary>
	''' Returns one row per prospect with the property short name, the primary owner and the address
	''' of the requested type. It runs two searches, one for prospects and one for properties, and
	''' joins them in memory on PropertyID, so a prospect whose property is missing from the second
	''' reply gets no row. An empty PropertyIDs or ProspectStatusList drops that filter instead of
	''' matching nothing.
	''' </summary>
	Public Function GetProspectsForPropertiesAndStatuses(RestURL As String, APIToken As String, PropertyIDs As List(Of Properties), ProspectStatusList As List(Of ProspectStatuses), AddressTypeID As Integer) As DataTable
		Dim dtReturn As New DataTable
		' Same column set as GetProspect, so both results have one shape.
		dtReturn.Columns.Add("Property", Type.GetType("System.String"))
		dtReturn.Columns.Add("Owner", Type.GetType("System.String"))
		dtReturn.Columns.Add("ProspectID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("LastName", Type.GetType("System.String"))
		dtReturn.Columns.Add("FirstName", Type.GetType("System.String"))
		dtReturn.Columns.Add("Prospect", Type.GetType("System.String"))
		dtReturn.Columns.Add("Street", Type.GetType("System.String"))
		dtReturn.Columns.Add("City", Type.GetType("System.String"))
		dtReturn.Columns.Add("State", Type.GetType("System.String"))
		dtReturn.Columns.Add("ZIP", Type.GetType("System.String"))
		dtReturn.Columns.Add("OwnerID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("PropertyID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("ProspectStatus", Type.GetType("System.String"))


		Dim APIHelper As New RentManagerAPIHelper
		Dim EndPoint As String
		Dim Payload As String
		Dim Response As RMAPIResponse

		Dim PFDataResponse1 As New PFDataResponse
		Dim PFDataResponse2 As New PFDataResponse
		Dim PropertyIDClause As String = String.Empty
		Dim ProspectStatusClause As String = String.Empty
		Dim SearchClause As String = String.Empty
		' Each clause keeps its trailing semicolon so that clauses can be chained; only the last
		' one is trimmed. With both lists filled the filter reads
		' PropertyID,in,(...);ProspectStatus,in,(...).
		If PropertyIDs.Count > 0 Then
			PropertyIDClause = "PropertyID,in,(" & Properties.ConvertPropertyListToString(PropertyIDs) & ");"
		End If
		If ProspectStatusList.Count <> 0 Then
			ProspectStatusClause = "ProspectStatus,in,(" & ProspectStatuses.ConvertProspectStatusListToString(ProspectStatusList) & ");"
		End If
		SearchClause = PropertyIDClause & ProspectStatusClause
		SearchClause = SearchClause.TrimEnd(";")
		Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel
		With GetOptions
			.Embeds = "Addresses"
			.Fields = "FirstName,LastName,PropertyID,ProspectID,ProspectStatus,Addresses(AddressTypeID,Street,City,State,PostalCode)"
			.FilterExpression = SearchClause
			.PageNumber = -1
			.PageSize = -1
		End With
		Payload = JsonConvert.SerializeObject(GetOptions)

		'Get the Prospects
		EndPoint = "/Prospects/Search"
		Response = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse1.ProcessRMAPIError(Response, False)

		' The property search reuses only the property clause, so with no property IDs its filter
		' is empty. That clause is trimmed on its own because trimming the combined string did not
		' change it.
		GetOptions = New RentManagerAPIHelper.GetOptionsModel
		With GetOptions
			.Embeds = "PrimaryOwner"
			.Fields = "PrimaryOwner.Name,PrimaryOwnerID,PropertyID,Shortname"
			.FilterExpression = PropertyIDClause.TrimEnd(";")
			.PageNumber = -1
			.PageSize = -1
		End With
		Payload = JsonConvert.SerializeObject(GetOptions)

		'Get the Properties.
		EndPoint = "/Properties/Search"
		Response = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse2.ProcessRMAPIError(Response, False)

		Dim ProspectsRMAPIResponseArray As JArray
		Dim PropertiesRMAPIResponseArray As JArray
		' If either search fails or returns nothing, the method returns the table with its columns
		' and no rows.
		If PFDataResponse1.ReturnCode = 0 And Not String.IsNullOrEmpty(PFDataResponse1.ReturnDataAsJSON) Then
			ProspectsRMAPIResponseArray = JArray.Parse(PFDataResponse1.ReturnDataAsJSON)
		Else
			Return dtReturn
		End If

		If PFDataResponse2.ReturnCode = 0 And Not String.IsNullOrEmpty(PFDataResponse2.ReturnDataAsJSON) Then
			PropertiesRMAPIResponseArray = JArray.Parse(PFDataResponse2.ReturnDataAsJSON)
		Else
			Return dtReturn
		End If

		' Inner join: each prospect is paired with every property object that has the same
		' PropertyID token.
		Dim result = From ps In ProspectsRMAPIResponseArray Join pr In PropertiesRMAPIResponseArray On ps("PropertyID") Equals pr("PropertyID")
					 Select ps, pr
		Dim ProspectJObject As JObject
		Dim PropertyJObject As JObject
		For Each r In result
			ProspectJObject = CType(r.ps, JObject)
			PropertyJObject = CType(r.pr, JObject)
			Dim JToken As JToken
			Dim drReturn As DataRow = dtReturn.NewRow
			drReturn("ProspectID") = ProspectJObject("ProspectID")
			drReturn("LastName") = ProspectJObject("LastName")
			drReturn("FirstName") = ProspectJObject("FirstName")
			' Display name in the form Last, First: a last name L and first name F give "L, F".
			' The same string is the second sort key at the end.
			drReturn("Prospect") = ProspectJObject("LastName").ToString & ", " & ProspectJObject("FirstName").ToString
			drReturn("PropertyID") = ProspectJObject("PropertyID")
			drReturn("Property") = PropertyJObject("ShortName")
			drReturn("ProspectStatus") = ProspectJObject("ProspectStatus")
			If Not IsNothing(PropertyJObject) Then
				drReturn("OwnerID") = PropertyJObject("PrimaryOwnerID")
				drReturn("Owner") = PropertyJObject("PrimaryOwner")("Name")
			Else
				drReturn("OwnerID") = String.Empty
				drReturn("Owner") = String.Empty
			End If
			' Takes the first embedded address whose AddressTypeID matches the ID's string form,
			' so type 2 matches an AddressTypeID of 2. With no match, all four address columns are
			' set to empty strings.
			JToken = (From AddressJToken In ProspectJObject("Addresses")
					  Where AddressJToken("AddressTypeID") = AddressTypeID.ToString).FirstOrDefault
			If Not IsNothing(JToken) Then
				drReturn("Street") = JToken("Street")
				drReturn("City") = JToken("City")
				drReturn("State") = JToken("State")
				drReturn("ZIP") = JToken("PostalCode")
			Else
				drReturn("Street") = String.Empty
				drReturn("City") = String.Empty
				drReturn("State") = String.Empty
				drReturn("ZIP") = String.Empty
			End If
			dtReturn.Rows.Add(drReturn)
		Next
		' Returns a copy sorted by property short name and then by the "Last, First" string;
		' sorting the view leaves dtReturn unchanged.
		Dim dv As New DataView(dtReturn)
		dv.Sort = "Property, Prospect"
		Return dv.ToTable
	End Function
	''' <summary>
	''' Runs the same property and status filter as above but returns the raw reply instead of a
	''' table, so the caller parses the JSON. Each prospect comes back with its contacts, each
	''' contact's type name and a set of address fields.
	''' </summary>
	Public Function GetProspectContactsForProperties(RestURL As String, APIToken As String, PropertyIDs As List(Of Properties), ProspectStatusList As List(Of ProspectStatuses), Optional UseContactAddress As Boolean = True) As PFDataResponse
		Dim APIHelper As New RentManagerAPIHelper
		Dim EndPoint As String
		Dim Payload As String
		Dim Response As RMAPIResponse

		Dim PFDataResponse1 As New PFDataResponse
		Dim SearchClause As String = String.Empty
		If PropertyIDs.Count > 0 Then
			SearchClause &= "PropertyID,in,(" & Properties.ConvertPropertyListToString(PropertyIDs) & ");"
		End If
		If ProspectStatusList.Count <> 0 Then
			SearchClause &= "ProspectStatus,in,(" & ProspectStatuses.ConvertProspectStatusListToString(ProspectStatusList) & ");"
		End If
		SearchClause = SearchClause.TrimEnd(";")

		EndPoint = "/Prospects/Search"
		' ContactPrefix decides whose addresses are embedded and selected. When UseContactAddress
		' is True the request names "Contacts.Addresses" and fields such as
		' "Contacts.Addresses.Street"; when it is False it names the prospect's own "Addresses"
		' and "Addresses.Street".
		Dim ContactPrefix = If(UseContactAddress = True, "Contacts.", String.Empty)
		Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel
		With GetOptions
			.FilterExpression = SearchClause
			.Embeds = $"Contacts,{ContactPrefix}Addresses,Contacts.ContactType"
			.Fields = $"ProspectID,PropertyID,LastName,FirstName,Name,ProspectStatus,{ContactPrefix}Addresses.AddressTypeID,{ContactPrefix}Addresses.Street,{ContactPrefix}Addresses.City,{ContactPrefix}Addresses.State,{ContactPrefix}Addresses.PostalCode,Contacts(ContactID,ContactTypeID,FirstName,LastName,Email,ParentID),Contacts.ContactType.Name"
			.PageNumber = -1
			.PageSize = -1
		End With
		Payload = JsonConvert.SerializeObject(GetOptions)

		'Get the Prospects
		Response = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse1.ProcessRMAPIError(Response, False)

		Return PFDataResponse1
	End Function
	''' <summary>
	''' Single-prospect version of the search above, producing at most one row in the same columns.
	''' It reads the prospect first and then uses the PropertyID from that reply to read the
	''' property and its owner, so the second call depends on the first succeeding. A failure at
	''' either step returns the table with no rows.
	''' </summary>
	Public Function GetProspect(RestURL As String, APIToken As String, ProspectID As Integer, AddressTypeID As Integer) As DataTable
		Dim dtReturn As New DataTable
		dtReturn.Columns.Add("Property", Type.GetType("System.String"))
		dtReturn.Columns.Add("Owner", Type.GetType("System.String"))
		dtReturn.Columns.Add("ProspectID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("LastName", Type.GetType("System.String"))
		dtReturn.Columns.Add("FirstName", Type.GetType("System.String"))
		dtReturn.Columns.Add("Prospect", Type.GetType("System.String"))
		dtReturn.Columns.Add("Street", Type.GetType("System.String"))
		dtReturn.Columns.Add("City", Type.GetType("System.String"))
		dtReturn.Columns.Add("State", Type.GetType("System.String"))
		dtReturn.Columns.Add("ZIP", Type.GetType("System.String"))
		dtReturn.Columns.Add("OwnerID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("PropertyID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("ProspectStatus", Type.GetType("System.String"))


		Dim APIHelper As New RentManagerAPIHelper
		Dim EndPoint As String
		Dim Response As RMAPIResponse
		Dim PFDataResponse1 As New PFDataResponse
		Dim PFDataResponse2 As New PFDataResponse

		'Get the Prospects
		EndPoint = "/Prospects/" & ProspectID.ToString & "?embeds=Addresses&fields=FirstName,LastName,PropertyID,ProspectID,ProspectStatus,Addresses(AddressTypeID,Street,City,State,PostalCode)"
		Response = APIHelper.GetRentManagerData(RestURL, APIToken, EndPoint)
		PFDataResponse1.ProcessRMAPIError(Response, False)
		If PFDataResponse1.ReturnCode <> 0 Or String.IsNullOrEmpty(PFDataResponse1.ReturnDataAsJSON) Then
			Return dtReturn
		End If
		Dim ProspectJSONObject As JObject = JObject.Parse(PFDataResponse1.ReturnDataAsJSON)

		'Get the Property Owner
		EndPoint = "/Properties/" & ProspectJSONObject("PropertyID").ToString & "?embeds=PrimaryOwner&fields=PrimaryOwner.Name,PrimaryOwnerID,PropertyID,Shortname"
		Response = APIHelper.GetRentManagerData(RestURL, APIToken, EndPoint)
		PFDataResponse2.ProcessRMAPIError(Response, False)
		If PFDataResponse2.ReturnCode <> 0 Or String.IsNullOrEmpty(PFDataResponse2.ReturnDataAsJSON) Then
			Return dtReturn
		End If
		Dim PropertiesJSONObject As JObject = JObject.Parse(PFDataResponse2.ReturnDataAsJSON)
		Dim drReturn As DataRow = dtReturn.NewRow
		drReturn("ProspectID") = ProspectJSONObject("ProspectID")
		drReturn("LastName") = ProspectJSONObject("LastName")
		drReturn("FirstName") = ProspectJSONObject("FirstName")
		drReturn("Prospect") = ProspectJSONObject("LastName").ToString & ", " & ProspectJSONObject("FirstName").ToString
		drReturn("PropertyID") = ProspectJSONObject("PropertyID")
		drReturn("Property") = PropertiesJSONObject("ShortName")
		drReturn("ProspectStatus") = ProspectJSONObject("ProspectStatus")
		drReturn("OwnerID") = PropertiesJSONObject("PrimaryOwnerID")
		drReturn("Owner") = PropertiesJSONObject("PrimaryOwner")("Name")

		' Same address choice as in the search: the first address of the requested type, otherwise
		' empty strings.
		Dim JToken = (From AddressJToken In ProspectJSONObject("Addresses")
					  Where AddressJToken("AddressTypeID") = AddressTypeID.ToString).FirstOrDefault
		If Not IsNothing(JToken) Then
			drReturn("Street") = JToken("Street")
			drReturn("City") = JToken("City")
			drReturn("State") = JToken("State")
			drReturn("ZIP") = JToken("PostalCode")
		Else
			drReturn("Street") = String.Empty
			drReturn("City") = String.Empty
			drReturn("State") = String.Empty
			drReturn("ZIP") = String.Empty
		End If
		dtReturn.Rows.Add(drReturn)
		Return dtReturn
	End Function
	''' <summary>
	''' Lists the address types available for prospects in a four-column table sorted by SortOrder.
	''' Unlike the other readers it parses the raw text in Response.ReturnData. It requires
	''' ReturnCode 0 and non-empty text; otherwise it returns the sorted table with no rows.
	''' </summary>
	Public Function GetProspectAddressTypes(RestURL As String, APIToken As String) As DataTable
		Dim APIHelper As New RentManagerAPIHelper
		Dim EndPoint As String
		Dim Response As RMAPIResponse
		Dim dtReturn As New DataTable
		Dim PFDataResponse As New PFDataResponse

		EndPoint = "/Prospects/AddressTypes"
		Response = APIHelper.GetRentManagerData(RestURL, APIToken, EndPoint)
		PFDataResponse.ProcessRMAPIError(Response, False)
		dtReturn.Columns.Add("AddressTypeID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("Name", Type.GetType("System.String"))
		dtReturn.Columns.Add("Description", Type.GetType("System.String"))
		dtReturn.Columns.Add("SortOrder", Type.GetType("System.Int32"))

		If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(Response.ReturnData) Then
			Dim JSONObject As JArray = JArray.Parse(Response.ReturnData)
			For Each AddressType As JObject In JSONObject
				Dim drReturn As DataRow = dtReturn.NewRow
				drReturn("AddressTypeID") = AddressType("AddressTypeID")
				drReturn("Name") = AddressType("Name")
				drReturn("Description") = AddressType("Description")
				drReturn("SortOrder") = AddressType("SortOrder")
				dtReturn.Rows.Add(drReturn)
			Next
		End If
		Dim dv As New DataView(dtReturn)
		dv.Sort = "SortOrder"
		Return dv.ToTable
	End Function
	''' <summary>
	''' Creates one history note for a prospect, stamped with the local time, and posts it to that
	''' prospect's HistoryNotes endpoint. The note's ParentID and the endpoint both come from
	''' ProspectID, so they always refer to the same prospect.
	''' </summary>
	Public Function AddProspectHistoryNote(ByVal RestURL As String,
									   ByVal APIToken As String,
									   ProspectID As Integer,
									   NoteText As String,
									   HistoryCategoryID As Integer) As PFDataResponse
		Dim PFDataResponse1 As New PFDataResponse
		Dim Note As New History
		Dim Attachment1 As New Attachment
		Dim APIHelper As New RentManagerAPIHelper
		Dim Response As RMAPIResponse

		With Note
			.HistoryDate = Date.Now
			.HistoryID = -1
			.Note = NoteText
			.ParentID = ProspectID
			.HistoryCategoryID = HistoryCategoryID
		End With

		' Unspecified zone handling makes Json.NET write the timestamp without a time zone offset,
		' so the note date is sent as the clock time it was taken. The create and edit methods
		' below use the same setting.
		Dim JSONSettings = New JsonSerializerSettings
		JSONSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
		Dim Payload = JsonConvert.SerializeObject(Note, JSONSettings)
		Dim EndPoint = "/Prospects/" & ProspectID.ToString & "/HistoryNotes"
		Response = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse1.ProcessRMAPIError(Response, False)
		Return PFDataResponse1
	End Function
	''' <summary>
	''' Joins prospect IDs with commas in list order, keeping duplicates: IDs 4 and 9 give "4,9",
	''' and an empty list gives an empty string.
	''' </summary>
	Public Shared Function ConvertProspectListToString(ProspectList As List(Of Prospects)) As String
		Dim ProspectString As String = String.Empty
		For Each Prospect In ProspectList
			ProspectString &= Prospect.ProspectID.ToString & ","
		Next
		If ProspectString.Length > 0 Then
			ProspectString = ProspectString.TrimEnd(",")
		End If
		Return ProspectString
	End Function
	''' <summary>
	''' Reads every history entry of one prospect, ordered by HistoryDate through the
	''' orderingOptions query, with the creating user embedded. Rows keep the order of the reply,
	''' and the User column stays DBNull for an entry that has no CreateUser object.
	''' </summary>
	Public Function GetHistory(RestURL As String, APIToken As String, ProspectID As Integer) As DataTable
		Dim APIHelper As New RentManagerAPIHelper
		Dim EndPoint As String
		Dim Response As RMAPIResponse
		Dim dtReturn As New DataTable
		Dim PFDataResponse As New PFDataResponse

		EndPoint = "/Prospects/" & ProspectID.ToString & "/History?embeds=CreateUser&orderingOptions=HistoryDate&fields=CreateUser.UserName,CreateUserID,HistoryDate,HistoryID,HistoryType,Note,ParentID"
		Response = APIHelper.GetRentManagerData(RestURL, APIToken, EndPoint)
		PFDataResponse.ProcessRMAPIError(Response, False)
		dtReturn.Columns.Add("Type", Type.GetType("System.String"))
		dtReturn.Columns.Add("ID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("ProspectID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("Date", Type.GetType("System.DateTime"))
		dtReturn.Columns.Add("Description", Type.GetType("System.String"))
		dtReturn.Columns.Add("UserID", Type.GetType("System.Int32"))
		dtReturn.Columns.Add("User", Type.GetType("System.String"))

		If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(Response.ReturnData) Then
			Dim JSONObject As JArray = JArray.Parse(Response.ReturnData)
			For Each HistoryItem As JObject In JSONObject
				Dim drReturn As DataRow = dtReturn.NewRow
				drReturn("Type") = HistoryItem("HistoryType")
				drReturn("ID") = HistoryItem("HistoryID")
				drReturn("ProspectID") = HistoryItem("ParentID")
				drReturn("Date") = HistoryItem("HistoryDate")
				drReturn("Description") = HistoryItem("Note")
				drReturn("UserID") = HistoryItem("CreateUserID")
				If Not IsNothing(HistoryItem("CreateUser")) Then
					drReturn("User") = HistoryItem("CreateUser")("Username")
				End If
				dtReturn.Rows.Add(drReturn)
			Next
		End If
		Return dtReturn
	End Function
	''' <summary>
	''' General prospect search driven by GetProspectsParameters. Each non-empty list adds an "in"
	''' clause, each set date adds a bound on the stage-history creation date, and each Include flag
	''' adds both a fields section and its matching embed. The options object is passed to the
	''' generic PostRentManagerData overload as an object, not as a serialized string, and that
	''' call's typed reply is returned directly.
	''' </summary>
	Public Function GetProspects(RestURL As String, APIToken As String, Filter As GetProspectsParameters) As PFDataResponse(Of Prospects)
		Dim PropertyClause As String = String.Empty
		If Not Filter.PropertyIDs Is Nothing AndAlso Filter.PropertyIDs.Count > 0 Then
			PropertyClause = "PropertyID,in,(" & String.Join(",", Filter.PropertyIDs.Select(Function(x) x.ToString).ToArray) & ");"
		End If

		Dim ProspectIDClause As String = String.Empty
		If Not Filter.ProspectIDs Is Nothing AndAlso Filter.ProspectIDs.Count > 0 Then
			ProspectIDClause = "ProspectID,in,(" & String.Join(",", Filter.ProspectIDs.Select(Function(x) x.ToString).ToArray) & ");"
		End If

		Dim ProspectLostReasonClause As String = String.Empty
		If Not Filter.ProspectLostReasonID Is Nothing AndAlso Filter.ProspectLostReasonID.Count > 0 Then
			ProspectLostReasonClause = "ProspectLostReasonID,in,(" & String.Join(",", Filter.ProspectLostReasonID.Select(Function(x) x.ToString).ToArray) & ");"
		End If

		Dim CurrentProspectStageIDClause As String = String.Empty
		If Not Filter.CurrentProspectStageIDs Is Nothing AndAlso Filter.CurrentProspectStageIDs.Count > 0 Then
			CurrentProspectStageIDClause = "CurrentProspectStage.ProspectStageID,in,(" & String.Join(",", Filter.CurrentProspectStageIDs.Select(Function(x) x.ToString).ToArray) & ");"
		End If

		Dim ProspectStatusClause As String = String.Empty
		If Not Filter.ProspectStatuses Is Nothing AndAlso Filter.ProspectStatuses.Count > 0 Then
			ProspectStatusClause = "ProspectStatus,in,(" & String.Join(",", Filter.ProspectStatuses.Select(Function(x) x.ToString).ToArray) & ");"
		End If

		Dim ProspectStageHistoryFromCreateDateClause As String = String.Empty
		' Nothing for a Date is its default value, so a date left unset adds no clause. The lower
		' bound is inclusive (ge) on the date given.
		If Not Filter.ProspectStageHistoryFromCreateDate = Nothing Then
			ProspectStageHistoryFromCreateDateClause = "ProspectStageHistory.CreateDate,ge," & Filter.ProspectStageHistoryFromCreateDate.ToString("yyyy-MM-dd") & ";"
		End If
		Dim ProspectStageHistoryToCreateDateClause As String = String.Empty
		' The upper bound is exclusive (lt) on the next day, so the whole To day is included: a To
		' date of the 15th becomes lt the 16th, which still admits entries created late on the
		' 15th.
		If Not Filter.ProspectStageHistoryToCreateDate = Nothing Then
			ProspectStageHistoryToCreateDateClause = "ProspectStageHistory.CreateDate,lt," & Filter.ProspectStageHistoryToCreateDate.AddDays(1).ToString("yyyy-MM-dd") & ";"
		End If

		' Every clause ends in a semicolon, so any clause can be empty without leaving a gap; only
		' the final semicolon is trimmed. For example, PropertyIDs {3,7} and ProspectStatuses {1}
		' with no dates give "PropertyID,in,(3,7);ProspectStatus,in,(1)".
		Dim SearchClause As String = (ProspectStageHistoryFromCreateDateClause & ProspectStageHistoryToCreateDateClause & PropertyClause &
					 ProspectIDClause & CurrentProspectStageIDClause & ProspectLostReasonClause &
					 ProspectStatusClause).TrimEnd(";")

		' The base field list is always requested. Each flag adds its section with a trailing
		' comma, and TrimEnd removes whichever comma ends up last. Every flag adds to both Fields
		' and Embeds, so the two lists always name the same sections.
		Dim IncludeFields = ("ProspectID,ProspectDisplayID,CurrentProspectStageID,EntityType,Name,FirstName,LastName,PropertyID,ProspectLostReasonID,ProspectStatus,ExpectedLeaseStart,ExpectedLeaseEnd,ProspectColorID,LeasingAgentID,LeadSourceID,Comment," &
						   If(Filter.IncludeProspectStageHistory = True, "ProspectStageHistory(ProspectStageHistoryID,ProspectStageID,FromDate,ToDate,CreateDate),", String.Empty) &
						   If(Filter.IncludePropertyInfo = True, "Property(PropertyID,Name,ShortName),", String.Empty) &
						   If(Filter.IncludeAddresses = True, "Addresses(AddressID,AddressTypeID,Address,Street,City,State,PostalCode,IsPrimary),", String.Empty) &
						   If(Filter.IncludeCurrentProspectStage = True, "CurrentProspectStage(ProspectStageID,Name,Description,IsActive,SortOrder)", String.Empty)).TrimEnd(",")
		Dim Embeds = (If(Filter.IncludeProspectStageHistory = True, "ProspectStageHistory,", String.Empty) &
					 If(Filter.IncludePropertyInfo = True, "Property,", String.Empty) &
					 If(Filter.IncludeAddresses = True, "Addresses,", String.Empty) &
					 If(Filter.IncludeCurrentProspectStage = True, "CurrentProspectStage", String.Empty)).TrimEnd(",")
		Dim EndPoint = "/Prospects/Search"

		Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel
		With GetOptions
			.Embeds = Embeds
			.FilterExpression = SearchClause
			.Fields = IncludeFields
			.PageNumber = -1
			.PageSize = -1
		End With
		Dim APIHelper As New RentManagerAPIHelper
		Return APIHelper.PostRentManagerData(Of Prospects)(RestURL, APIToken, EndPoint, GetOptions)
	End Function
	''' <summary>
	''' Filter for GetProspects. Lists left Nothing or empty, dates left at their default and flags
	''' left False add nothing, so a default instance searches with no filter and returns only the
	''' base fields.
	''' </summary>
	Public Class GetProspectsParameters
		Public Property PropertyIDs As List(Of Integer)
		Public Property ProspectIDs As List(Of Integer)
		Public Property CurrentProspectStageIDs As List(Of Integer)
		Public Property ProspectStatuses As List(Of Integer)
		Public Property ProspectLostReasonID As List(Of Integer)
		Public Property ProspectStageHistoryFromCreateDate As Date
		Public Property ProspectStageHistoryToCreateDate As Date
		Public Property IncludePropertyInfo As Boolean
		Public Property IncludeProspectStageHistory As Boolean
		Public Property IncludeCurrentProspectStage As Boolean
		Public Property IncludeAddresses As Boolean
	End Class
	''' <summary>
	''' Posts this instance as a new prospect. The save options become the saveOptions query as
	''' Boolean text; with both set to True it reads
	''' "CreationHistoryMessage,True;MoveTransactions,True". The embeds list names only child
	''' collections that hold items.
	''' </summary>
	Public Function CreateProspect(RestURL As String, APIToken As String, SaveOptions As ProspectSaveOptions) As PFDataResponse
		Dim APIHelper As New RentManagerAPIHelper
		Dim PFDataResponse1 As New PFDataResponse
		Dim EndPoint As String = "/Prospects?saveOptions=CreationHistoryMessage," & SaveOptions.CreationHistoryMessage.ToString & ";MoveTransactions," & SaveOptions.MoveTransactions.ToString

		If Me.UserDefinedValues.Count + Me.History.Count + Me.HistoryNotes.Count + Me.HistoryCalls.Count + Me.HistoryVisits.Count + Me.HistoryEmails.Count + Me.Contacts.Count + Me.Addresses.Count > 0 Then
			EndPoint &= "&embeds="
			If Me.Addresses.Count > 0 Then
				EndPoint &= "Addresses,"
			End If
			If Me.UserDefinedValues.Count > 0 Then
				EndPoint &= "UserDefinedValues,"
			End If
			If Me.HistoryNotes.Count > 0 Then
				EndPoint &= "HistoryNotes,"
			End If
			If Me.HistoryCalls.Count > 0 Then
				EndPoint &= "HistoryCalls,"
			End If
			If Me.HistoryVisits.Count > 0 Then
				EndPoint &= "HistoryVisits,"
			End If
			If Me.HistoryEmails.Count > 0 Then
				EndPoint &= "HistoryEmails,"
			End If

			If Me.Contacts.Count > 0 Then
				EndPoint &= "Contacts,"
				' These checks read PhoneNumbers and UserDefinedValues on every contact, so each
				' contact must have both lists set. The sub-embed is added when at least one
				' contact has items in that list.
				If (From x In Me.Contacts Where x.PhoneNumbers.Count > 0).Count > 0 Then
					EndPoint &= "Contacts.PhoneNumbers,"
				End If
				If (From x In Me.Contacts Where x.UserDefinedValues.Count > 0).Count > 0 Then
					EndPoint &= "Contacts.UserDefinedValues,"
				End If
			End If
			' Trim removes the comma after the last embed added. With addresses and one contact
			' that has phone numbers, the suffix reads
			' "&embeds=Addresses,Contacts,Contacts.PhoneNumbers".
			EndPoint = EndPoint.Trim(",")
		End If

		Dim JSONSettings = New JsonSerializerSettings
		JSONSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
		Dim Payload = JsonConvert.SerializeObject(Me, JSONSettings)

		Dim Response As RMAPIResponse = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse1.ProcessRMAPIError(Response, False)
		Return PFDataResponse1
	End Function
	''' <summary>
	''' Saves changes to an existing prospect by posting this whole instance to the Prospects
	''' endpoint, with FieldsToSave inserted unchanged as the fields query value. Addresses and
	''' UserDefinedValues are named in the embeds query only when they are set and not empty.
	''' </summary>
	Public Function EditProspect(ByVal RestURL As String, APIToken As String, FieldsToSave As String) As PFDataResponse
		Dim PFDataResponse1 As New PFDataResponse
		Dim APIHelper As New RentManagerAPIHelper

		'Save the Prospect Information
		Dim JSONSettings = New JsonSerializerSettings
		JSONSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
		Dim SaveEmbeds As String = String.Empty
		If Not Me.UserDefinedValues Is Nothing AndAlso Me.UserDefinedValues.Count > 0 Then
			SaveEmbeds &= "UserDefinedValues,"
		End If
		If Not Me.Addresses Is Nothing AndAlso Me.Addresses.Count > 0 Then
			SaveEmbeds &= "Addresses,"
		End If
		SaveEmbeds = SaveEmbeds.TrimEnd(",")
		Dim Payload As String = JsonConvert.SerializeObject(Me, JSONSettings)
		Dim EndPoint = $"/Prospects?fields={FieldsToSave}{If(SaveEmbeds.Length > 0, "&embeds=" & SaveEmbeds, String.Empty)}"
		Dim Response As RMAPIResponse = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse1.ProcessRMAPIError(Response, False)
		Return PFDataResponse1
	End Function
	''' <summary>
	''' Posts a batch of history entries in one request. A missing or empty list returns ReturnCode
	''' -999 with a message and makes no call. The endpoint comes from the first item's
	''' RMAPIEndPointName, so the whole batch goes to that one endpoint and should hold entries of
	''' one kind.
	''' </summary>
	Public Function CreateHistory(RestURL As String, APIToken As String, HistoryList As List(Of History)) As PFDataResponse
		Dim APIHelper As New RentManagerAPIHelper
		Dim EndPoint As String
		Dim Payload As String
		Dim Response As RMAPIResponse
		Dim PFDataResponse1 As New PFDataResponse
		If HistoryList Is Nothing OrElse HistoryList.Count <= 0 Then
			Return New PFDataResponse With {.ReturnCode = -999, .ErrorMessage = "No history items were given to save."}
		End If
		EndPoint = $"/Prospects/{HistoryList.First.RMAPIEndPointName}"
		Dim JSONSettings = New JsonSerializerSettings
		JSONSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
		Payload = JsonConvert.SerializeObject(HistoryList, JSONSettings)
		Response = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse1.ProcessRMAPIError(Response, False)
		Return PFDataResponse1
	End Function
	''' <summary>
	''' Works like CreateHistory but adds FieldsToSave as the fields query value; the same -999
	''' early return applies to a missing or empty list.
	''' </summary>
	Public Function EditHistory(RestURL As String, APIToken As String, HistoryList As List(Of History), FieldsToSave As String) As PFDataResponse
		Dim APIHelper As New RentManagerAPIHelper
		Dim EndPoint As String
		Dim Payload As String
		Dim Response As RMAPIResponse
		Dim PFDataResponse1 As New PFDataResponse
		If HistoryList Is Nothing OrElse HistoryList.Count <= 0 Then
			Return New PFDataResponse With {.ReturnCode = -999, .ErrorMessage = "No items were give to save."}
		End If
		EndPoint = $"/Prospects/{HistoryList.First.RMAPIEndPointName}?fields={FieldsToSave}"
		Dim JSONSettings = New JsonSerializerSettings
		JSONSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
		Payload = JsonConvert.SerializeObject(HistoryList, JSONSettings)
		Response = APIHelper.PostRentManagerData(RestURL, APIToken, EndPoint, Payload)
		PFDataResponse1.ProcessRMAPIError(Response, False)
		Return PFDataResponse1
	End Function
	''' <summary>
	''' Flags written into CreateProspect's saveOptions query as True or False.
	''' </summary>
	Public Class ProspectSaveOptions
		Public Property CreationHistoryMessage As Boolean
		Public Property MoveTransactions As Boolean
	End Class
End Class
