' Reads and writes user-defined field definitions and values through a remote REST API via
' RentManagerAPIHelper, and turns the JSON replies into DataTables or PFDataResponse objects. Each
' call builds a resource path from a fields list and an optional filter string, sends it, and
' passes the reply to PFDataResponse.ProcessRMAPIError before any data is read.
' GetUserDefinedFieldComboList builds on GetUserDefinedField and splits the ComboList text of its
' single row into indexed options. The tenant, prospect and prospect-link queries all use
' ConvertUserDefinedFieldsListToString to write field IDs into an "in" filter.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class UserDefinedFields

    ''' <summary>
    ''' Divides the options inside a ComboList string, so "Red|Green|Blue" holds three options.
    ''' </summary>
    Private Const ComboListSeparator As String = "|"

    Public Property UserDefinedFieldID As Integer
    Public Property Name As String
    Public Property Value As String
    Public Property SortOrder As Integer
    Public Property IsRequired As Boolean
    Public Property FieldType As String
    Public Property PrecisionValue As Integer
    Public Property DefaultValue As String
    Public Property ParentType As String
    ''' <summary>
    ''' Options joined by ComboListSeparator; GetUserDefinedFieldComboList is the method here that
    ''' splits them apart.
    ''' </summary>
    Public Property ComboList As String
    ''' <summary>
    ''' Matches the ProspectUserDefinedFieldLink embed that
    ''' GetUserDefinedFieldProspectLinkForUserDefinedFieldList asks for.
    ''' </summary>
    Public Property ProspectUserDefinedFieldLink As ProspectUserDefinedFieldLinkModel

    ''' <summary>
    ''' Returns a table with the nine definition columns and at most one row; the table is empty if
    ''' the call reports an error or returns no data.
    ''' </summary>
    Public Function GetUserDefinedField(RestURL As String, APIToken As String, UserDefinedFieldID As Integer) As System.Data.DataTable
        Dim api As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim ResourceName As String = ""
        Dim Response As RMAPIResponse
        Dim dt As New DataTable

        ' For ID 12 the path becomes "/UserDefinedFields/12/Search?fields=..." and asks only for
        ' the columns the table holds.
        ResourceName = String.Format("/UserDefinedFields/{0}/Search?fields=ComboList,DefaultValue,FieldType,IsRequired,Name,ParentType,PrecisionValue,SortOrder,UserDefinedFieldID", UserDefinedFieldID)
        Response = api.GetRentManagerData(RestURL, APIToken, ResourceName)
        ' Must run before ReturnCode is checked below, because it is this call that fills
        ' PFResponse from the raw reply.
        PFResponse.ProcessRMAPIError(Response, False)

        dt.Columns.Add("UserDefinedFieldID", Type.GetType("System.Int32"))
        dt.Columns.Add("Name", Type.GetType("System.String"))
        dt.Columns.Add("ComboList", Type.GetType("System.String"))
        dt.Columns.Add("DefaultValue", Type.GetType("System.String"))
        dt.Columns.Add("FieldType", Type.GetType("System.String"))
        dt.Columns.Add("IsRequired", Type.GetType("System.Boolean"))
        dt.Columns.Add("ParentType", Type.GetType("System.String"))
        dt.Columns.Add("PrecisionValue", Type.GetType("System.Int32"))
        dt.Columns.Add("SortOrder", Type.GetType("System.Int32"))


        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(Response.ReturnData) Then
            ' The reply is parsed as one JSON object, not an array, so at most one row is ever
            ' added.
            Dim jObj As JObject = JObject.Parse(Response.ReturnData)
            Dim dtRow As DataRow = dt.NewRow
            dtRow("UserDefinedFieldID") = jObj("UserDefinedFieldID")
            dtRow("Name") = jObj("Name")
            dtRow("ComboList") = jObj("ComboList")
            dtRow("DefaultValue") = jObj("DefaultValue")
            dtRow("FieldType") = jObj("FieldType")
            dtRow("IsRequired") = jObj("IsRequired")
            dtRow("ParentType") = jObj("ParentType")
            dtRow("PrecisionValue") = jObj("PrecisionValue")
            dtRow("SortOrder") = jObj("SortOrder")
            dt.Rows.Add(dtRow)
        End If

        Return dt
    End Function
    ''' <summary>
    ''' Depends on GetUserDefinedField returning exactly one row, and returns only the two-column
    ''' table when that does not hold.
    ''' </summary>
    Public Function GetUserDefinedFieldComboList(RestURL As String, APIToken As String, UserDefinedFieldID As Integer) As System.Data.DataTable
        'Return DataTable
        'Fields:
        'Index as integer
        'Value as string

        Dim rtnTable As New System.Data.DataTable
        rtnTable.Columns.Add("Index", Type.GetType("System.Int32"))
        rtnTable.Columns.Add("Value", Type.GetType("System.String"))

        Dim dtUDF As DataTable = Me.GetUserDefinedField(RestURL, APIToken, UserDefinedFieldID)
        ' Zero rows means the field was not found or the call failed, so the caller gets an empty
        ' option list rather than an exception.
        If dtUDF.Rows.Count <> 1 Then
            Return rtnTable
        End If

        Dim ComboListString As String = dtUDF(0)("ComboList")
        ' Text with no separator yields no rows, so a ComboList holding a single option with no
        ' "|" produces an empty table.
        If ComboListString.Length > 0 And ComboListString.Contains(ComboListSeparator) Then
            ' "Red|Green|" gives rows (0,"Red"), (1,"Green") and (2,""), because a trailing
            ' separator leaves an empty last entry.
            Dim udfOptions As String() = ComboListString.Split(ComboListSeparator)
            For ndx As Integer = 0 To udfOptions.GetUpperBound(0)
                Dim dtrow As DataRow = rtnTable.NewRow
                dtrow("Index") = ndx
                dtrow("Value") = udfOptions(ndx)
                rtnTable.Rows.Add(dtrow)
            Next
        End If

        Return rtnTable
    End Function

    ''' <summary>
    ''' Fetches tenant field values narrowed by tenant and field IDs; both lists must be non-null,
    ''' since Count is read on each.
    ''' </summary>
    Public Function GetUserDefinedValuesForTenantList(RestURL As String, APIToken As String, TenantIDs As List(Of Tenants), UserDefinedFieldList As List(Of UserDefinedFields)) As PFDataResponse
        Dim api As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim dtUDFList As New DataTable
        Dim ResourceName As String = ""
        Dim Response As RMAPIResponse
        Dim FilterString As String = String.Empty



        ' With no tenants and fields 3 and 8, the result is
        ' "&filters=UserDefinedFieldID,in,(3,8)"; the ";" that joins the two conditions is added
        ' only when both lists have items.
        If TenantIDs.Count > 0 Or UserDefinedFieldList.Count > 0 Then
            FilterString = "&filters="
            If TenantIDs.Count > 0 Then
                FilterString &= "ParentID,in,(" & Tenants.ConvertTenantListToString(TenantIDs) & ")"
                If UserDefinedFieldList.Count > 0 Then
                    FilterString &= ";"
                End If
            End If
            If UserDefinedFieldList.Count > 0 Then
                FilterString &= "UserDefinedFieldID,in,(" & ConvertUserDefinedFieldsListToString(UserDefinedFieldList) & ")"
            End If

        End If


        ' An empty FilterString leaves no filter on the request, so values for every tenant and
        ' every field are asked for.
        ResourceName = String.Format("/Tenants/UserDefinedValues?fields=ParentID,UserDefinedFieldID,UserDefinedValueID,Value{0}", FilterString)
        Response = api.GetRentManagerData(RestURL, APIToken, ResourceName)
        ' The reply goes back unparsed inside PFResponse, and the caller reads the value rows from
        ' it.
        PFResponse.ProcessRMAPIError(Response, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' Works like GetUserDefinedValuesForTenantList but with prospect IDs and the Prospects path;
    ''' the same filter rules apply.
    ''' </summary>
    Public Function GetUserDefinedValuesForProspectList(RestURL As String, APIToken As String, ProspectIDs As List(Of Prospects), UserDefinedFieldList As List(Of UserDefinedFields)) As PFDataResponse
        Dim api As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim dtUDFList As New DataTable
        Dim ResourceName As String = ""
        Dim Response As RMAPIResponse
        Dim FilterString As String = String.Empty

        If ProspectIDs.Count > 0 Or UserDefinedFieldList.Count > 0 Then
            FilterString = "&filters="
            If ProspectIDs.Count > 0 Then
                FilterString &= "ParentID,in,(" & Prospects.ConvertProspectListToString(ProspectIDs) & ")"
                If UserDefinedFieldList.Count > 0 Then
                    FilterString &= ";"
                End If
            End If
            If UserDefinedFieldList.Count > 0 Then
                FilterString &= "UserDefinedFieldID,in,(" & ConvertUserDefinedFieldsListToString(UserDefinedFieldList) & ")"
            End If

        End If


        ResourceName = String.Format("/Prospects/UserDefinedValues?fields=ParentID,UserDefinedFieldID,UserDefinedValueID,Value{0}", FilterString)
        Response = api.GetRentManagerData(RestURL, APIToken, ResourceName)
        PFResponse.ProcessRMAPIError(Response, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' One stored value of a field for one parent record, with UserDefinedValueID identifying the
    ''' stored value.
    ''' </summary>
    Public Class UserDefinedValue

        Public Property UserDefinedFieldID As Integer
        Public Property UserDefinedValueID As Integer
        Public Property ParentID As Integer
        Public Property Name As String
        Public Property Value As String
        Public Property [Property] As Properties
        Public Property Tenant As Tenants
        Public Property Unit As Units
        Public Property Contact As Contact
        ''' <summary>
        ''' Merges DataDictionary (field ID to new value) into UDVList. With list {field 4} and
        ''' dictionary {4:"x", 9:"y"}, field 4 gets "x" and a new entry is added for field 9 with ID
        ''' -1, the given ParentID and value "y".
        ''' </summary>
        Public Function AddOrUpdateList(UDVList As List(Of UserDefinedValue), ParentID As Integer, DataDictionary As Dictionary(Of Integer, String)) As List(Of UserDefinedValue)
            ' A Nothing list is replaced by a new one, so the returned list is not always the one
            ' passed in.
            If UDVList Is Nothing Then
                UDVList = New List(Of UserDefinedValue)
            End If
            For Each kvp As KeyValuePair(Of Integer, String) In DataDictionary
                ' A new entry is created only when no item has this field ID, so the update that
                ' follows always finds a match.
                If UDVList.Where(Function(x) x.UserDefinedFieldID = kvp.Key).Count <= 0 Then
                    Dim newudv As New UserDefinedValue
                    newudv.UserDefinedValueID = -1
                    newudv.UserDefinedFieldID = kvp.Key
                    newudv.ParentID = ParentID
                    UDVList.Add(newudv)
                End If
                ' When the list holds duplicates for a field, only the first one gets the value.
                ' ParentID is set only on new entries.
                UDVList.Where(Function(x) x.UserDefinedFieldID = kvp.Key).First.Value = kvp.Value
            Next
            Return UDVList
        End Function


    End Class
    Public Class GetUserDefinedValueParms
        Public Property PropertyIDs As List(Of Integer)
        Public Property UnitIDs As List(Of Integer)
        Public Property AssetIDs As List(Of Integer)
        Public Property UserDefinedFieldIDs As List(Of Integer)
        Public Property IncludePropertyInfo As Boolean
        Public Property IncludeUnitInfo As Boolean
        Public Property IncludeAssetInfo As Boolean
    End Class

    ''' <summary>
    ''' An empty or Nothing ParentType means GetUserDefinedFields applies no ParentType filter.
    ''' </summary>
    Public Class GetUserDefinedFieldParams
        Public Property ParentType As String
    End Class

    ''' <summary>
    ''' Lists field definitions, optionally for one parent type, and returns the reply typed as
    ''' UserDefinedFields; Filter itself must not be Nothing.
    ''' </summary>
    Public Function GetUserDefinedFields(RestURL As String, APIToken As String, Filter As GetUserDefinedFieldParams) As PFDataResponse(Of UserDefinedFields)
        Dim RMFilterString As String = String.Empty
        ' "Tenant" gives "ParentType,eq,Tenant;", and the TrimEnd below strips the ";" that ends
        ' each condition.
        If Filter.ParentType IsNot Nothing AndAlso Filter.ParentType.Length > 0 Then
            RMFilterString = "ParentType,eq," & Filter.ParentType & ";"
        End If
        'strip any trailing ";" character
        RMFilterString = RMFilterString.TrimEnd(";")
        ' The trailing comma is cut off by the TrimEnd that follows, so each field name can end in
        ' ",".
        Dim RMFields As String = String.Format("UserDefinedFieldID,SortOrder,Name,FieldType,ParentType,ComboList,DefaultValue,IsRequired,PrecisionValue,")
        Dim RMEmbeds As String = String.Empty

        'strip any trailing "," character
        RMFields = RMFields.TrimEnd(",")

        Dim ResourceName As String = String.Format("/UserDefinedFields/Search")

        Dim RMOptions As New RentManagerAPIHelper.GetOptionsModel With {.Embeds = RMEmbeds _
                                                     , .FilterExpression = RMFilterString _
                                                     , .Fields = RMFields _
                                                     , .PageNumber = -1 _
                                                     , .PageSize = -1
        }
        Dim Api As New RentManagerAPIHelper
        ' The options are sent in a POST to the Search path, not in a query string.
        Return Api.PostRentManagerData(Of UserDefinedFields)(RestURL, APIToken, ResourceName, RMOptions)

    End Function

    ''' <summary>
    ''' Sends every definition in UDFs as one JSON array in a single POST and returns the processed
    ''' reply.
    ''' </summary>
    Public Function CreateUserDefinedFields(RestURL As String, APIToken As String, UDFs As List(Of UserDefinedFields)) As PFDataResponse

        Dim ApiHelper As New RentManagerAPIHelper()
        Dim PFResponse As New PFDataResponse()
        Dim ResourceName = "/UserDefinedFields"
        Dim SerializeSettings As New JsonSerializerSettings With {.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified}

        ' Serializes every public property, so Value and ProspectUserDefinedFieldLink are sent
        ' too.
        Dim PostBacks As String = Newtonsoft.Json.JsonConvert.SerializeObject(UDFs, SerializeSettings)

        Dim Response As RMAPIResponse = ApiHelper.PostRentManagerData(RestURL, APIToken, ResourceName, PostBacks)

        PFResponse.ProcessRMAPIError(Response, False)

        Return PFResponse

    End Function

    ''' <summary>
    ''' The link between a prospect field and a tenant field, as read through the
    ''' ProspectUserDefinedFieldLink embed.
    ''' </summary>
    Public Class ProspectUserDefinedFieldLinkModel

        Public Property ProspectUserDefinedFieldLinkID As Integer
        Public Property ProspectUserDefinedFieldID As Integer
        ''' <summary>
        ''' The corresponding TenantUserDefinedFieldID.  
        ''' It is expected that in IxbeTix the two will be the same and in Rent Manager they will not be.
        ''' IxbeTix Tenants/Prospects are populated from a User Defined Field with a Tenant context.
        ''' </summary>
        ''' <returns></returns>
        Public Property TenantUserDefinedFieldID As Integer
        Public Property IsSynchronized As Boolean
    End Class

    ''' <summary>
    ''' Reads field IDs and names with their embedded prospect link. An empty list sends no filter,
    ''' so every field is returned.
    ''' </summary>
    Public Function GetUserDefinedFieldProspectLinkForUserDefinedFieldList(RestURL As String, APIToken As String, UserDefinedFieldList As List(Of UserDefinedFields)) As PFDataResponse
        Dim api As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim dtUDFList As New DataTable
        Dim ResourceName As String = ""
        Dim Response As RMAPIResponse
        Dim FilterString As String = String.Empty

        If UserDefinedFieldList.Count > 0 Then
            FilterString = ("&filters=UserDefinedFieldID,in,(" & ConvertUserDefinedFieldsListToString(UserDefinedFieldList) & ")")
        End If


        ResourceName = String.Format("/UserDefinedFields?embeds=ProspectUserDefinedFieldLink&fields=UserDefinedFieldID,Name,ProspectUserDefinedFieldLink(ProspectUserDefinedFieldLinkID,ProspectUserDefinedFieldID,TenantUserDefinedFieldID,IsSynchronized){0}", FilterString)
        Response = api.GetRentManagerData(RestURL, APIToken, ResourceName)
        PFResponse.ProcessRMAPIError(Response, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' IDs 3 and 8 become "3,8," and then "3,8"; an empty list returns "", and duplicate IDs are
    ''' kept.
    ''' </summary>
    Public Shared Function ConvertUserDefinedFieldsListToString(UserDefinedFieldList As List(Of UserDefinedFields)) As String
        Dim rtnStr As String = String.Empty
        For Each udf As UserDefinedFields In UserDefinedFieldList
            rtnStr &= udf.UserDefinedFieldID.ToString & ","
        Next
        If rtnStr.Length > 0 Then
            rtnStr = rtnStr.TrimEnd(",")
        End If
        Return rtnStr
    End Function

    ''' <summary>
    ''' Parses the JSON array from a GetUserDefinedFields-style reply into a grid table sorted by
    ''' SortOrder; it has no ParentType column.
    ''' </summary>
    Public Function CreateUserDefinedFieldDatatable(rspUDF As PFDataResponse) As DataTable
        'Returns the source datatable for the user defined field page's grid

        Dim dt As New DataTable
        dt.Columns.Add("UserDefinedFieldID", Type.GetType("System.Int32"))
        dt.Columns.Add("Name", Type.GetType("System.String"))
        dt.Columns.Add("IsRequired", Type.GetType("System.Boolean"))
        dt.Columns.Add("FieldType", Type.GetType("System.String"))
        dt.Columns.Add("ComboList", Type.GetType("System.String"))
        dt.Columns.Add("DefaultValue", Type.GetType("System.String"))
        dt.Columns.Add("PrecisionValue", Type.GetType("System.Int32"))
        dt.Columns.Add("SortOrder", Type.GetType("System.Int32"))

        If rspUDF.ReturnCode = 0 And Not String.IsNullOrEmpty(rspUDF.ReturnDataAsJSON) Then
            Dim ja As JArray = JArray.Parse(rspUDF.ReturnDataAsJSON)
            For Each jo As JObject In ja
                Dim dtRow As DataRow = dt.NewRow

                dtRow("UserDefinedFieldID") = jo("UserDefinedFieldID")
                dtRow("Name") = jo("Name")
                ' Keys missing from the JSON make the indexer return Nothing, so those columns
                ' stay DBNull.
                If Not IsNothing(jo("IsRequired")) Then
                    dtRow("IsRequired") = jo("IsRequired")
                End If
                dtRow("FieldType") = jo("FieldType")
                If Not IsNothing(jo("ComboList")) Then
                    dtRow("ComboList") = jo("ComboList")
                End If
                If Not IsNothing(jo("DefaultValue")) Then
                    dtRow("DefaultValue") = jo("DefaultValue")
                End If
                If Not IsNothing(jo("PrecisionValue")) Then
                    dtRow("PrecisionValue") = jo("PrecisionValue")
                End If
                dtRow("SortOrder") = jo("SortOrder")
                dt.Rows.Add(dtRow)
            Next
        End If
        ' ToTable copies the rows in sorted order, so SortOrder values 3, 1, 2 come back as 1, 2,
        ' 3.
        Dim rtnView As New DataView(dt) With {.Sort = "SortOrder"}
        Return rtnView.ToTable()
    End Function
End Class
