' Searches owner prospects by status and lead source, and flattens each match with one chosen
' address type into a table sorted by name; it also lists address types. The two lists become "in"
' conditions through the shared converters on OwnerProspectStatuses and OwnerProspectLeadSources.
' These conditions are posted as a JSON options body to the search endpoint, and each prospect's
' embedded Addresses are then scanned.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Microsoft.VisualBasic

Public Class OwnerProspects

    ''' <summary>
    ''' An empty list adds no condition for its field, so two empty lists send an empty filter
    ''' expression.
    ''' </summary>
    Public Function GetOwnerProspectsForStatusesAndLeadSources(RestURL As String, APIToken As String, OwnerProspectStatusList As List(Of OwnerProspectStatuses), OwnerProspectLeadSourceList As List(Of OwnerProspectLeadSources), AddressTypeID As Integer) As DataTable

        Dim DT As New DataTable

        Dim RestAPIHelper As New RentManagerAPIHelper()
        Dim OPStatusFilterString As String = String.Empty
        Dim OPLeadSourceFilterString As String = String.Empty
        Dim OPStatusLeadSourceFilterString As String = String.Empty
        Dim Response As New PFDataResponse
        Dim Endpoint As String
        Dim RMAPIResponse As RMAPIResponse
        Dim ReturnJSON As JArray
        Dim GetOptions As String


        'Setup Table
        DT.Columns.Add("OwnerProspectID", Type.GetType("System.Int32"))
        DT.Columns.Add("Name", Type.GetType("System.String"))
        DT.Columns.Add("Street", Type.GetType("System.String"))
        DT.Columns.Add("City", Type.GetType("System.String"))
        DT.Columns.Add("State", Type.GetType("System.String"))
        DT.Columns.Add("ZIP", Type.GetType("System.String"))

        'Setup Filter Expression string if ownerprospect lead sources have been passed in.
        If OwnerProspectLeadSourceList.Count > 0 Then
            ' With lead sources 2 and 5 and status 1, the joined and trimmed filter reads
            ' "OwnerProspectLeadSourceID,in,(2,5);OwnerProspectStatus,in,(1)". When only one list
            ' is given, its trailing semicolon is removed.
            OPLeadSourceFilterString = "OwnerProspectLeadSourceID,in,(" & OwnerProspectLeadSources.ConvertOwnerProspectLeadSourceListToString(OwnerProspectLeadSourceList) & ");"
        End If

        'Setup Filter Expression string if ownerprospect statuses have been passed in.
        If OwnerProspectStatusList.Count > 0 Then
            OPStatusFilterString = "OwnerProspectStatus,in,(" & OwnerProspectStatuses.ConvertOwnerProspectStatusListToString(OwnerProspectStatusList) & ");"
        End If

        'Concat Status and Lead Source filter strings
        OPStatusLeadSourceFilterString = OPLeadSourceFilterString & OPStatusFilterString

        'Trim possible end semicolon
        OPStatusLeadSourceFilterString = OPStatusLeadSourceFilterString.TrimEnd(";")

        'Call endpoint
        GetOptions = JsonConvert.SerializeObject(New RentManagerAPIHelper.GetOptionsModel With {
                .Embeds = "Addresses",
                .Fields = "Addresses(AddressTypeID,Street,City,State,PostalCode),Name,OwnerProspectID",
                .FilterExpression = OPStatusLeadSourceFilterString,
                .PageNumber = -1,
                .PageSize = -1
                })
        ' The search options travel in the request body, so this read uses POST.
        Endpoint = "/OwnerProspects/Search"
        RMAPIResponse = RestAPIHelper.PostRentManagerData(RestURL, APIToken, Endpoint, GetOptions)
        Response.ProcessRMAPIError(RMAPIResponse, False)


        'Parse returned json
        If Response.ReturnCode = 0 And Not String.IsNullOrEmpty(Response.ReturnDataAsJSON) Then
            ReturnJSON = JArray.Parse(Response.ReturnDataAsJSON)
        Else
            ' On failure or an empty reply, the jump returns the empty, unsorted table with its
            ' six columns.
            GoTo Finished
        End If

        For Each o As JObject In ReturnJSON
            Dim DR As DataRow = DT.NewRow()
            Dim filteredAddresses As JToken

            DR.Item("OwnerProspectID") = o("OwnerProspectID")
            DR.Item("Name") = o("Name")

            ' Picks the first embedded address whose AddressTypeID, compared as text, matches the
            ' parameter. With AddressTypeID 3, only an address of type 3 fills the row.
            filteredAddresses = o("Addresses").FirstOrDefault(Function(x) CStr(x("AddressTypeID")) = AddressTypeID.ToString)

            If Not IsNothing(filteredAddresses) Then
                DR.Item("Street") = filteredAddresses("Street")
                DR.Item("City") = filteredAddresses("City")
                DR.Item("State") = filteredAddresses("State")
                DR.Item("ZIP") = filteredAddresses("PostalCode")
            Else
                DR.Item("Street") = String.Empty
                DR.Item("City") = String.Empty
                DR.Item("State") = String.Empty
                DR.Item("ZIP") = String.Empty
            End If

            DT.Rows.Add(DR)
        Next

        ' The DataView sorts ascending by Name, and ToTable copies the rows in that order into a
        ' new table with the same columns.
        Return New DataView(DT) With {
            .Sort = "Name"
        }.ToTable
Finished:
        Return DT
    End Function

    ''' <summary>
    ''' Lists address types in a table ordered by SortOrder; a failed or empty reply gives the four
    ''' columns with no rows.
    ''' </summary>
    Public Function GetOwnerProspectAddressTypes(RestURL As String, APIToken As String) As DataTable
        Dim RestAPIHelper As New RentManagerAPIHelper()
        Dim Response As New PFDataResponse
        Dim DT As New DataTable

        Dim Endpoint As String = "/OwnerProspects/AddressTypes"
        Dim RMAPIResponse As RMAPIResponse = RestAPIHelper.GetRentManagerData(RestURL, APIToken, Endpoint)
        Response.ProcessRMAPIError(RMAPIResponse, False)

        DT.Columns.Add("AddressTypeID", Type.GetType("System.Int32"))
        DT.Columns.Add("Name", Type.GetType("System.String"))
        DT.Columns.Add("Description", Type.GetType("System.String"))
        DT.Columns.Add("SortOrder", Type.GetType("System.Int32"))

        If Response.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim retJSON As JArray = JArray.Parse(RMAPIResponse.ReturnData)

            For Each o As JObject In retJSON
                Dim DR As DataRow = DT.NewRow()

                DR.Item("AddressTypeID") = o("AddressTypeID")
                DR.Item("Name") = o("Name")
                DR.Item("Description") = o("Description")
                DR.Item("SortOrder") = o("SortOrder")

                DT.Rows.Add(DR)
            Next
        End If

        Return New DataView(DT) With {.Sort = "SortOrder"}.ToTable
    End Function

End Class
