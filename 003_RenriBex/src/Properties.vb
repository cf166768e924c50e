' Wraps property-related calls to a REST API, and its public properties also act as the record
' shape for the typed property search. Most methods follow one path. They build a relative request
' string from a path, fields, embeds and filters, and send it through a new API helper. They pass
' the raw response to PFDataResponse.ProcessRMAPIError, and only when ReturnCode is 0 and data
' came back do they parse the JSON with Newtonsoft.Json.Linq into a DataTable whose columns were
' declared first. Other methods skip the table and return the PFDataResponse, or a typed
' PFDataResponse(Of T), for the caller to read. No method reads the instance properties, and each
' call takes the base URL and token and creates its own helper objects.
Imports Newtonsoft.Json.Linq
Imports RenriBex.UserDefinedFields

''' <summary>
''' Instances hold one property's record; because the methods below never read these members, any
''' instance, even a new empty one, can be used to call them.
''' </summary>
Public Class Properties

    ''' <summary>
    ''' The only member read by ConvertPropertyListToString, so a list of Properties built with just
    ''' this value set is enough for the in-filters that use that helper.
    ''' </summary>
    Public Property PropertyID As Integer
    Public Property ShortName As String
    Public Property Name As String
    Public Property Email As String
    Public Property IsActive As Boolean
    ''' <summary>
    ''' GetProperties(Filter) asks for the nested Addresses(...) and Units(...) field groups only
    ''' when IncludeAddresses or IncludeUnits is set, so otherwise the response carries no data for
    ''' these lists.
    ''' </summary>
    Public Property Addresses As List(Of Address)
    Public Property Units As List(Of Units)
    Public Property PrimaryOwnerID As Integer

    ''' <summary>
    ''' Looks up one lease with its property and unit embedded and flattens them into a single-row
    ''' DataTable placed in ReturnDataAsDataTable of the returned PFDataResponse. For lease 42 the
    ''' request is /Leases/42?embeds=Property,Unit. When the call fails or returns no data, the
    ''' response comes back with no table set, so callers must check ReturnCode before reading it.
    ''' </summary>
    Public Function GetPropertyAndUnitForLease(RestURL As String, APIToken As String, LeaseID As Integer) As PFDataResponse

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim strRequest As String
        Dim myPFAPIResponse As New PFDataResponse
        Dim mydtOutputTable As New DataTable
        Dim myRMAPIResponse As RMAPIResponse

        strRequest = "/Leases/" & LeaseID.ToString & "?embeds=Property,Unit"

        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        myPFAPIResponse.ProcessRMAPIError(myRMAPIResponse, False)

        ' The columns are declared before the success check, but the table is attached to the
        ' response only when a row is built.
        mydtOutputTable.Columns.Add("LeaseID", System.Type.GetType("System.Int32"))
        mydtOutputTable.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        mydtOutputTable.Columns.Add("UnitID", System.Type.GetType("System.Int32"))
        mydtOutputTable.Columns.Add("PropertyShortName", System.Type.GetType("System.String"))
        mydtOutputTable.Columns.Add("UnitName", System.Type.GetType("System.String"))

        ' Both operands of And are evaluated; a row is built only when the code is 0 and the body
        ' is non-empty JSON.
        If myPFAPIResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(myRMAPIResponse.ReturnData) Then

            Dim myJSONResults, myProperty As JObject
            Dim myUnit As JObject
            Dim myNewRow As DataRow

            myJSONResults = JObject.Parse(myRMAPIResponse.ReturnData)

            'Return the filtered results to the calling program
            myNewRow = mydtOutputTable.NewRow()
            myNewRow("LeaseID") = myJSONResults("LeaseID")
            ' Property and Unit exist as nested objects only because the request asked for them as
            ' embeds, while the lease's own fields sit at the top level.
            myProperty = myJSONResults("Property")
            myNewRow("PropertyID") = myProperty("PropertyID")
            myNewRow("PropertyShortName") = myProperty("ShortName")
            myUnit = myJSONResults("Unit")
            myNewRow("UnitID") = myUnit("UnitID")
            myNewRow("UnitName") = myUnit("Name")
            mydtOutputTable.Rows.Add(myNewRow)
            myPFAPIResponse.ReturnDataAsDataTable = mydtOutputTable

        End If

        Return myPFAPIResponse

    End Function

    ''' <summary>
    ''' Returns all properties, or only active ones, as a DataTable sorted by short name, optionally
    ''' with owner columns in front. With GetPrimaryOwner and ActiveOnly both True the request is
    ''' /Properties?PageSize=5000&amp;fields=Name,PropertyID,ShortName,TaxID,PrimaryOwner.OwnerID,PrimaryOwner.Name&amp;embeds=PrimaryOwner&amp;filters=IsActive,eq,1,
    ''' so a single page of up to 5000 records is requested.
    ''' </summary>
    Public Function GetProperties(RestURL As String, APIToken As String, Optional ActiveOnly As Boolean = True,
                                  Optional GetPrimaryOwner As Boolean = False) As DataTable

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim myPFAPIresponse As New PFDataResponse
        Dim strRequest As String
        Dim myRMAPIResponse As RMAPIResponse
        Dim mydtProperties As New DataTable

        'Build REST URL
        strRequest = "/Properties?PageSize=5000&fields=Name,PropertyID,ShortName,TaxID" & If(GetPrimaryOwner,
                        ",PrimaryOwner.OwnerID,PrimaryOwner.Name&embeds=PrimaryOwner", String.Empty) &
                        If(ActiveOnly, "&filters=IsActive,eq,1", String.Empty)

        'Get Data
        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        myPFAPIresponse.ProcessRMAPIError(myRMAPIResponse, False)

        ' OwnerID and OwnerName exist only when GetPrimaryOwner is set, so callers must not read
        ' them otherwise, and the sort below depends on the same flag.
        If GetPrimaryOwner Then
            mydtProperties.Columns.Add("OwnerID", System.Type.GetType("System.Int32"))
            mydtProperties.Columns.Add("OwnerName", System.Type.GetType("System.String"))
        End If
        mydtProperties.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        mydtProperties.Columns.Add("ShortName", System.Type.GetType("System.String"))
        mydtProperties.Columns.Add("Name", System.Type.GetType("System.String"))
        mydtProperties.Columns.Add("TaxID", System.Type.GetType("System.String"))

        If myPFAPIresponse.ReturnCode = 0 And Not String.IsNullOrEmpty(myRMAPIResponse.ReturnData) Then

            Dim myJSONResults As JArray
            Dim myProperty As JObject
            Dim myNewRow As DataRow

            'Parse data
            myJSONResults = JArray.Parse(myRMAPIResponse.ReturnData)

            'Filter columns and create datatable
            For Each myProperty In myJSONResults
                myNewRow = mydtProperties.NewRow()
                If GetPrimaryOwner Then
                    Dim myOwner As JObject = myProperty("PrimaryOwner")
                    ' A property with no primary owner gives an owner object with no values, which
                    ' is written as OwnerID -1 and an empty OwnerName so every row has both owner
                    ' columns filled.
                    If myOwner.HasValues Then
                        myNewRow("OwnerID") = myOwner("OwnerID")
                        myNewRow("OwnerName") = myOwner("Name")
                    Else
                        myNewRow("OwnerID") = -1
                        myNewRow("OwnerName") = String.Empty
                    End If
                End If
                myNewRow("PropertyID") = myProperty("PropertyID")
                myNewRow("ShortName") = myProperty("ShortName")
                myNewRow("Name") = myProperty("Name")
                myNewRow("TaxID") = myProperty("TaxID")
                mydtProperties.Rows.Add(myNewRow)
            Next

        End If

        'Sort DataTable
        With New DataView(mydtProperties)
            ' Sorting through a DataView and ToTable yields a new ordered table. With owners, rows
            ' order by OwnerName then ShortName: property z1 under owner A and a1 under owner B
            ' come out z1 then a1. Without owners the sort is ShortName alone, and an empty table
            ' stays empty with the same columns.
            .Sort = If(GetPrimaryOwner, "OwnerName, ", String.Empty) & "ShortName "
            mydtProperties = .ToTable()
        End With

        'Return DataTable to calling program
        Return mydtProperties
    End Function

    ''' <summary>
    ''' Provides the ability to return properties based on a set of filter parms
    ''' </summary>
    ''' <param name="RestURL"></param>
    ''' <param name="APIToken"></param>
    ''' <param name="Filter">Set of filters to apply to the search
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetProperties(RestURL As String, APIToken As String, Filter As PropertyFilterParms) As PFDataResponse(Of Properties)

        'Declare variables
        Dim strFilterExpression, strOptionFilterExpression As String
        ' Each strOption value is built with a trailing separator, and its partner without the
        ' prefix is the trimmed form actually sent.
        Dim strEmbeds, strOptionEmbeds As String
        Dim strFields, strOptionFields As String
        Dim strRequest As String

        'Process Property ID's
        strOptionFilterExpression = String.Empty
        ' Filters are built as semicolon-terminated clauses so any subset can be joined. For
        ' PropertyIDs {3, 7} this clause is PropertyID,in,(3,7);, and a null or empty list adds
        ' nothing.
        If Filter.PropertyIDs IsNot Nothing AndAlso Filter.PropertyIDs.Count > 0 Then
            strOptionFilterExpression = "PropertyID,in,(" & String.Join(",", Filter.PropertyIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
        End If

        'Process Property Group ID's
        Dim strTemp As String = String.Empty
        If Filter.PropertyGroupIDs IsNot Nothing AndAlso Filter.PropertyGroupIDs.Count > 0 Then
            strTemp = "PropertyGroups.PropertyGroupID,in,(" & String.Join(",", Filter.PropertyGroupIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
        End If
        ' The clause order is always IDs, then groups, then the active flag.
        strOptionFilterExpression += strTemp

        'Determine active only parm
        strTemp = String.Empty
        ' IsActive is nullable. Nothing leaves active status unfiltered, while True or False adds
        ' IsActive,eq,True or IsActive,eq,False using Boolean.ToString text.
        If Not IsNothing(Filter.IsActive) Then
            strTemp = "IsActive,eq," & Filter.IsActive.ToString() & ";"
        End If
        ' PropertyIDs {3, 7}, PropertyGroupIDs {2} and IsActive True give
        ' PropertyID,in,(3,7);PropertyGroups.PropertyGroupID,in,(2);IsActive,eq,True once the last
        ' semicolon is trimmed below. With no option set, the expression is empty.
        strOptionFilterExpression += strTemp

        'This removes the last ';' character from the filter expression
        strFilterExpression = strOptionFilterExpression.TrimEnd(";"c)

        'Determine if we are returning addresses/units and if so, we need to add these to the field list
        '   add the appropriate Embeds if addresses/units are being returned to the field list
        strOptionFields = "PropertyID,Name,ShortName,IsActive,Email,PrimaryOwnerID," &
                            If(Filter.IncludeAddresses, "Addresses(AddressID,AddressTypeID,Address,Street,City,State,PostalCode,IsPrimary,ParentID,ParentType),", String.Empty) &
                            If(Filter.IncludeUnits, "Units(UnitID,Name,UnitTypeID),", String.Empty)
        ' The fields list always ends in a comma, and trimming it keeps the list valid whichever
        ' nested groups were added; with neither include flag it ends at PrimaryOwnerID.
        strFields = strOptionFields.TrimEnd(","c)

        ' Embeds follow the same two flags as the nested field groups, so each nested group is
        ' requested together with its embed; with neither flag strEmbeds is empty.
        strOptionEmbeds = If(Filter.IncludeAddresses, "Addresses,", String.Empty) &
                          If(Filter.IncludeUnits, "Units,", String.Empty)
        strEmbeds = strOptionEmbeds.TrimEnd(","c)

        'Build REST API URL
        strRequest = "/Properties/Search"

        'Fill the object
        Dim myGetOptions As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = strEmbeds,
            .FilterExpression = strFilterExpression,
            .Fields = strFields,
            .PageNumber = -1,
            .PageSize = -1
        }

        ' Call our PostRentManagerData procedure in RentManagerAPIHelper
        With New RentManagerAPIHelper
            ' The options go to /Properties/Search as a model object rather than in the query
            ' string, with PageNumber and PageSize set to -1 as in the other search calls of this
            ' class. The typed result is returned straight from PostRentManagerData, so errors
            ' reach the caller in whatever form that call gives them.
            Return .PostRentManagerData(Of Properties)(
                RestURL, APIToken, strRequest, myGetOptions)
        End With

    End Function

    ''' <summary>
    ''' Fetches one property and flattens it, with an optional owner, primary address and primary
    ''' phone, into a single-row DataTable whose column set depends on the three flags. For
    ''' PropertyID 12 with only GetPrimaryOwner the request is
    ''' /Properties/12?fields=Name,PropertyID,ShortName,TaxID,Email,PrimaryOwner(OwnerID,Name)&amp;embeds=PrimaryOwner.
    ''' On a failed call or empty body the table comes back with its columns and no rows.
    ''' </summary>
    Public Function GetProperty(RestURL As String, APIToken As String, PropertyID As Integer,
                                Optional GetPrimaryOwner As Boolean = False, Optional GetPrimaryAddress As Boolean = False,
                                Optional GetPrimaryPhoneNumber As Boolean = False) As DataTable

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim mypftatResponse As New PFDataResponse
        Dim strRequest, strFields, strEmbeds As String
        Dim myRMAPIResponse As RMAPIResponse
        Dim mydtProperty As New DataTable


        ' strFields starts with ?fields= and ends with a comma in every case, so the length check
        ' below always passes and the trim removes exactly one trailing comma.
        strFields = "?fields=Name,PropertyID,ShortName,TaxID,Email," & If(GetPrimaryOwner,
                            "PrimaryOwner(OwnerID,Name),", String.Empty) & If(GetPrimaryAddress, "Addresses(AddressID,AddressTypeID,Address,Street,City,State,PostalCode,IsPrimary),", String.Empty) & If(GetPrimaryPhoneNumber, "PhoneNumbers(PhoneNumberID,PhoneNumberTypeID,PhoneNumber,Extension,StrippedPhoneNumber,IsPrimary),", String.Empty)
        'strFields holds the Fields= parameter in the URL and are all the fields this code expects
        'strEmbeds holds the Embeds parameter in the URL to add the embedded address/primary etc. data in the JSON return
        'Remove the last comma in each string
        If strFields.Length > 0 Then strFields = strFields.TrimEnd(","c)

        ' The &embeds= prefix is added only when at least one flag is set, so with no flags
        ' strEmbeds is empty and the request carries only the fields list.
        strEmbeds = If((GetPrimaryOwner Or GetPrimaryAddress Or GetPrimaryPhoneNumber), "&embeds=", String.Empty) & If(GetPrimaryOwner, "PrimaryOwner,", String.Empty) & If(GetPrimaryAddress, "Addresses,", String.Empty) & If(GetPrimaryPhoneNumber, "PhoneNumbers,", String.Empty)
        If strEmbeds.Length > 0 Then strEmbeds = strEmbeds.TrimEnd(","c)

        ' Fields must come before embeds because strFields holds the ? that opens the query string
        ' and strEmbeds begins with &.
        strRequest = "/Properties/" & PropertyID.ToString() & strFields & strEmbeds

        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        mypftatResponse.ProcessRMAPIError(myRMAPIResponse, False)

        ' Column order follows the flags: owner columns first, then the base property columns,
        ' then address and then phone columns.
        If GetPrimaryOwner Then
            mydtProperty.Columns.Add("OwnerID", System.Type.GetType("System.Int32"))
            mydtProperty.Columns.Add("OwnerName", System.Type.GetType("System.String"))
        End If
        mydtProperty.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        mydtProperty.Columns.Add("ShortName", System.Type.GetType("System.String"))
        mydtProperty.Columns.Add("Name", System.Type.GetType("System.String"))
        mydtProperty.Columns.Add("TaxID", System.Type.GetType("System.String"))
        mydtProperty.Columns.Add("Email", System.Type.GetType("System.String"))
        If GetPrimaryAddress Then
            mydtProperty.Columns.Add("AddressID", System.Type.GetType("System.Int32"))
            mydtProperty.Columns.Add("AddressTypeID", System.Type.GetType("System.Int32"))
            mydtProperty.Columns.Add("Address", System.Type.GetType("System.String"))
            mydtProperty.Columns.Add("Street", System.Type.GetType("System.String"))
            mydtProperty.Columns.Add("City", System.Type.GetType("System.String"))
            mydtProperty.Columns.Add("State", System.Type.GetType("System.String"))
            mydtProperty.Columns.Add("PostalCode", System.Type.GetType("System.String"))
            'Notice the odd DataTable column name below. When dealing with PhoneNumber IsPrimary the Name will confict with
            '   the table name column causing an error in the returned table. Therefore the column name is "Address.IsPrimary"
            '   where the corresponding PhoneNumber column name is "PhoneNumber.IsPrimary". The RM API does not use this
            '   convention. It is done here to "namespace" this IsPrimary column.
            mydtProperty.Columns.Add("Address.IsPrimary", System.Type.GetType("System.Boolean"))
        End If
        If GetPrimaryPhoneNumber Then
            mydtProperty.Columns.Add("PhoneNumberID", System.Type.GetType("System.Int32"))
            mydtProperty.Columns.Add("PhoneNumberTypeID", System.Type.GetType("System.Int32"))
            mydtProperty.Columns.Add("PhoneNumber", System.Type.GetType("System.String"))
            mydtProperty.Columns.Add("Extension", System.Type.GetType("System.String"))
            mydtProperty.Columns.Add("StrippedPhoneNumber", System.Type.GetType("System.String"))
            'Notice the odd DataTable column name below. When dealing with PhoneNumber IsPrimary the Name will confict with
            '   the table name column causing an error in the returned table. Therefore the column name is "Address.IsPrimary"
            '   where the corresponding PhoneNumber column name is "PhoneNumber.IsPrimary". The RM API does not use this
            '   convention. It is done here to "namespace" this IsPrimary column.
            mydtProperty.Columns.Add("PhoneNumber.IsPrimary", System.Type.GetType("System.Boolean"))
        End If

        If mypftatResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(myRMAPIResponse.ReturnData) Then

            Dim myJSONResults As JObject
            Dim myNewRow As DataRow

            'Parse data
            myJSONResults = JObject.Parse(myRMAPIResponse.ReturnData)

            'Filter columns and create datatable
            myNewRow = mydtProperty.NewRow
            If GetPrimaryOwner Then
                Dim myOwner As JObject = myJSONResults("PrimaryOwner")
                ' Same rule as in GetProperties: an owner object with no values becomes OwnerID -1
                ' and an empty OwnerName.
                If myOwner.HasValues Then
                    myNewRow("OwnerID") = myOwner("OwnerID")
                    myNewRow("OwnerName") = myOwner("Name")
                Else
                    myNewRow("OwnerID") = -1
                    myNewRow("OwnerName") = String.Empty
                End If
            End If
            myNewRow("PropertyID") = myJSONResults("PropertyID")
            myNewRow("ShortName") = myJSONResults("ShortName")
            myNewRow("Name") = myJSONResults("Name")
            myNewRow("TaxID") = myJSONResults("TaxID")
            myNewRow("Email") = myJSONResults("Email")

            If GetPrimaryAddress Then
                Dim myAddressList As JArray
                Dim myPrimaryAddress As JToken

                myAddressList = myJSONResults("Addresses")
                ' Takes the first address whose IsPrimary converts to the text True. If none is
                ' primary, or the list is empty, the address columns stay DBNull, but the row is
                ' still added.
                myPrimaryAddress = myAddressList.FirstOrDefault(Function(x) x("IsPrimary") = True.ToString())
                If myPrimaryAddress IsNot Nothing Then
                myNewRow("AddressID") = myPrimaryAddress("AddressID")
                myNewRow("AddressTypeID") = myPrimaryAddress("AddressTypeID")
                myNewRow("Address") = myPrimaryAddress("Address")
                myNewRow("Street") = myPrimaryAddress("Street")
                myNewRow("City") = myPrimaryAddress("City")
                myNewRow("State") = myPrimaryAddress("State")
                myNewRow("PostalCode") = myPrimaryAddress("PostalCode")
                myNewRow("Address.IsPrimary") = myPrimaryAddress("IsPrimary")
                End If
            End If

            If GetPrimaryPhoneNumber Then
                Dim myPhoneNumberList As JArray
                Dim myPrimaryPhoneNumber As JToken

                myPhoneNumberList = myJSONResults("PhoneNumbers")
                ' Same first-primary rule as for addresses; with no primary phone the phone
                ' columns remain DBNull.
                myPrimaryPhoneNumber = myPhoneNumberList.FirstOrDefault(Function(x) x("IsPrimary") = True.ToString())
                If myPrimaryPhoneNumber IsNot Nothing Then
                myNewRow("PhoneNumberID") = myPrimaryPhoneNumber("PhoneNumberID")
                myNewRow("PhoneNumberTypeID") = myPrimaryPhoneNumber("PhoneNumberTypeID")
                myNewRow("PhoneNumber") = myPrimaryPhoneNumber("PhoneNumber")
                myNewRow("Extension") = myPrimaryPhoneNumber("Extension")
                myNewRow("StrippedPhoneNumber") = myPrimaryPhoneNumber("StrippedPhoneNumber")
                myNewRow("PhoneNumber.IsPrimary") = myPrimaryPhoneNumber("IsPrimary")
                End If
            End If

            ' On success exactly one row is added, whichever optional parts were found.
            mydtProperty.Rows.Add(myNewRow)

        End If

        'Return DataTable to calling program
        Return mydtProperty

    End Function

    ''' <summary>
    ''' Looks up the property a unit belongs to and returns a table with at most one row of
    ''' PropertyID, ShortName and UnitID. For unit 8 the request is
    ''' /Units/8/Search?embeds=Property&amp;fields=Property.Shortname,PropertyID,UnitID.
    ''' </summary>
    Public Function GetPropertyForUnit(RestURL As String, APIToken As String, UnitID As Integer) As DataTable

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim strRequest As String
        Dim myPFAPIResponse As New PFDataResponse
        Dim mydtOutputTable As New DataTable
        Dim myRMAPIResponse As RMAPIResponse

        strRequest = "/Units/" & UnitID.ToString & "/Search?embeds=Property&fields=Property.Shortname,PropertyID,UnitID"

        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        myPFAPIResponse.ProcessRMAPIError(myRMAPIResponse, False)

        mydtOutputTable.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        mydtOutputTable.Columns.Add("ShortName", System.Type.GetType("System.String"))
        mydtOutputTable.Columns.Add("UnitID", System.Type.GetType("System.Int32"))

        If myPFAPIResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(myRMAPIResponse.ReturnData) Then

            Dim myJSONResults As JObject
            Dim myProperty As JObject
            Dim myNewRow As DataRow

            myJSONResults = JObject.Parse(myRMAPIResponse.ReturnData)

            'Return the filtered results to the calling program
            myNewRow = mydtOutputTable.NewRow()
            ' PropertyID and UnitID come from the unit object itself; only the short name needs
            ' the embedded Property.
            myNewRow("PropertyID") = myJSONResults("PropertyID")
            myNewRow("UnitID") = myJSONResults("UnitID")
            myProperty = myJSONResults("Property")
            ' When the embedded Property is absent, ShortName is left DBNull instead of reading
            ' from a missing object.
            If Not IsNothing(myProperty) Then myNewRow("ShortName") = myProperty("ShortName")
            mydtOutputTable.Rows.Add(myNewRow)

        End If

        Return mydtOutputTable

    End Function

    ''' <summary>
    ''' Shared helper that joins the PropertyID of each list item into a comma-separated string for
    ''' in-filters: [4, 9, 15] gives 4,9,15, and an empty list gives an empty string. Every other
    ''' member of the items is ignored.
    ''' </summary>
    Public Shared Function ConvertPropertyListToString(ByVal PropertyList As List(Of Properties)) As String

        'Declare variables
        Dim strPropertyIDList As String = String.Empty

        'Loop through each property and create CSV list
        For Each myProperty As Properties In PropertyList
            ' Each ID is followed by a comma, so a non-empty result always ends in one until the
            ' trim below removes it.
            strPropertyIDList = strPropertyIDList & myProperty.PropertyID.ToString & ","
        Next

        'Remove the last unneeded comma 
        If strPropertyIDList.Length > 0 Then strPropertyIDList = strPropertyIDList.TrimEnd(","c)

        Return strPropertyIDList

    End Function

    ''' <summary>
    ''' Lists the properties of one property group with their owner details flattened into each row,
    ''' requesting them in Name order. For group 5 the path is /PropertyGroups/5/Properties, and
    ''' ActiveOnly appends &amp;filters=IsActive,eq,true. The six columns exist even when the call
    ''' fails and no rows are added.
    ''' </summary>
    Public Function GetPropertiesForGroup(RestURL As String, APIToken As String, PropertyGroupID As Integer,
                                          Optional ActiveOnly As Boolean = True) As DataTable

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim myPFAPIresponse As New PFDataResponse
        Dim strRequest As String
        Dim myRMAPIResponse As RMAPIResponse
        Dim mydtProperties As New DataTable

        'Build REST URL
        strRequest = "/PropertyGroups/" & PropertyGroupID.ToString & "/Properties?embeds=PrimaryOwner&orderingOptions=Name&fields=Name,PrimaryOwner.Name,PrimaryOwnerID,PropertyID,ShortName,TaxID" &
                        If(ActiveOnly, "&filters=IsActive,eq,true", String.Empty)

        'Get Data
        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        myPFAPIresponse.ProcessRMAPIError(myRMAPIResponse, False)

        'Create expected return columns
        mydtProperties.Columns.Add("GroupID", System.Type.GetType("System.Int32"))
        mydtProperties.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        mydtProperties.Columns.Add("PropertyShortName", System.Type.GetType("System.String"))
        mydtProperties.Columns.Add("PropertyName", System.Type.GetType("System.String"))
        mydtProperties.Columns.Add("PrimaryOwnerID", System.Type.GetType("System.Int32"))
        mydtProperties.Columns.Add("PrimaryOwnerName", System.Type.GetType("System.String"))

        'If we receive data back process it
        If myPFAPIresponse.ReturnCode = 0 And Not String.IsNullOrEmpty(myRMAPIResponse.ReturnData) Then

            Dim myJSONResults As JArray
            Dim myRMAPIProperty As JObject
            Dim myNewRow As DataRow

            'Parse returned JSON object
            If Not String.IsNullOrEmpty(myRMAPIResponse.ReturnData) Then
                myJSONResults = JArray.Parse(myRMAPIResponse.ReturnData)
            Else
                Return mydtProperties
            End If

            'Move values to our DataTable
            For Each myRMAPIProperty In myJSONResults
                myNewRow = mydtProperties.NewRow()
                ' GroupID is not in the response; it is copied from the argument, which lets rows
                ' from calls for different groups be merged and still told apart.
                myNewRow("GroupID") = PropertyGroupID
                myNewRow("PropertyID") = myRMAPIProperty("PropertyID")
                myNewRow("PropertyShortName") = myRMAPIProperty("ShortName")
                myNewRow("PropertyName") = myRMAPIProperty("Name")
                myNewRow("PrimaryOwnerID") = myRMAPIProperty("PrimaryOwnerID")
                ' PrimaryOwnerID comes from the property record itself, while the owner's name
                ' needs the embedded PrimaryOwner object.
                Dim myOwner As JObject = myRMAPIProperty("PrimaryOwner")
                myNewRow("PrimaryOwnerName") = myOwner("Name")
                mydtProperties.Rows.Add(myNewRow)
            Next

        End If

        'Return DataTable to calling program
        Return mydtProperties

    End Function

    ''' <summary>
    ''' Gets a group's properties through the search endpoint with a filter expression instead of
    ''' the group path, and returns the unparsed PFDataResponse without building a table. For group
    ''' 5 with ActiveOnly the request is
    ''' /Properties/Search?filterExpression=PropertyGroups.PropertyGroupID,eq,5;IsActive,eq,true&amp;fields=Name,PropertyID,ShortName,
    ''' and without ActiveOnly the ;IsActive clause is left out. No owner fields are requested.
    ''' </summary>
    Public Function GetPropertiesForGroupUsingEmbeds(RestURL As String, APIToken As String, PropertyGroupID As Integer,
                                          Optional ActiveOnly As Boolean = True) As PFDataResponse

        'Note: This call is also possible using the GetPropertiesForGroup procedure. 

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim mypfdrResponse As New PFDataResponse
        Dim strRequest As String
        Dim myRMAPIResponse As RMAPIResponse

        'Build REST URL
        strRequest = "/Properties/Search" &
                        "?filterExpression=PropertyGroups.PropertyGroupID,eq," & PropertyGroupID.ToString() &
                         If(ActiveOnly, ";IsActive,eq,true", String.Empty) &
                           "&fields=Name,PropertyID,ShortName"

        'Get Data
        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        mypfdrResponse.ProcessRMAPIError(myRMAPIResponse, False)

        Return mypfdrResponse

    End Function

    ''' <summary>
    ''' Finds the available cash for one property by running the owner-level available cash balance
    ''' report and picking that property's row. Control goes to Owners.GetPrimaryOwnerForProperty,
    ''' then Owners.GetAvailableCashBalanceReport as a JSON stream, then a scan of the report's
    ''' Grid1 array. On success the report response itself is returned with ReturnDataAsDecimal set.
    ''' A missing owner or property yields a new response with ReturnCode -1 and a message, and a
    ''' failed report call is returned as it came back.
    ''' </summary>
    Public Function GetAvailableCashBalanceForProperty(RestURL As String, APIToken As String, PropertyID As Integer,
                                                        UseOpenPayables As Boolean, UseSecurityDeposits As Boolean, UseReserve As Boolean) _
                                                                As PFDataResponse
        Dim mypfdrResponse As New PFDataResponse
        Dim myOwnersObject As New Owners
        Dim myOwnerData As DataTable
        Dim myCBRData As PFDataResponse
        Dim intPrimaryOwnerID As Integer

        Dim PropertyArrayData As JArray
        Dim element As JToken
        Dim dblAvailableCashBalance As Decimal
        Dim intLoopCount As Integer

        'Get Primary owner ID for property

        myOwnerData = myOwnersObject.GetPrimaryOwnerForProperty(RestURL, APIToken, PropertyID)
        ' Anything but exactly one owner row, including zero rows, stops here, because the report
        ' is run for a single owner ID.
        If Not myOwnerData.Rows.Count = 1 Then
            mypfdrResponse.ReturnCode = -1
            mypfdrResponse.ErrorMessage = "Could not get owner for property"
            Return mypfdrResponse
        Else
            ' Read from the first row's OwnerID column, so the owner table must have a column by
            ' that name.
            intPrimaryOwnerID = myOwnerData(0)("OwnerID")
        End If

        'Run Available Cash Balance report for that property owner

        myCBRData = myOwnersObject.GetAvailableCashBalanceReport(RestURL, APIToken, Date.Today(), Date.Today(), UseOpenPayables,
                                                                 UseSecurityDeposits, UseReserve, RentManagerAPIHelper.GetOptionsReturnType.ReturnJSONStream, intPrimaryOwnerID, False)

        ' The report was requested with today as both dates and the three Use flags passed
        ' straight through; only a zero code with non-empty JSON is parsed, and Grid1 holds the
        ' array of property rows.
        If myCBRData.ReturnCode = 0 And Not String.IsNullOrEmpty(myCBRData.ReturnDataAsJSON) Then

            'Process returned data
            PropertyArrayData = JArray.Parse(JObject.Parse(myCBRData.ReturnDataAsJSON)("Grid1").ToString)

            'Look for the desired property ID and pull out balance available

            For Each element In PropertyArrayData
                ' intLoopCount counts the rows passed over before the match, because Exit For
                ' skips the increment. With three rows and a match at the third it stays 2, below
                ' the count of 3, so the balance is kept. With no match it reaches 3 and the check
                ' below returns the error, and an empty Grid1 gives 0 >= 0, also an error.
                If CInt(element("PropertyID")) = PropertyID Then
                    ' The AvailableCash JSON value is converted to Decimal on assignment.
                    dblAvailableCashBalance = element("AvailableCash")
                    Exit For
                End If
                intLoopCount += 1
            Next

            If intLoopCount >= PropertyArrayData.Count Then
                Return New PFDataResponse() With {
                        .ReturnCode = -1,
                        .ErrorMessage = "Did not find the property ID in the report data."
                        }
            End If

            'Return new balance value
            myCBRData.ReturnDataAsDecimal = dblAvailableCashBalance
        End If

        ' Reached both on success and when the report call failed or returned no JSON, in which
        ' case ReturnDataAsDecimal is not set here.
        Return myCBRData

    End Function

    ''' <summary>
    ''' Searches the given properties with their primary owner name and rent charge type IDs
    ''' embedded, returning the unparsed PFDataResponse. Only the PropertyID of each list item is
    ''' used. For IDs 4 and 9 with ActiveOnly the filter is PropertyID,in,(4,9);IsActive,eq,true. An
    ''' empty list with ActiveOnly gives just IsActive,eq,true, and an empty list without it leaves
    ''' the filter expression empty.
    ''' </summary>
    Public Function GetPropertiesRentChargeTypesOwnersForProperties(RestURL As String, APIToken As String, PropertyIDs As List(Of Properties), Optional ActiveOnly As Boolean = True) As PFDataResponse

        'Declare variables
        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim strRequest As String
        Dim myPFAPIresponse As New PFDataResponse
        Dim myRMAPIResponse As RMAPIResponse
        Dim mydtProperties As New DataTable

        'Build the filter expression
        Dim tmpExpression As String = String.Empty
        If PropertyIDs.Count > 0 Or ActiveOnly = True Then
            If PropertyIDs.Count > 0 Then tmpExpression = "PropertyID,in,(" & Properties.ConvertPropertyListToString(PropertyIDs) & ");"
            ' Each clause ends in a semicolon so either can appear alone; the trim below removes
            ' the final one.
            If ActiveOnly = True Then tmpExpression += "IsActive,eq,true;"
            'This removes the last ';' character
            tmpExpression = tmpExpression.TrimEnd(";"c)
        End If

        'Build REST URL
        strRequest = "/Properties/Search"

        'Build get options object
        Dim myGetOptionsModel As New RentManagerAPIHelper.GetOptionsModel With {
            .FilterExpression = tmpExpression,
            .Fields = "PropertyID,Shortname,PrimaryOwnerID,PrimaryOwner.Name,RentChargeTypeItems.ChargeTypeID",
            .Embeds = "PrimaryOwner,RentChargeTypeItems",
            .PageNumber = -1,
            .PageSize = -1
        }

        'Serialize options object
        Dim myJSONPostData As String = Newtonsoft.Json.JsonConvert.SerializeObject(myGetOptionsModel)

        'Get the data
        myRMAPIResponse = myRMAPIHelper.PostRentManagerData(RestURL, APIToken, strRequest, myJSONPostData)
        ' The options model was serialized to JSON and posted as the request body, whereas the
        ' typed GetProperties overload passes the model object itself to its helper call.
        myPFAPIresponse.ProcessRMAPIError(myRMAPIResponse, False)

        ' The caller gets the raw response and must parse the search result itself, since no
        ' DataTable is built here.
        Return myPFAPIresponse

    End Function

    ''' <summary>
    ''' Finds the property of each listed tenant by searching tenants with the property embedded,
    ''' and returns the unparsed response. The filter is TenantID,in,(...) with the list text from
    ''' Tenants.ConvertTenantListToString, so each result record is a tenant ID with its nested
    ''' Property(PropertyID,ShortName,Name).
    ''' </summary>
    Public Function GetPropertiesForTenants(RestURL As String, APIToken As String, TenantList As List(Of Tenants)) As PFDataResponse

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim pfdrResponse As New PFDataResponse
        Dim strRequest As String
        Dim myRMAPIResponse As RMAPIResponse
        Dim mydtProperties As New DataTable
        Dim strFilterExpression As String = String.Empty

        'Build REST URL 
        strRequest = "/Tenants/Search"

        'Build get options object
        Dim myGetOptionsModel As New RentManagerAPIHelper.GetOptionsModel With {
            .Fields = "TenantID,Property(PropertyID,ShortName,Name)",
            .FilterExpression = "TenantID,in,(" & Tenants.ConvertTenantListToString(TenantList) & ")",
            .Embeds = "Property",
            .PageNumber = -1,
            .PageSize = -1
        }

        'Serialize options object
        Dim myJSONPostData As String = Newtonsoft.Json.JsonConvert.SerializeObject(myGetOptionsModel)

        'Get the data
        myRMAPIResponse = myRMAPIHelper.PostRentManagerData(RestURL, APIToken, strRequest, myJSONPostData)
        pfdrResponse.ProcessRMAPIError(myRMAPIResponse, False)

        'Return the list of properties to the user
        Return pfdrResponse

    End Function

    ''' <summary>
    ''' Gets the property user-defined field definitions from /Properties/UserDefinedFields and
    ''' hands the processed response to UserDefinedFields.CreateUserDefinedFieldDatatable, whose
    ''' result, including its columns and what a failed call yields, is returned as is.
    ''' </summary>
    Public Function GetUserDefinedFields(RestURL As String, APIToken As String) As DataTable

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim strRequest As String
        Dim myRMAPIResponse As RMAPIResponse
        Dim mypfdrResponse As New PFDataResponse

        'Build REST URL
        strRequest = "/Properties/UserDefinedFields"

        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        mypfdrResponse.ProcessRMAPIError(myRMAPIResponse, False)

        Dim myUDFData As New UserDefinedFields
        Return myUDFData.CreateUserDefinedFieldDatatable(mypfdrResponse)

    End Function

    ''' <summary>
    ''' Builds a GET query for property user-defined values and returns the helper's typed response
    ''' unchanged. The values can be limited by property and field IDs, and property details can be
    ''' embedded.
    ''' </summary>
    Public Function GetUserDefinedValues(RestURL As String, APIToken As String, Filter As GetUserDefinedValueParms) As PFDataResponse(Of UserDefinedFields.UserDefinedValue)

        'Declare variables
        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim strRequest, strFilterExpression, strOptionFields, strOptionFilters, strEmbeds As String

        'Build filter expression
        strOptionFilters = String.Empty

        'Process Property ID's
        strOptionFilters = String.Empty
        ' For PropertyIDs {3} and UserDefinedFieldIDs {10, 11} the clauses join to
        ' Property.PropertyID,in,(3);UserDefinedFieldID,in,(10,11) once the final semicolon is
        ' trimmed. With neither list the filter is empty and no &filters= part is sent.
        If Filter.PropertyIDs IsNot Nothing AndAlso Filter.PropertyIDs.Count > 0 Then
            strOptionFilters = "Property.PropertyID,in,(" & String.Join(",", Filter.PropertyIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
        End If

        'Process UDF ID's
        Dim strTemp As String = String.Empty
        If Filter.UserDefinedFieldIDs IsNot Nothing AndAlso Filter.UserDefinedFieldIDs.Count > 0 Then
            strTemp = "UserDefinedFieldID,in,(" & String.Join(",", Filter.UserDefinedFieldIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
        End If
        strOptionFilters += strTemp

        ' With IncludePropertyInfo off and no filters the request is
        ' /Properties/UserDefinedValues?fields=UserDefinedValueID,UserDefinedFieldID,ParentID,Name,Value,
        ' with the trailing comma trimmed from the fields list.
        strFilterExpression = strOptionFilters.TrimEnd(";"c)

        'Build options
        strOptionFields = "UserDefinedValueID,UserDefinedFieldID,ParentID,Name,Value," &
                            If(Filter.IncludePropertyInfo, "Property(PropertyID,Name,ShortName,IsActive,PropertyType),", String.Empty)
        ' Property is embedded only together with its nested field group. The trim leaves either
        ' Property or an empty string, and an empty string drops the &embeds= part.
        strEmbeds = If(Filter.IncludePropertyInfo, "Property,", String.Empty).TrimEnd(","c)

        'Build request
        strRequest = "/Properties/UserDefinedValues" &
                                "?fields=" & strOptionFields.TrimEnd(","c) &
                                If(strFilterExpression.Length > 0, "&filters=" & strFilterExpression, String.Empty) &
                                If(strEmbeds.Length > 0, "&embeds=" & strEmbeds, String.Empty)

        'Call the data
        Return myRMAPIHelper.GetRentManagerData(Of UserDefinedFields.UserDefinedValue)(
                RestURL, APIToken, strRequest)

    End Function

    ''' <summary>
    ''' Returns the property address types as a DataTable ordered by SortOrder ascending; on failure
    ''' the table has its four columns and no rows.
    ''' </summary>
    Public Function GetPropertyAddressTypes(RestURL As String, APIToken As String) As DataTable

        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim strRequest As String
        Dim myPFAPIResponse As New PFDataResponse
        Dim mydtOutputTable As New DataTable
        Dim myRMAPIResponse As RMAPIResponse

        strRequest = "/Properties/AddressTypes"

        myRMAPIResponse = myRMAPIHelper.GetRentManagerData(RestURL, APIToken, strRequest)
        myPFAPIResponse.ProcessRMAPIError(myRMAPIResponse, False)

        mydtOutputTable.Columns.Add("AddressTypeID", System.Type.GetType("System.Int32"))
        mydtOutputTable.Columns.Add("Name", System.Type.GetType("System.String"))
        mydtOutputTable.Columns.Add("Description", System.Type.GetType("System.String"))
        mydtOutputTable.Columns.Add("SortOrder", System.Type.GetType("System.Int32"))

        If myPFAPIResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(myRMAPIResponse.ReturnData) Then

            Dim myJSONResults As JArray
            Dim myAddressType As JObject
            Dim myNewRow As DataRow

            myJSONResults = JArray.Parse(myRMAPIResponse.ReturnData)

            For Each myAddressType In myJSONResults
                myNewRow = mydtOutputTable.NewRow()
                myNewRow("AddressTypeID") = myAddressType("AddressTypeID")
                myNewRow("Name") = myAddressType("Name")
                myNewRow("Description") = myAddressType("Description")
                myNewRow("SortOrder") = myAddressType("SortOrder")
                mydtOutputTable.Rows.Add(myNewRow)
            Next

        End If

        'Sort the results by the SortOrder field
        Dim myTable As New DataView(mydtOutputTable)
        ' ToTable copies the view's rows into a new table in this sort order, so the returned
        ' table is a different object from mydtOutputTable.
        myTable.Sort = "SortOrder"

        Return myTable.ToTable

    End Function

    ''' <summary>
    ''' Deletes one property and returns the processed response. The warning flag is sent as Boolean
    ''' text, so property 12 with the default sends
    ''' /Properties/12?deleteOptions=IgnoreReconcileWarning,False.
    ''' </summary>
    Public Function DeleteProperty(RestURL As String, APIToken As String, PropertyID As Integer,
                                   Optional IgnoreReconcileWarning As Boolean = False) As PFDataResponse

        Dim myPFDataResponse As New PFDataResponse
        Dim myRMAPIHelper As New RentManagerAPIHelper
        Dim myRMAPIResponse As RMAPIResponse

        Dim strRequest As String = "/Properties/" & PropertyID.ToString() & "?deleteOptions=IgnoreReconcileWarning," & IgnoreReconcileWarning.ToString()

        myRMAPIResponse = myRMAPIHelper.DeleteRentManagerData(RestURL, APIToken, strRequest)
        myPFDataResponse.ProcessRMAPIError(myRMAPIResponse, False)

        Return myPFDataResponse

    End Function

#Region "Property Specific Classes"

    ''' <summary>
    ''' Options for the typed GetProperties overload. A null or empty ID list adds no filter, the
    ''' two include flags add nested field groups and their embeds, and an IsActive of Nothing
    ''' leaves active status unfiltered.
    ''' </summary>
    Public Class PropertyFilterParms
        Public Property PropertyIDs As List(Of Integer)
        Public Property PropertyGroupIDs As List(Of Integer)
        Public Property IncludeAddresses As Boolean
        Public Property IncludeUnits As Boolean
        Public Property IsActive As Boolean?
    End Class

    ''' <summary>
    ''' Plain data record pairing a property's ID, short name and name with a unit count.
    ''' </summary>
    Public Class UnitsByPropertyModel

        Public Property PropertyID As Integer
        Public Property ShortName As String
        Public Property Name As String
        Public Property UnitCount As Integer
    End Class


#End Region

End Class
