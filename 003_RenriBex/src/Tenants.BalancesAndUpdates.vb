' Produces tenant balance listings for a set of properties, and writes tenant history notes and
' user-defined values. GetDelinquentTenants does its work in one SQL query, computing balances in
' subqueries and filtering with HAVING. GetTenantsForPropertiesAndBalance instead fetches
' properties, tenants, leases and charges through REST helpers and joins the JSON results in
' memory. Both return a DataTable sorted by owner, property and unit. The write methods serialize
' an object with Json.NET, post it to a tenant-scoped REST path and wrap the outcome in a
' PFDataResponse; UpdateMTMRenewalDate formats its date and delegates to UpdateUserDefinedField.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Tenants

    ''' <summary>
    ''' Returns one row per tenant account (AccountType 2) at an active property. The tenant must
    ''' have at least one lease not moved out before AsOfDate, and the chosen balance must be at or
    ''' above DelinquentThreshold. The TenantUDFID parameters choose which user-defined values fill
    ''' the status, agreement and notice columns, and AddressTypeID chooses the joined address row.
    ''' An empty PropertyIDs list applies no property filter.
    ''' </summary>
    Public Function GetDelinquentTenants(ConnectionString As String, ByVal DelinquentThreshold As Decimal, ByVal AsOfDate As Date, _
                                         AddressTypeID As Integer, TenantUDFIDDelinquencyStatus As Integer, TenantUDFIDPaymentAgreementDate As Integer,
                                         TenantUDFIDPaymentAgreementAmount As Integer, TenantUDFIDNoticeDispatchedDate As Integer,
                                         TenantUDFIDNoticeDeliveredDate As Integer, TenantUDFIDNoticeSentToAttorneyDate As Integer,
                                         PropertyIDs As List(Of Properties), BalanceFilter As BalanceFilterType) As DataTable

        Dim Sql As String
        Dim T As New MySQLHelper
        Dim PropertyString As String = String.Empty
        Dim PropertyWhere As String = String.Empty
        Dim BalanceField As String

        'Create the Property list and where criteria if needed
        If PropertyIDs.Count > 0 Then
            'Build list of properties for filters
            For Each PL As Properties In PropertyIDs
                ' Each ID gets a trailing comma, so IDs 4 and 9 give "4,9," here and "4,9" after
                ' the trim below.
                PropertyString = PropertyString & PL.PropertyID.ToString & ","
            Next
            'Remove the extra comma if we have a value for property string
            If PropertyString.Length > 0 Then
                PropertyString = PropertyString.Remove(PropertyString.Length - 1)
            End If

            ' The leading "And" and trailing space let this text be spliced straight after
            ' "E.IsActive = 1 " in the WHERE clause. It stays empty when no properties are given.
            PropertyWhere = "And E.EntityID in (" & PropertyString & ") "
        End If

        ' BalanceField names one of the two computed column aliases, so the HAVING clause can test
        ' either the rent-only balance or the total balance.
        If BalanceFilter = BalanceFilterType.Rent Then
            BalanceField = "RentBalance"
        Else
            BalanceField = "TotalBalance"
        End If

        ' A balance sums Amount minus AmountAllocated over charges dated on or before AsOfDate.
        ' COALESCE turns "no charges" into 0, so the tenant is compared with the threshold instead
        ' of yielding NULL. RentBalance counts only the charge types listed for the tenant's
        ' property in propertyrentchargetypes. Unit and UnitID each come from a current lease
        ' picked by LIMIT 1 without ORDER BY. The threshold uses the invariant culture, so its
        ' decimal separator is always a period. ORDER BY 2, 1, 3 means Owner, Property, Unit.
        Sql = "SELECT E.ShortName as Property, " & _
              "AO.NAME As Owner, " & _
              "(SELECT S.Name " & _
              "From Leases L " & _
              "INNER JOIN SubEntities S ON L.UnitID = S.SubEntityID " & _
              "Where L.CustomerID = A.AccountID " & _
              "And (L.MoveOutDate Is NULL Or L.MoveOutDate >= '" & Format(AsOfDate, "yyyy-MM-dd") & "') LIMIT 1) AS Unit, " & _
              "A.AccountID AS TenantID, " & _
              "A.LastName, " & _
              "A.FirstName, " & _
              "CONCAT(A.LastName, ', ', A.FirstName) as Resident, " & _
              "COALESCE(( SELECT SUM(C2.Amount - C2.AmountAllocated) " & _
              "From Charges C2 " & _
              "Where C2.AccountID = A.AccountID " & _
              "And C2.TransactionDate <= '" & Format(AsOfDate, "yyyy-MM-dd") & "'),0) AS TotalBalance, " & _
              "COALESCE((SELECT SUM(C2.Amount - C2.AmountAllocated) " & _
              "From Charges C2 " & _
              "Where C2.AccountID = A.AccountID And C2.TransactionDate <= '" & Format(AsOfDate, "yyyy-MM-dd") & "' AND C2.ChargeTypeID IN ( " & _
              "Select PC.ChargeTypeID From propertyrentchargetypes PC Where PC.PropertyID = E.EntityID)),0) As RentBalance, " & _
              "COALESCE((SELECT UDV.UDFValue " & _
              "From UserDefinedValues UDV " & _
              "Where UDV.EntityKeyID = A.AccountID " & _
              "And UDV.UserDefinedFieldID = " & TenantUDFIDDelinquencyStatus.ToString & "), '') AS DelinquencyStatus, " & _
              "CAST((SELECT UDV.UDFValue " & _
              "From UserDefinedValues UDV " & _
              "Where UDV.EntityKeyID = A.AccountID " & _
              "And UDV.UserDefinedFieldID = " & TenantUDFIDPaymentAgreementDate.ToString & ") as Date) AS PaymentAgreementDate, " & _
              "CAST((SELECT cast(UDV.UDFValue as Decimal(12,2)) " & _
              "From UserDefinedValues UDV " & _
              "Where UDV.EntityKeyID = A.AccountID " & _
              "And UDV.UserDefinedFieldID = " & TenantUDFIDPaymentAgreementAmount.ToString & ") as Decimal(12,2)) AS PaymentAgreementAmount, " & _
              "CAST((SELECT UDV.UDFValue " & _
              "From UserDefinedValues UDV " & _
              "Where UDV.EntityKeyID = A.AccountID " & _
              "And UDV.UserDefinedFieldID = " & TenantUDFIDNoticeDispatchedDate.ToString & ") as Date) AS DispatchedDate, " & _
              "CAST((SELECT UDV.UDFValue " & _
              "From UserDefinedValues UDV " & _
              "Where UDV.EntityKeyID = A.AccountID " & _
              "And UDV.UserDefinedFieldID = " & TenantUDFIDNoticeDeliveredDate.ToString & ") as Date) AS DeliveredDate, " & _
              "CAST((SELECT UDV.UDFValue " & _
              "From UserDefinedValues UDV " & _
              "Where UDV.EntityKeyID = A.AccountID " & _
              "And UDV.UserDefinedFieldID = " & TenantUDFIDNoticeSentToAttorneyDate.ToString & ") as Date) AS SentToAttorneyDate, " & _
              "AD.Street, " & _
              "AD.City, " & _
              "AD.State, " & _
              "AD.PostalCode as ZIP, " & _
              "P.PrimaryOwnerID as OwnerID, " & _
              "A.EntityID AS PropertyID, " & _
              "(SELECT L.UnitID " & _
              "From Leases L " & _
              "Where L.CustomerID = A.AccountID " & _
              "And (L.MoveOutDate Is NULL Or L.MoveOutDate >= '" & Format(AsOfDate, "yyyy-MM-dd") & "') LIMIT 1) AS UnitID " & _
              "FROM Accounts A " & _
              "INNER Join Entities E ON A.EntityID = E.EntityID " & _
              "INNER JOIN properties P ON E.EntityID = P.PropertyID " & _
              "INNER Join Addresses AD ON A.AccountID = AD.EntityKeyID " & _
              "INNER Join Accounts AO ON P.PrimaryOwnerID = AO.AccountID " & _
              "WHERE E.IsActive = 1 " & PropertyWhere & _
              "And A.AccountType = 2 " & _
              "And AD.AddressTypeID = " & AddressTypeID.ToString & " " & _
              "And AD.EntityTypeID = 1 " & _
              "And (Select COUNT(*) From Leases L Where L.CustomerID = A.AccountID And (L.MoveOutDate Is NULL Or L.MoveOutDate >= '" & Format(AsOfDate, "yyyy-MM-dd") & "')) > 0 " & _
              "GROUP BY A.AccountID " & _
              "HAVING " & BalanceField & " >= " & DelinquentThreshold.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & _
              "ORDER BY 2, 1, 3 "

        ' The helper runs the assembled SQL text against the given connection and returns the
        ' resulting table.
        Return T.GetDataTable(ConnectionString, Sql)
    End Function


    ''' <summary>
    ''' Fills the table layout from CreateDatatableForPropertiesAndBalance with tenant, address,
    ''' property, owner, lease and rent-balance data. BalanceThreshold goes to
    ''' GetTenantsForProperties, and the rent-only filter is applied again in the loop below. A row
    ''' appears only for a tenant that has a lease at the same property.
    ''' </summary>
    Public Function GetTenantsForPropertiesAndBalance(RestURL As String, APIToken As String, BalanceThreshold As Decimal,
                                           AsOfDate As Date, PropertyIDs As List(Of Properties),
                                           BalanceFilter As BalanceFilterType, AddressTypeID As Integer) As DataTable

        Dim RetTBL As DataTable
        Dim RetTBLTenants As DataTable
        Dim TL As JObject
        Dim DataRow As DataRow
        Dim RentChargeTypeItems As JArray
        Dim Lease As JObject
        Dim Rent As Decimal

        RetTBLTenants = CreateDatatableForPropertiesAndBalance()
        Dim P As New Properties
        Dim PFD As PFDataResponse
        Dim PFDT As PFDataResponse
        Dim PFDL As PFDataResponse
        Dim PFDE As PFDataResponse
        Dim Ten As List(Of Tenants)
        Dim Charge As Charge

        ' The property data must carry RentChargeTypeItems, ShortName and a nested PrimaryOwner,
        ' all of which the loop below reads.
        PFD = P.GetPropertiesRentChargeTypesOwnersForProperties(RestURL, APIToken, PropertyIDs, True)
        PFDT = GetTenantsForProperties(RestURL, APIToken, PropertyIDs, BalanceThreshold, True)
        ' When there are no tenants, the empty but fully shaped table is returned before any lease
        ' or charge requests are made.
        If String.IsNullOrEmpty(PFDT.ReturnDataAsJSON) Then
            'if we got no tenants then just return the empty datatable
            Return RetTBLTenants
        End If
        ' The typed tenant list is needed so the lease and charge requests cover exactly these
        ' tenants.
        Ten = JsonConvert.DeserializeObject(Of List(Of Tenants))(PFDT.ReturnDataAsJSON)

        Dim L As New Leases
        PFDL = L.GetLeasesForTenants(RestURL, APIToken, Ten, True)
        Charge = New Charge
        ' Only charges not fully allocated, up to AsOfDate, are requested, so the rent sum below
        ' works on outstanding amounts.
        PFDE = Charge.GetChargesForTenants(RestURL, APIToken, Ten, AsOfDate, Charge.ChargeAllocationStatus.NotFullyAllocated)


        'Load the Property into a JArray if we got a response back
        Dim PropertyJSON As JArray

        ' Every output row needs a property and a lease, so missing property or lease data ends
        ' the method with the empty table.
        If String.IsNullOrEmpty(PFD.ReturnDataAsJSON) = False Then
            PropertyJSON = JArray.Parse(PFD.ReturnDataAsJSON)
        Else
            Return RetTBLTenants
        End If


        'Load the tenants into a JArray if we got a response back 
        Dim TenantJSON As JArray

        If String.IsNullOrEmpty(PFDT.ReturnDataAsJSON) = False Then
            TenantJSON = JArray.Parse(PFDT.ReturnDataAsJSON)
        Else
            'if we got no tenants then just return the empty datatable
            Return RetTBLTenants
        End If

        'Load the Leases into a JArray if we got a response back
        Dim LeaseJSON As JArray

        If String.IsNullOrEmpty(PFDL.ReturnDataAsJSON) = False Then
            LeaseJSON = JArray.Parse(PFDL.ReturnDataAsJSON)
        Else
            'if we got no leases then just return the empty datatable
            Return RetTBLTenants
        End If

        'Load the Charges into a JArray if we got a response back
        Dim ChargeJSON As JArray = Nothing

        ' Charges are optional. ChargeJSON then stays Nothing, and every rent balance becomes 0.
        If String.IsNullOrEmpty(PFDE.ReturnDataAsJSON) = False Then
            ChargeJSON = JArray.Parse(PFDE.ReturnDataAsJSON)
        End If


        ' Inner join on PropertyID, so a tenant whose property is absent from the property
        ' response is dropped.
        Dim TenantJoin = From tn In TenantJSON
                         Join pr In PropertyJSON
                         On tn("PropertyID") _
                         Equals pr("PropertyID")

        ' Leases must match on both TenantID and PropertyID. A tenant with two matching leases
        ' yields two rows.
        Dim LeaseJoin = From TJ In TenantJoin
                        Join ls In LeaseJSON
                        On TJ.tn!TenantID _
                        Equals ls!TenantID And TJ.tn!PropertyID _
                        Equals ls!PropertyID
                        Select TJ.tn, TJ.pr, ls

        For Each LJ In LeaseJoin
            DataRow = RetTBLTenants.NewRow

            TL = LJ.tn
            Dim PL As JObject = LJ.pr
            Lease = LJ.ls

            'Join  Charges to Property RentChargeTypes
            'Get the rent charge Properties rent charge type
            RentChargeTypeItems = PL("RentChargeTypeItems")

            ' Without rent charge types or charges, the rent balance is 0, so under the rent
            ' filter any positive threshold excludes the tenant.
            If IsNothing(RentChargeTypeItems) = False And IsNothing(ChargeJSON) = False Then
                'Load up the Tenants charges that belong to the property's rent charge types
                Dim ChargeJoinRent = From rc In RentChargeTypeItems
                                     Join ch In ChargeJSON
                                     On rc("ChargeTypeID") _
                                     Equals ch("ChargeTypeID")
                                     Where CInt(ch("AccountID")) = CInt(TL("TenantID"))

                ' Outstanding rent is summed over the tenant's charges whose type is one of the
                ' property's rent charge types. For example, a 1000 charge with 400 allocated plus
                ' a 50 charge with nothing allocated gives 650.
                Rent = ChargeJoinRent.Sum(Function(chg) Convert.ToDecimal(chg.ch("Amount")) - Convert.ToDecimal(chg.ch("AmountAllocated")))
                DataRow("RentBalance") = Rent
            Else
                Rent = 0
                DataRow("RentBalance") = 0
            End If

            'Skip the record when filtering on rent and the rent balance is below the threshold
            If Not (BalanceFilter = BalanceFilterType.Rent And Rent < BalanceThreshold) Then

                ' Rows are dropped here only under the rent filter. Under any other filter, no
                ' balance test is made in this method.
                DataRow("TenantID") = TL("TenantID")
                DataRow("FirstName") = TL("FirstName")
                DataRow("LastName") = TL("LastName")
                DataRow("Resident") = TL("LastName").ToString() & ", " & TL("FirstName").ToString()
                ' The total balance is copied from the tenant's Balance field, not computed from
                ' the charges fetched above.
                DataRow("TotalBalance") = TL("Balance")
                DataRow("PropertyID") = TL("PropertyID")

                ' Takes the first address with the requested type. If there is none, the address
                ' columns are filled with empty strings.
                Dim ta = TL("Addresses").FirstOrDefault(Function(addr) CInt(addr("AddressTypeID")) = AddressTypeID)

                If IsNothing(ta) = False Then
                    DataRow("Street") = ta("Street")
                    DataRow("City") = ta("City")
                    DataRow("State") = ta("State")
                    DataRow("ZIP") = ta("PostalCode")
                Else
                    DataRow("Street") = String.Empty
                    DataRow("City") = String.Empty
                    DataRow("State") = String.Empty
                    DataRow("ZIP") = String.Empty
                End If


                If IsNothing(PL) = False Then
                    DataRow("Property") = PL("ShortName")
                    DataRow("OwnerID") = PL("PrimaryOwnerID")
                    ' The owner name is read from the PrimaryOwner object nested in the property
                    ' JSON.
                    DataRow("Owner") = PL("PrimaryOwner")("Name")
                Else
                    DataRow("Property") = String.Empty
                    DataRow("OwnerID") = String.Empty
                    DataRow("Owner") = String.Empty
                End If

                If IsNothing(Lease) = False Then
                    DataRow("UnitID") = Lease("UnitID")
                    ' The unit name is read from the Unit object nested in the lease JSON.
                    DataRow("Unit") = Lease("Unit")("Name")
                Else
                    DataRow("UnitID") = -1
                    DataRow("Unit") = String.Empty
                End If

                'Add LeaseStartDate, LeaseEndDate
                'We get a JSON Null Value in these fields thus the need to test whther they're Null or not

                If Lease("StartDate").Type <> JTokenType.Null Then
                    ' A JSON null is skipped, so the date column keeps the default of a new row.
                    DataRow("LeaseStartDate") = Lease("StartDate")
                End If

                If Lease("EndDate").Type <> JTokenType.Null Then
                    DataRow("LeaseEndDate") = Lease("EndDate")
                End If

                ' This path has no contact data, so the contact columns get the placeholders -1
                ' and "N/A".
                DataRow("ContactID") = -1
                DataRow("ContactTypeID") = -1
                DataRow("ContactType") = "N/A"

                RetTBLTenants.Rows.Add(DataRow)
            End If

        Next

        ' Sorting through a DataView and copying it with ToTable returns a new table in Owner,
        ' Property, Unit order, matching the SQL method's ordering.
        Dim DV = New DataView(RetTBLTenants)
        DV.Sort = "Owner, Property, Unit"

        'Sort the datatable
        RetTBL = DV.ToTable

        Return RetTBL
    End Function

#Region "History"
    ''' <summary>
    ''' Posts a history entry of type "Note" to /Tenants/{TenantID}/HistoryNotes. ParentID is set to
    ''' the tenant, and the category comes from the caller.
    ''' </summary>
    Public Function AddTenantHistoryNote(RestURL As String, APIToken As String, TenantID As Integer, NoteText As String, HistoryCategoryID As Integer) As PFDataResponse
        Dim PFD As New PFDataResponse
        Dim H As New History
        Dim HA As New Attachment
        Dim RMAPIH As New RentManagerAPIHelper
        Dim RMDR As RMAPIResponse

        H.HistoryDate = Date.Now
        H.HistoryID = -1
        H.Note = NoteText
        H.ParentID = TenantID
        H.HistoryCategoryID = HistoryCategoryID
        H.HistoryType = "Note"

        Dim JS As JsonSerializerSettings = New JsonSerializerSettings()
        ' Date.Now is local time, and Unspecified handling writes it without a time-zone offset,
        ' so the clock time is sent as is.
        JS.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

        Dim JSON As String = JsonConvert.SerializeObject(H, JS)
        Dim Method As String = "/Tenants/" & TenantID.ToString & "/HistoryNotes"

        RMDR = RMAPIH.PostRentManagerData(RestURL, APIToken, Method, JSON)
        ' The API response is passed to the PFDataResponse, so callers look for errors on the
        ' returned object rather than in an exception from this method.
        PFD.ProcessRMAPIError(RMDR, False)

        Return PFD
    End Function
#End Region

#Region "User defined fields"

    ''' <summary>
    ''' Posts one user-defined value for a tenant, packaged as a ServiceManager object. The tenant
    ''' ID appears both in the URI and as ParentID.
    ''' </summary>
    Public Function UpdateUserDefinedField(RestURL As String, APIToken As String, TenantID As Integer, UserDefinedFieldID As Integer, UserDefinedValue As String) As PFDataResponse
        Dim RMA As New RentManagerAPIHelper
        Dim PFD As New PFDataResponse
        Dim RMAPIRR As RMAPIResponse
        Dim URI As String = "/Tenants/" & TenantID.ToString & "/UserDefinedValues"
        Dim UDV As New ServiceManager With {.UserDefinedFieldID = UserDefinedFieldID, .ParentID = TenantID, .Value = UserDefinedValue}
        Dim JSONString As String

        JSONString = JsonConvert.SerializeObject(UDV)
        RMAPIRR = RMA.PostRentManagerData(RestURL, APIToken, URI, JSONString)
        PFD.ProcessRMAPIError(RMAPIRR, False)

        Return PFD
    End Function

#Region "Lease Renewals"
    ''' <summary>
    ''' Stores the renewal date as text through UpdateUserDefinedField. ToShortDateString follows
    ''' the current thread culture, so the stored format depends on the machine's culture settings.
    ''' </summary>
    Public Function UpdateMTMRenewalDate(RestURL As String, APIToken As String, TenantID As Integer, TenantUDFIDMTMRenewalDate As Integer _
                                         , MTMRenewalDate As Date) As PFDataResponse
        Dim PFDS As New PFDataSystem
        Dim UDFV As String

        If IsDate(MTMRenewalDate) = True Then
            UDFV = MTMRenewalDate.ToShortDateString
        Else
            UDFV = ""
        End If

        Return UpdateUserDefinedField(RestURL, APIToken, TenantID, TenantUDFIDMTMRenewalDate, UDFV)
    End Function
#End Region
#End Region

End Class
