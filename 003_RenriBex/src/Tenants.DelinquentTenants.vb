' Builds a delinquency report table for the tenants of the given properties by fetching properties
' with owners and rent charge types, tenants with addresses and balances, their leases, their
' unpaid charges and six of their user defined field values, then joining these JSON results in
' memory. Properties, tenants and leases must all come back non-empty, or only the empty table
' with its columns is returned, while charges and field values may be absent. Each tenant gets one
' row per matching property and lease, with a rent balance summed from the rent-type charges. Rows
' can be dropped by the rent balance filter, and the result is sorted by owner, property and unit.
Imports Newtonsoft.Json.Linq

Partial Public Class Tenants

    ''' <summary>
    ''' The six TenantUDFID arguments are field IDs that decide which fetched value goes into which
    ''' column. BalanceThreshold is passed to the tenant fetch and is also compared with the
    ''' computed rent balance when BalanceFilter is Rent. AddressTypeID chooses which of a tenant's
    ''' addresses fills the address columns.
    ''' </summary>
    Public Function GetDelinquentTenants(ByVal RestURL As String, ByVal APIToken As String, ByVal BalanceThreshold As Decimal, ByVal AsOfDate As Date, ByVal AddressTypeID As Integer, ByVal TenantUDFIDDelinquencyStatus As Integer, ByVal TenantUDFIDPaymentAgreementDate As Integer, ByVal TenantUDFIDPaymentAgreementAmount As Integer, ByVal TenantUDFIDNoticeDispatchedDate As Integer, ByVal TenantUDFIDNoticeDeliveredDate As Integer, ByVal TenantUDFIDNoticeSentToAttorneyDate As Integer, ByVal PropertyIDs As List(Of Properties), ByVal BalanceFilter As BalanceFilterType) As DataTable
        Dim objTenantRentBalance As DataTable
        objTenantRentBalance = New DataTable
        ' Columns are added in a fixed order and typed, so a value put into a DateTime or Decimal
        ' column must convert to that type when the row is filled.
        objTenantRentBalance.Columns.Add("Property", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("Owner", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("Unit", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("TenantID", Type.GetType("System.Int32"))
        objTenantRentBalance.Columns.Add("LastName", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("FirstName", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("Resident", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("TotalBalance", Type.GetType("System.Decimal"))
        objTenantRentBalance.Columns.Add("RentBalance", Type.GetType("System.Decimal"))
        objTenantRentBalance.Columns.Add("DelinquencyStatus", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("PaymentAgreementDate", Type.GetType("System.DateTime"))
        objTenantRentBalance.Columns.Add("PaymentAgreementAmount", Type.GetType("System.Decimal"))
        objTenantRentBalance.Columns.Add("DispatchedDate", Type.GetType("System.DateTime"))
        objTenantRentBalance.Columns.Add("DeliveredDate", Type.GetType("System.DateTime"))
        objTenantRentBalance.Columns.Add("SentToAttorneyDate", Type.GetType("System.DateTime"))
        objTenantRentBalance.Columns.Add("Street", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("City", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("State", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("ZIP", Type.GetType("System.String"))
        objTenantRentBalance.Columns.Add("OwnerID", Type.GetType("System.Int32"))
        objTenantRentBalance.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        objTenantRentBalance.Columns.Add("UnitID", Type.GetType("System.Int32"))

        Dim objPOClass As New Properties
        Dim objPOCResponse As PFDataResponse
        Dim objTNTCResponse As PFDataResponse
        Dim objLClass As New Leases
        Dim objLCResponse As PFDataResponse
        Dim objChClass As New Charge
        Dim objChargesResponse As PFDataResponse
        Dim objTNTUDFList As New List(Of UserDefinedFields)
        Dim objTNTUDFResponse As PFDataResponse
        Dim objTNTUDFClass As New Tenants

        'get properties, owners, charge types
        objPOCResponse = objPOClass.GetPropertiesRentChargeTypesOwnersForProperties(RestURL, APIToken, PropertyIDs, True)
        'get tenants/addresses
        objTNTCResponse = GetTenantsForProperties(RestURL, APIToken, PropertyIDs, BalanceThreshold, True)
        ' The same tenant JSON is read twice: here into typed objects for the lease, charge and
        ' field value calls, and again as a JArray further down for the joins.
        Dim objTenants As List(Of Tenants) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Tenants))(objTNTCResponse.ReturnDataAsJSON)
        'get leases for tenants
        objLCResponse = objLClass.GetLeasesForTenants(RestURL, APIToken, objTenants, True)
        'get charges for tenants
        objChargesResponse = objChClass.GetChargesForTenants(RestURL, APIToken, objTenants, AsOfDate, Charge.ChargeAllocationStatus.NotFullyAllocated)
        'define user defined field list
        objTNTUDFList.Add(New UserDefinedFields With {.UserDefinedFieldID = TenantUDFIDDelinquencyStatus})
        ' The order of this list does not matter, because each join below picks its values by
        ' UserDefinedFieldID rather than by position.
        objTNTUDFList.Add(New UserDefinedFields With {.UserDefinedFieldID = TenantUDFIDPaymentAgreementDate})
        objTNTUDFList.Add(New UserDefinedFields With {.UserDefinedFieldID = TenantUDFIDPaymentAgreementAmount})
        objTNTUDFList.Add(New UserDefinedFields With {.UserDefinedFieldID = TenantUDFIDNoticeDispatchedDate})
        objTNTUDFList.Add(New UserDefinedFields With {.UserDefinedFieldID = TenantUDFIDNoticeDeliveredDate})
        objTNTUDFList.Add(New UserDefinedFields With {.UserDefinedFieldID = TenantUDFIDNoticeSentToAttorneyDate})

        'get user defined fields for tenants
        objTNTUDFResponse = objTNTUDFClass.GetUserDefinedValues(RestURL, APIToken, objTenants, objTNTUDFList)

        Dim objPROs As JArray
        Dim objTenantsWB As JArray
        Dim objLeases As JArray
        ' objCharges stays Nothing when no charges come back, which the rent balance step tests
        ' for. objTNTUDFs starts as an empty array so the outer joins simply find no match when no
        ' field values are returned.
        Dim objCharges As JArray = Nothing
        Dim objTNTUDFs As JArray = New JArray
        'make sure we got at least properties, tenants, and leases
        If Not String.IsNullOrEmpty(objPOCResponse.ReturnDataAsJSON) Then
            objPROs = JArray.Parse(objPOCResponse.ReturnDataAsJSON)
        Else
            Return objTenantRentBalance
        End If
        If Not String.IsNullOrEmpty(objTNTCResponse.ReturnDataAsJSON) Then
            objTenantsWB = JArray.Parse(objTNTCResponse.ReturnDataAsJSON)
        Else
            Return objTenantRentBalance
        End If
        If Not String.IsNullOrEmpty(objLCResponse.ReturnDataAsJSON) Then
            objLeases = JArray.Parse(objLCResponse.ReturnDataAsJSON)
        Else
            Return objTenantRentBalance
        End If
        If Not String.IsNullOrEmpty(objChargesResponse.ReturnDataAsJSON) Then
            objCharges = JArray.Parse(objChargesResponse.ReturnDataAsJSON)
        End If
        If Not String.IsNullOrEmpty(objTNTUDFResponse.ReturnDataAsJSON) Then
            objTNTUDFs = JArray.Parse(objTNTUDFResponse.ReturnDataAsJSON)
        End If

        Dim objTenant As JObject
        Dim rowAddress As Newtonsoft.Json.Linq.JToken
        Dim LeaseCharges As JArray
        ' The query inner-joins each tenant to its property and to leases matching both TenantID
        ' and PropertyID, so a tenant with no such property or lease is left out, and a tenant
        ' with two matching leases yields two rows. Each Group Join with DefaultIfEmpty is a left
        ' outer join on one field ID, keyed by the tenant's ID against the value's ParentID,
        ' giving Nothing when the tenant has no value. Two values for the same field on one tenant
        ' would multiply that tenant's rows.
        Dim row As DataRow
        'get properties, leases and user defined values for tenants
        For Each jr In (From tn In objTenantsWB
                        Join pr In objPROs On tn("PropertyID") Equals pr("PropertyID")
                        Join ls In objLeases On tn("TenantID") Equals ls("TenantID") And tn("PropertyID") Equals ls("PropertyID")
                        Group Join DelinquencyStatus In (From udSub In objTNTUDFs Where CInt(udSub("UserDefinedFieldID")) = TenantUDFIDDelinquencyStatus Select udSub) On tn("TenantID") Equals DelinquencyStatus("ParentID") Into DelStat = Group
                        From DS In DelStat.DefaultIfEmpty()
                        Group Join PaymentAgreementAmount In (From udSub In objTNTUDFs Where CInt(udSub("UserDefinedFieldID")) = TenantUDFIDPaymentAgreementAmount Select udSub) On tn("TenantID") Equals PaymentAgreementAmount("ParentID") Into PAAmt = Group
                        From PAA In PAAmt.DefaultIfEmpty()
                        Group Join PaymentAgreementDate In (From udSub In objTNTUDFs Where CInt(udSub("UserDefinedFieldID")) = TenantUDFIDPaymentAgreementDate Select udSub) On tn("TenantID") Equals PaymentAgreementDate("ParentID") Into PADate = Group
                        From PAD In PADate.DefaultIfEmpty()
                        Group Join DispatchedDate In (From udSub In objTNTUDFs Where CInt(udSub("UserDefinedFieldID")) = TenantUDFIDNoticeDispatchedDate Select udSub) On tn("TenantID") Equals DispatchedDate("ParentID") Into DispDate = Group
                        From DSPD In DispDate.DefaultIfEmpty()
                        Group Join DeliveredDate In (From udSub In objTNTUDFs Where CInt(udSub("UserDefinedFieldID")) = TenantUDFIDNoticeDeliveredDate Select udSub) On tn("TenantID") Equals DeliveredDate("ParentID") Into DelDate = Group
                        From DELD In DelDate.DefaultIfEmpty()
                        Group Join AttorneyDate In (From udSub In objTNTUDFs Where CInt(udSub("UserDefinedFieldID")) = TenantUDFIDNoticeSentToAttorneyDate Select udSub) On tn("TenantID") Equals AttorneyDate("ParentID") Into AttDate = Group
                        From ATTD In AttDate.DefaultIfEmpty()
                        Select tn, pr, ls, DS, PAA, PAD, DSPD, DELD, ATTD)
            Dim objProperty As JObject
            Dim objLease As JObject
            Dim DelinquencyStatus As JToken
            Dim PaymentAgreementAmount As JToken
            Dim PaymentAgreementDate As JToken
            Dim DispatchedDate As JToken
            Dim DeliveredDate As JToken
            Dim AttorneyDate As JToken
            row = objTenantRentBalance.NewRow
            objTenant = CType(jr.tn, JObject)
            objProperty = CType(jr.pr, JObject)
            objLease = CType(jr.ls, JObject)
            ' Nothing here means the tenant has no stored value for that field, and the column is
            ' then left as DBNull.
            If Not IsNothing(jr.DS) Then DelinquencyStatus = jr.DS Else DelinquencyStatus = Nothing
            If Not IsNothing(jr.PAA) Then PaymentAgreementAmount = jr.PAA Else PaymentAgreementAmount = Nothing
            If Not IsNothing(jr.PAD) Then PaymentAgreementDate = jr.PAD Else PaymentAgreementDate = Nothing
            If Not IsNothing(jr.DSPD) Then DispatchedDate = jr.DSPD Else DispatchedDate = Nothing
            If Not IsNothing(jr.DELD) Then DeliveredDate = jr.DELD Else DeliveredDate = Nothing
            If Not IsNothing(jr.ATTD) Then AttorneyDate = jr.ATTD Else AttorneyDate = Nothing
            ' The property's RentChargeTypeItems list which charge types count as rent. Charges of
            ' other types add to TotalBalance but not to RentBalance.
            LeaseCharges = CType(objProperty("RentChargeTypeItems"), JArray)
            Dim RentBalance As Decimal = 0
            If Not IsNothing(LeaseCharges) And Not IsNothing(objCharges) Then
                'get charges
                Dim LeasesForCharges = LeaseCharges.Join(objCharges, Function(rc) rc("ChargeTypeID"), Function(ch) ch("ChargeTypeID"), Function(rc, ch) New With {Key .rc = rc, Key .ch = ch})
                'total balance for charges
                RentBalance = LeasesForCharges.Where(Function(chg) CInt(chg.ch("TenantID")) = CInt(objTenant("TenantID"))).Sum(Function(chg) Convert.ToDecimal(chg.ch("Amount")) - Convert.ToDecimal(chg.ch("AmountAllocated")))
                row.Item("RentBalance") = RentBalance
            Else
                ' With no rent charge types or no charges, the rent balance is 0, and RentBalance
                ' stays 0 for the filter test that follows.
                row.Item("RentBalance") = 0
            End If
            ' A row is skipped only when filtering by rent and the rent balance is below the
            ' threshold. For a threshold of 50, a rent balance of 40 is dropped and 50 is kept.
            ' With any other filter type every joined row is kept here.
            If Not (BalanceFilter = BalanceFilterType.Rent And RentBalance < BalanceThreshold) Then
                If Not IsNothing(DelinquencyStatus) AndAlso Not IsNothing(DelinquencyStatus("Value")) Then
                    'add delinquency status
                    row.Item("DelinquencyStatus") = DelinquencyStatus("Value")
                End If
                ' Both a missing "Value" property and an explicit JSON null leave the column as
                ' DBNull, rather than storing a null token in a typed column.
                If Not IsNothing(PaymentAgreementAmount) AndAlso Not IsNothing(PaymentAgreementAmount("Value")) AndAlso PaymentAgreementAmount("Value").Type <> JTokenType.Null Then
                    'add payment agreement amount
                    row.Item("PaymentAgreementAmount") = PaymentAgreementAmount("Value")
                End If
                If Not IsNothing(PaymentAgreementDate) AndAlso Not IsNothing(PaymentAgreementDate("Value")) AndAlso PaymentAgreementDate("Value").Type <> JTokenType.Null Then
                    'add payment agreement date
                    row.Item("PaymentAgreementDate") = PaymentAgreementDate("Value")
                End If
                If Not IsNothing(DispatchedDate) AndAlso Not IsNothing(DispatchedDate("Value")) AndAlso DispatchedDate("Value").Type <> JTokenType.Null Then
                    'add dispatched date
                    row.Item("DispatchedDate") = DispatchedDate("Value")
                End If
                If Not IsNothing(DeliveredDate) AndAlso Not IsNothing(DeliveredDate("Value")) AndAlso DeliveredDate("Value").Type <> JTokenType.Null Then
                    'add delivered date
                    row.Item("DeliveredDate") = DeliveredDate("Value")
                End If
                If Not IsNothing(AttorneyDate) AndAlso Not IsNothing(AttorneyDate("Value")) AndAlso AttorneyDate("Value").Type <> JTokenType.Null Then
                    'add sent to attorney date
                    row.Item("SentToAttorneyDate") = AttorneyDate("Value")
                End If
                row.Item("TenantID") = objTenant("TenantID")
                row.Item("FirstName") = objTenant("FirstName")
                row.Item("LastName") = objTenant("LastName")
                ' Resident is formatted as "LastName, FirstName". For example, Smith and Ann give
                ' "Smith, Ann".
                row.Item("Resident") = objTenant("LastName").ToString & ", " & objTenant("FirstName").ToString
                ' TotalBalance is the tenant's own Balance from the service, covering all charge
                ' types, while RentBalance only covers rent charge types that are still
                ' unallocated.
                row.Item("TotalBalance") = objTenant("Balance")
                row.Item("PropertyID") = objTenant("PropertyID")

                'get tenant addresses
                rowAddress = objTenant("Addresses").FirstOrDefault(Function(adr) CInt(adr("AddressTypeID")) = AddressTypeID)
                ' rowAddress is the first of the tenant's addresses whose AddressTypeID matches
                ' the argument. When none matches, the four address columns get empty strings
                ' instead of DBNull.
                If Not IsNothing(rowAddress) Then
                    row.Item("Street") = rowAddress("Street")
                    row.Item("City") = rowAddress("City")
                    row.Item("State") = rowAddress("State")
                    row.Item("ZIP") = rowAddress("PostalCode")
                Else
                    row.Item("Street") = String.Empty
                    row.Item("City") = String.Empty
                    row.Item("State") = String.Empty
                    row.Item("ZIP") = String.Empty
                End If
                'attach properties
                If Not IsNothing(objProperty) Then
                    ' The owner's ID and name come from the property's primary owner, with the
                    ' name read from the nested PrimaryOwner object.
                    row.Item("Property") = objProperty("ShortName")
                    row.Item("OwnerID") = objProperty("PrimaryOwnerID")
                    row.Item("Owner") = objProperty.Item("PrimaryOwner")("Name")
                Else
                    row("Property") = String.Empty
                    row("OwnerID") = String.Empty
                    row("Owner") = String.Empty
                End If
                'attach units
                If Not IsNothing(objLease) Then
                    row.Item("UnitID") = objLease("UnitID")
                    ' The unit name is read from the lease's nested Unit object, and UnitID from
                    ' the lease itself.
                    row.Item("Unit") = objLease.Item("Unit")("Name")
                Else
                    row.Item("UnitID") = -1
                    row.Item("Unit") = String.Empty
                End If

                'add row
                objTenantRentBalance.Rows.Add(row)
            End If
        Next
        ' The DataView sorts the rows and ToTable returns a new sorted table. Owner, Property and
        ' Unit are string columns, so they compare as text, and for example "10" sorts before "2".
        Dim dvSort As DataView
        dvSort = New DataView(objTenantRentBalance)
        dvSort.Sort = "Owner, Property, Unit"
        Return dvSort.ToTable()
    End Function

End Class
