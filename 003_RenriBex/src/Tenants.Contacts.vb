' Gathers tenant, property, lease and unallocated-charge data from a REST search API and flattens
' it into a report DataTable with one row per tenant contact.
' GetTenantContactsForPropertiesAndBalance drives the flow: it fetches tenants through
' GetTenantContactsForProperties, fetches properties, leases and charges through the Properties,
' Leases and Charge helpers, joins the JSON arrays in memory, and fills rows shaped by
' CreateDatatableForPropertiesAndBalance. GetTenants separately turns a parameter object into
' filter, field and embed strings and returns typed results. Filter expressions are
' semicolon-separated "field,operator,value" clauses, and the trailing separator is trimmed before
' sending.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Tenants

    ''' <summary>
    ''' Flat property bag whose names match JSON keys, so Json.NET can map a user-defined field
    ''' record onto it by name.
    ''' </summary>
    Private Class UserDefinedFieldModelForGetUserDefinedFields
        Public Property UserDefinedFieldID As Integer
        Public Property Name As String
        Public Property ParentType As String
        Public Property FieldType As String
        Public Property ComboList As String
        Public Property DefaultValue As String
        Public Property IsRequired As Boolean
        Public Property PrecisionValue As Integer
        Public Property SortOrder As Integer
    End Class

    Partial Public Class TenantModelForBalanceDueReport
        Public Property Grid1 As List(Of TenantBalanceModel)

        Partial Public Class TenantBalanceModel
        End Class
    End Class

    ''' <summary>
    ''' ContactTypeID of -1 keeps every contact, and AddressTypeID selects which address fills the
    ''' address columns. UseContactAddress must reach both the tenant query and the address lookup
    ''' below, because it decides which address collection the payload contains. Of the
    ''' BalanceFilter values, only Rent is tested in this method.
    ''' </summary>
    Public Function GetTenantContactsForPropertiesAndBalance(RestURL As String, APIToken As String,
                                                             BalanceThreshold As Decimal, AsOfDate As Date,
                                                             PropertyIDs As List(Of Properties),
                                                             BalanceFilter As BalanceFilterType,
                                                             AddressTypeID As Integer,
                                                             Optional ContactTypeID As Integer = -1,
                                                             Optional UseContactAddress As Boolean = True) As DataTable

        Dim jTenant As JObject
        ' The schema is built first so that every early return still hands back a table with the
        ' expected columns.
        Dim returnTable As DataTable = CreateDatatableForPropertiesAndBalance()
        Dim properties As New Properties

        Dim propertyResponse As PFDataResponse = properties.GetPropertiesRentChargeTypesOwnersForProperties(RestURL, APIToken,
                                                                                                             PropertyIDs, True)
        ' When BalanceThreshold is above zero, the server already drops tenants whose total
        ' Balance is below it. The per-charge rent check further down is a second, separate
        ' filter.
        Dim tenantResponse As PFDataResponse = Me.GetTenantContactsForProperties(RestURL, APIToken, PropertyIDs, BalanceThreshold, True, UseContactAddress)
        ' The typed list is used only to scope the lease and charge requests. The rows themselves
        ' are built from the raw JSON parsed below.
        Dim tenantList As List(Of Tenants) = JsonConvert.DeserializeObject(Of List(Of Tenants))(tenantResponse.ReturnDataAsJSON)

        Dim leases As New Leases
        Dim leaseResponse As PFDataResponse = leases.GetLeasesForTenants(RestURL, APIToken, tenantList, True)

        Dim charges As New Charge
        ' Only charges that are not fully allocated as of AsOfDate come back, so the rent balance
        ' below reflects what is still owed.
        Dim chargeResponse As PFDataResponse = charges.GetChargesForTenants(RestURL, APIToken, tenantList, AsOfDate,
                                                                            Charge.ChargeAllocationStatus.NotFullyAllocated)

        '   I need to do a separate query for the balance due.  If the response has values then continue
        '   otherwise the Tenant list is empty and there is no data to display on the report
        Dim propertiesJArray As JArray

        ' Properties, tenants and leases are all required for the joins, so an empty payload for
        ' any of them ends the method with an empty table. Charges are optional.
        If Not String.IsNullOrEmpty(propertyResponse.ReturnDataAsJSON) Then
            propertiesJArray = JArray.Parse(propertyResponse.ReturnDataAsJSON)
        Else
            Return returnTable
        End If

        Dim tenantsJArray As JArray
        If Not String.IsNullOrEmpty(tenantResponse.ReturnDataAsJSON) Then
            tenantsJArray = JArray.Parse(tenantResponse.ReturnDataAsJSON)
        Else
            Return returnTable
        End If

        Dim leasesJArray As JArray
        If Not String.IsNullOrEmpty(leaseResponse.ReturnDataAsJSON) Then
            leasesJArray = JArray.Parse(leaseResponse.ReturnDataAsJSON)
        Else
            Return returnTable
        End If

        ' Left as Nothing when there are no charges, which makes every rentBalance zero.
        Dim chargesJArray As JArray = Nothing
        If Not String.IsNullOrEmpty(chargeResponse.ReturnDataAsJSON) Then
            chargesJArray = JArray.Parse(chargeResponse.ReturnDataAsJSON)
        End If

        ' This is an inner join on PropertyID, so a tenant whose property is missing from the
        ' property payload produces no rows.
        Dim tenantQueryResultWithProperties = From tn In tenantsJArray Join
                                                  pr In propertiesJArray On tn("PropertyID") Equals pr("PropertyID")

        ' Matches on both TenantID and PropertyID. A tenant with several matching leases yields
        ' several combinations, so its contacts are written once per lease.
        Dim tenantQueryResultWithPropertiesJoinLeases = From a In tenantQueryResultWithProperties Join
                                     ls In leasesJArray On a.tn("TenantID") Equals ls("TenantID") And a.tn("PropertyID") Equals ls("PropertyID")
                                     Select a.tn, a.pr, ls

        For Each jPropCombo In tenantQueryResultWithPropertiesJoinLeases
            '   At this point in time we only care about the Tenant to display.
            '   If there are multiple tenants, it will be listed more than once
            jTenant = jPropCombo.tn
            Dim jProperty As JObject = jPropCombo.pr
            Dim jLease As JObject = jPropCombo.ls

            ' This property's list of charge types that count as rent. It may be Nothing, which
            ' gives a zero rent balance.
            Dim filteredChargesJArray As JArray = jProperty("RentChargeTypeItems")

            '   Will take only the charges that have an unallocated amount and then sum the amount
            Dim rentBalance As Decimal
            If Not IsNothing(filteredChargesJArray) And Not IsNothing(chargesJArray) Then
                ' This matches this tenant's fetched charges against the property's rent charge
                ' types by ChargeTypeID.
                Dim rentCharges = From rc In filteredChargesJArray Join
                                      ch In chargesJArray On rc("ChargeTypeID") Equals ch("ChargeTypeID")
                                  Where CInt(ch("AccountID")) = CInt(jTenant("TenantID"))

                ' Sums only positive remaining amounts per charge. Example: charges of 500 with
                ' 200 allocated and 100 with 100 allocated give 300 + nothing = 300. An
                ' overallocated charge never reduces the total.
                rentBalance = Aggregate chg In rentCharges
                              Where Convert.ToDecimal(chg.ch("Amount")) - Convert.ToDecimal(chg.ch("AmountAllocated")) > 0
                              Into Sum(Convert.ToDecimal(chg.ch("Amount")) - Convert.ToDecimal(chg.ch("AmountAllocated")))
            Else
                rentBalance = 0
            End If

            '   if we are filtering on rent and the rent balance is below the threshold then don't do any of the following
            If Not (BalanceFilter = BalanceFilterType.Rent And rentBalance < BalanceThreshold) Then
                Dim tenantContacts As List(Of JToken)
                If ContactTypeID = -1 Then
                    ' No ContactTypeID filter was requested, so every contact embedded on the
                    ' tenant is used.
                    tenantContacts = jTenant("Contacts").ToList
                Else
                    tenantContacts = (From c In jTenant("Contacts")
                                      Where CInt(c("ContactTypeID")) = ContactTypeID).ToList
                End If


                '   TenantContacts is a list of Phones and email addresses associated with the tenants
                For Each jContact As JObject In tenantContacts
                    ' One row per contact, so a tenant with three contacts on one lease produces
                    ' three rows that share the same balances and unit.
                    Dim row As DataRow = returnTable.NewRow
                    row("TenantID") = jTenant("TenantID")
                    row("FirstName") = jContact("FirstName")
                    row("LastName") = jContact("LastName")
                    ' Produces "LastName, FirstName", the display form sorted and shown on the
                    ' report.
                    row("Resident") = jContact("LastName").ToString + ", " + jContact("FirstName").ToString

                    row("TotalBalance") = jTenant("Balance")
                    row("PropertyID") = jTenant("PropertyID")

                    '   Setting the balance that is specific for the charge types assigned to the unit
                    row("RentBalance") = rentBalance

                    '   Here we need to get the address associated with the current contact....
                    Dim firstAddress As JToken
                    If UseContactAddress Then
                        ' The first address whose AddressTypeID matches wins, and later matches
                        ' are ignored. Tenant-level Addresses exist in the payload only when
                        ' GetTenantContactsForProperties was called with UseContactAddress False,
                        ' which is why the same flag chooses the branch here.
                        firstAddress = jContact("Addresses").FirstOrDefault(Function(a) CInt(a("AddressTypeID")) = AddressTypeID)
                    Else
                        firstAddress = jTenant("Addresses").FirstOrDefault(Function(a) CInt(a("AddressTypeID")) = AddressTypeID)
                    End If

                    ' A contact with no address of the requested type still gets a row, with blank
                    ' address columns.
                    If Not IsNothing(firstAddress) Then
                        row("Street") = firstAddress("Street")
                        row("City") = firstAddress("City")
                        row("State") = firstAddress("State")
                        row("ZIP") = firstAddress("PostalCode")
                    Else
                        row("Street") = String.Empty
                        row("City") = String.Empty
                        row("State") = String.Empty
                        row("ZIP") = String.Empty
                    End If

                    ' Owner data comes from the property's embedded PrimaryOwner object.
                    If Not IsNothing(jProperty) Then
                        row("Property") = jProperty("ShortName")
                        row("OwnerID") = jProperty("PrimaryOwnerID")
                        row("Owner") = jProperty("PrimaryOwner")("Name")
                    Else
                        row("Property") = String.Empty
                        row("OwnerID") = String.Empty
                        row("Owner") = String.Empty
                    End If

                    If Not IsNothing(jLease) Then
                        row("UnitID") = jLease("UnitID")
                        row("Unit") = jLease("Unit")("Name")
                    Else
                        ' -1 marks a row with no lease, which keeps the Int32 UnitID column
                        ' populated.
                        row("UnitID") = -1
                        row("Unit") = String.Empty
                    End If

                    '   populate with ContactID and ContactTypeID in order to 'fix' the email address dbgroups
                    row("ContactID") = jContact("ContactID")
                    ' Carries the contact keys so that rows can be tied back to individual
                    ' contacts rather than only to tenants.
                    row("ContactTypeID") = jContact("ContactTypeID")

                    '   The code here will pull the contact type from the contact
                    If Not IsNothing(jContact("ContactType")) Then
                        ' ContactType is embedded and may be absent, so its Name is read only when
                        ' the object exists.
                        row("ContactType") = jContact("ContactType")("Name")
                    Else
                        row("ContactType") = String.Empty
                    End If
                    returnTable.Rows.Add(row)
                Next
            End If

        Next

        ' The sort runs on the string Unit column, so unit names order lexically; for example "10"
        ' comes before "2".
        Dim dv As New DataView(returnTable)
        dv.Sort = "Owner, Property, Unit"

        ' ToTable copies the rows in view order into a new table, which becomes the sorted result.
        Return dv.ToTable
    End Function

    ''' <summary>
    ''' Searches tenants with an optional filter on property, active status and minimum total
    ''' balance. It embeds contacts, contact types, balance and one set of addresses, and returns
    ''' the raw JSON wrapped in a PFDataResponse.
    ''' </summary>
    Public Function GetTenantContactsForProperties(RestURL As String, APIToken As String,
                                                   PropertyIDs As List(Of Properties),
                                                   BalanceThreshold As Decimal,
                                                   Optional ActiveTenantsOnly As Boolean = True,
                                                   Optional UseContactAddress As Boolean = True) As PFDataResponse
        Dim rmapiHelper As New RentManagerAPIHelper
        Dim responseData As New PFDataResponse

        Dim filterBy As String = String.Empty
        If PropertyIDs.Count > 0 Or
           ActiveTenantsOnly = True Or
           BalanceThreshold > 0 Then

            If PropertyIDs.Count > 0 Then
                ' The property ID list is formatted by Properties.ConvertPropertyListToString
                ' inside an "in" clause.
                filterBy = "PropertyID,in,(" + Properties.ConvertPropertyListToString(PropertyIDs) + ");"
            End If

            If ActiveTenantsOnly Then
                filterBy &= "Status,in,(Current,Future);"
            End If

            If BalanceThreshold > 0 Then
                ' InvariantCulture keeps a threshold such as 100.5 written with a period, whatever
                ' the machine's culture.
                filterBy &= "Balance,ge," & BalanceThreshold.ToString(System.Globalization.CultureInfo.InvariantCulture) & ";"
            End If

            ' Removes the separator left after the last clause, so the three clauses come out as
            ' "a;b;c" rather than "a;b;c;".
            filterBy = filterBy.TrimEnd(";"c)
        End If


        Dim apiActionUrl As String = "/Tenants/Search"

        ' The prefix switches the address embed and its fields between each contact's Addresses
        ' and the tenant's own Addresses. The result later decides which collection the report
        ' reads.
        Dim tableNamePrefix As String = If(UseContactAddress, "Contacts.", String.Empty)

        ' The split literal "Contact" & "s(...)" concatenates to "Contacts(...)", limiting the
        ' contact fields returned to the listed ones.
        Dim options As New RentManagerAPIHelper.GetOptionsModel With {
            .FilterExpression = filterBy,
            .Embeds = "Contacts,Balance," + tableNamePrefix + "Addresses,Contacts.ContactType",
            .Fields = "Balance,TenantID,PropertyID,LastName,FirstName,Name," + tableNamePrefix + "Addresses.AddressTypeID," +
                      tableNamePrefix + "Addresses.Street," + tableNamePrefix + "Addresses.City," + tableNamePrefix + "Addresses.State," +
                      tableNamePrefix + "Addresses.PostalCode,Contact" &
                      "s(ContactID,ContactTypeID,FirstName,LastName,Email,ParentID),Contacts.ContactType.Name",
            .PageNumber = -1,
            .PageSize = -1
        }

        Dim serializedFilterOptions As String = JsonConvert.SerializeObject(options)

        ' The options are serialized to JSON and posted as the search body.
        Dim rmapiResponse As RMAPIResponse = rmapiHelper.PostRentManagerData(RestURL, APIToken, apiActionUrl, serializedFilterOptions)

        ' Fills responseData from the API response; the caller then reads its ReturnDataAsJSON.
        responseData.ProcessRMAPIError(rmapiResponse, False)

        Return responseData
    End Function

    ''' <summary>
    ''' Each filter part is added only when its value is supplied, and include flags widen the
    ''' fields and embeds. The typed response is returned directly.
    ''' </summary>
    Public Function GetTenants(RestURL As String, APIToken As String, Filter As GetTenantsParameters) As PFDataResponse(Of Tenants)
        Dim propertyIdString = String.Empty
        If Filter.PropertyIDs IsNot Nothing AndAlso Filter.PropertyIDs.Count > 0 Then
            propertyIdString = "PropertyID,in,(" + String.Join(",", (From x In Filter.PropertyIDs Select s = x.ToString).ToArray) + ");"
        End If

        Dim tenantIdString = String.Empty
        If Filter.TenantIDs IsNot Nothing AndAlso Filter.TenantIDs.Count > 0 Then
            tenantIdString = "TenantID,in,(" + String.Join(",", (From x In Filter.TenantIDs Select s = x.ToString).ToArray) + ");"
        End If

        Dim fromCreateDateString = String.Empty
        ' A Date compared with Nothing is compared with its default value, so an unset
        ' FromCreateDate adds no clause.
        If Filter.FromCreateDate <> Nothing Then
            fromCreateDateString = "CreateDate,ge," & Filter.FromCreateDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim toCreateDateString = String.Empty
        If Filter.ToCreateDate <> Nothing Then
            ' Using "lt" with the following day makes ToCreateDate inclusive for the whole day,
            ' whatever time of day it carries.
            toCreateDateString = "CreateDate,lt," & Filter.ToCreateDate.AddDays(1).ToString("yyyy-MM-dd") & ";"
        End If

        Dim statusesString = String.Empty
        If Filter.Statuses IsNot Nothing Then
            ' Statuses is checked only for Nothing, so an empty list still produces a clause with
            ' empty parentheses.
            statusesString = "Status,in,(" + String.Join(",", (From x In Filter.Statuses Select x).ToArray) + ");"
        End If

        ' Clause order here is fixed. With no filters set the result is an empty string, because
        ' every part is empty.
        Dim filterBy As String = (fromCreateDateString & toCreateDateString & tenantIdString & propertyIdString & statusesString).TrimEnd(";"c)

        ' Each optional block ends with a comma, and the base list already ends with one, so a
        ' single TrimEnd below cleans up any combination of flags.
        Dim fields = "TenantID,TenantDisplayID,FirstName,LastName,Name,CreateDate,Status,PropertyID,Comment," &
                     If(Filter.IncludeAddressInfo, "Addresses(AddressID,AddressTypeID,Address,Street,City,State,PostalCode,IsPrimary),", String.Empty) &
                     If(Filter.IncludeCashPayUser, "CashPayUser(CashPayUserID,AccountNumber,AccountID,CreateDate,CreateUserID),", String.Empty) &
                     If(Filter.IncludePropertyInfo, "Property(PropertyID,Name,ShortName),", String.Empty)

        ' Remove the final comma
        fields = fields.TrimEnd(","c)

        ' With all include flags False, embeds ends up as an empty string.
        Dim embeds = If(Filter.IncludeAddressInfo, "Addresses,", String.Empty) &
                     If(Filter.IncludeCashPayUser, "CashPayUser,", String.Empty) &
                     If(Filter.IncludePropertyInfo, "Property,", String.Empty)

        ' Remove the final comma
        embeds = embeds.TrimEnd(","c)

        Const apiUrl = "/Tenants/Search"

        Dim options As New RentManagerAPIHelper.GetOptionsModel() With {
            .Embeds = embeds,
            .FilterExpression = filterBy,
            .Fields = fields,
            .PageNumber = -1,
            .PageSize = -1}

        Dim helper = New RentManagerAPIHelper
        ' This generic overload takes the options object itself rather than a pre-serialized
        ' string.
        Return helper.PostRentManagerData(Of Tenants)(RestURL, APIToken, apiUrl, options)
    End Function

    ''' <summary>
    ''' Defines the report schema used by GetTenantContactsForPropertiesAndBalance. Columns that
    ''' method never assigns, such as LeaseStartDate and LeaseEndDate, stay DBNull in each row.
    ''' </summary>
    Private Function CreateDatatableForPropertiesAndBalance() As DataTable

        ' create the datatable that will be used for this report and return it to the calling function
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("Property", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("Owner", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("Unit", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("TenantID", System.Type.GetType("System.Int32")))
        dt.Columns.Add(New DataColumn("LastName", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("Resident", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("ContactID", System.Type.GetType("System.Int32")))
        dt.Columns.Add(New DataColumn("ContactTypeID", System.Type.GetType("System.Int32")))
        dt.Columns.Add(New DataColumn("ContactType", System.Type.GetType("System.String")))
        ' TotalBalance is the tenant's overall Balance from the API, while RentBalance holds only
        ' the unallocated charges of the property's rent charge types.
        dt.Columns.Add(New DataColumn("TotalBalance", System.Type.GetType("System.Decimal")))
        dt.Columns.Add(New DataColumn("RentBalance", System.Type.GetType("System.Decimal")))

        dt.Columns.Add(New DataColumn("Street", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("City", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("State", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("ZIP", System.Type.GetType("System.String")))
        dt.Columns.Add(New DataColumn("OwnerID", System.Type.GetType("System.Int32")))
        dt.Columns.Add(New DataColumn("PropertyID", System.Type.GetType("System.Int32")))
        dt.Columns.Add(New DataColumn("UnitID", System.Type.GetType("System.Int32")))
        dt.Columns.Add(New DataColumn("LeaseStartDate", System.Type.GetType("System.DateTime")))
        dt.Columns.Add(New DataColumn("LeaseEndDate", System.Type.GetType("System.DateTime")))

        Return dt
    End Function


End Class
