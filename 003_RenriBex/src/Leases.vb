' Models a lease record and wraps the lease reads and writes of a REST API, plus one direct MySQL
' query for expired and month-to-month agreements. Most read methods build a filter URL or a
' search body, call RentManagerAPIHelper, and pass the raw result to
' PFDataResponse.ProcessRMAPIError. When ReturnCode is 0 and data came back, they parse the JSON
' with Json.NET into a DataTable whose columns are declared in advance, so the table shape is
' stable even when no rows arrive. The write methods serialize either this instance (EditLease,
' AddLease) or a new LeaseRenew (RenewLease) and post it; no other method reads the instance's own
' fields. The nested classes are plain data shapes, with GetLeasesParameters driving the typed
' GetLeases overload.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Doubles as a serializable data object, because EditLease and AddLease post JSON built from the
''' whole current instance, and as a holder of stateless query methods that read none of its fields.
''' </summary>
Public Class Leases
    Private _LeaseID As Integer
    Private _PropertyID As Integer
    Private _TenantID As Integer
    Private _UnitID As Integer
    Private _MoveInDate As Date
    Private _MoveOutDate As Date
    Private _ExpectedMoveOutDate As Date
    Private _CreateDate As Date
    ''' <summary>
    ''' Created empty in the constructor, so on a new instance this is never Nothing unless a caller
    ''' assigns Nothing.
    ''' </summary>
    Private _LeaseRenewals As List(Of LeaseRenew)
    Private _ActiveLeaseRenewal As LeaseRenew
    Private _Tenant As Tenants
    Private _Unit As Units
    Private _PropertyUnit As String
    Private _Property As Properties

    Public Sub New()

        ' Starting with an empty list lets callers add renewals without a null check, and makes
        ' AddLease and EditLease serialize an empty array instead of null when no renewals were
        ' set.
        Me.LeaseRenewals = New List(Of LeaseRenew)

    End Sub

    Public Property LeaseID() As Integer
        Get
            Return _LeaseID
        End Get
        Set(ByVal value As Integer)
            _LeaseID = value
        End Set
    End Property

    Public Property PropertyID() As Integer
        Get
            Return _PropertyID
        End Get
        Set(ByVal value As Integer)
            _PropertyID = value
        End Set
    End Property

    Public Property TenantID() As Integer
        Get
            Return _TenantID
        End Get
        Set(ByVal value As Integer)
            _TenantID = value
        End Set
    End Property

    Public Property UnitID() As Integer
        Get
            Return _UnitID
        End Get
        Set(ByVal value As Integer)
            _UnitID = value
        End Set
    End Property

    Public Property MoveInDate() As Date
        Get
            Return _MoveInDate
        End Get
        Set(ByVal value As Date)
            _MoveInDate = value
        End Set
    End Property

    Public Property MoveOutDate() As Date
        Get
            Return _MoveOutDate
        End Get
        Set(ByVal value As Date)
            _MoveOutDate = value
        End Set
    End Property

    Public Property ExpectedMoveOutDate() As Date
        Get
            Return _ExpectedMoveOutDate
        End Get
        Set(ByVal value As Date)
            _ExpectedMoveOutDate = value
        End Set
    End Property

    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            _CreateDate = value
        End Set
    End Property

    ''' <summary>
    ''' This is a complex type (LeaseRenew).  The API doesn't normally return a list of lease renewals so I 
    ''' have to get all the leases (along with their signed renewals) from the lease renewal level instead
    ''' of the traditional tenant level which would normally hold this data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LeaseRenewals() As List(Of LeaseRenew)
        Get
            Return _LeaseRenewals
        End Get
        Set(ByVal value As List(Of LeaseRenew))
            _LeaseRenewals = value
        End Set
    End Property

    ''' <summary>
    ''' This is a complex type (LeaseRenew).  The API doesn't normally return a list of lease renewals so I 
    ''' have to get all the leases (along with their signed renewals) from the lease renewal level instead
    ''' of the traditional tenant level which would normally hold this data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ActiveLeaseRenewal() As LeaseRenew
        Get
            Return _ActiveLeaseRenewal
        End Get
        Set(ByVal value As LeaseRenew)
            _ActiveLeaseRenewal = value
        End Set
    End Property

    Public Property Tenant() As Tenants
        Get
            Return _Tenant
        End Get
        Set(ByVal value As Tenants)
            _Tenant = value
        End Set
    End Property

    Public Property Unit() As Units
        Get
            Return _Unit
        End Get
        Set(ByVal value As Units)
            _Unit = value
        End Set
    End Property

    ''' <summary>
    ''' A plain string with no link to Property or Unit; nothing in this class fills it or keeps it
    ''' in step with them.
    ''' </summary>
    Public Property PropertyUnit() As String
        Get
            Return _PropertyUnit
        End Get
        Set(ByVal value As String)
            _PropertyUnit = value
        End Set
    End Property

    Public Property [Property]() As Properties
        Get
            Return _Property
        End Get
        Set(ByVal value As Properties)
            _Property = value
        End Set
    End Property


    ''' <summary>
    ''' Makes one GET, keeps the PFDataResponse so the caller can check ReturnCode, and attaches the
    ''' parsed leases as ReturnDataAsDataTable; this instance's fields are not read or changed.
    ''' </summary>
    Public Function GetCurrentLeasesForTenant(ByVal RestUrl As String, _
            ByVal APIToken As String, _
            ByVal TenantID As Integer) As PFDataResponse

        ' This function will return a list of leases that are not expired or notified moved out
        Dim APIHelper As New RentManagerAPIHelper
        Dim FilterValue As String
        Dim LeaseTable As New DataTable
        Dim Unit As JObject
        Dim Prop As JObject
        Dim LeaseObject As JToken
        Dim LeaseRow As DataRow
        Dim MoveInDate As Date
        Dim RawResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        ' Builds today's date from Year, Month and Day with no zero padding, joined by %2F, the
        ' URL-encoded slash, so the value reaches the API as year/month/day and is not split as a
        ' path segment. The two filters are joined by a semicolon.
        FilterValue = "/Leases?embeds=Property,Unit&filters=TenantID,eq," & TenantID _
            & ";MoveOutDate,gen," & Year(Today) & "%2F" & Month(Today) & "%2F" & Day(Today)

        RawResponse = APIHelper.GetRentManagerData(RestUrl, APIToken, FilterValue)
        ' The ReturnCode tested below is read only after this call, so this call must stay ahead
        ' of the parse step.
        PFResponse.ProcessRMAPIError(RawResponse, False)

        ' Columns are added whether or not the call worked, so a failed or empty call still yields
        ' a table with this schema and zero rows.
        LeaseTable.Columns.Add("LeaseID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("MoveInDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("UnitID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("PropertyShortName", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("UnitName", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("LeaseFullName", System.Type.GetType("System.String"))

        ' Both a zero ReturnCode and non-empty ReturnData are needed before parsing; JArray.Parse
        ' requires the body to be a JSON array.
        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RawResponse.ReturnData) Then
            Dim LeasesArray As JArray = JArray.Parse(RawResponse.ReturnData)

            For Each LeaseObject In LeasesArray
                LeaseRow = LeaseTable.NewRow
                ' Converts the JSON token to a Date once, so the row cell and the display label
                ' below use the same value.
                MoveInDate = CType(LeaseObject("MoveInDate"), Date)
                LeaseRow("LeaseID") = LeaseObject("LeaseID")
                ' The short date string is put into a DateTime column, so the DataTable converts
                ' it back using the current culture.
                LeaseRow("MoveInDate") = MoveInDate.ToShortDateString
                Prop = LeaseObject("Property")
                LeaseRow("PropertyID") = Prop("PropertyID")
                LeaseRow("PropertyShortName") = Prop("ShortName")
                Unit = LeaseObject("Unit")
                LeaseRow("UnitID") = Unit("UnitID")
                LeaseRow("UnitName") = Unit("Name")
                ' The display label joins property short name, unit name and move-in date, for
                ' example ShortName "Oak", unit "12" and a move-in date give "Oak 12 - <short
                ' date>". Both the Property and Unit embeds requested in the URL must be present,
                ' or Prop and Unit are Nothing here.
                LeaseRow("LeaseFullName") = Prop("ShortName").ToString & " " & Unit("Name").ToString & " - " _
                    & MoveInDate.ToShortDateString
                LeaseTable.Rows.Add(LeaseRow)
            Next
        End If
        ' Always set, so a failed call still hands back an empty but fully shaped table.
        PFResponse.ReturnDataAsDataTable = LeaseTable

        Return PFResponse

    End Function


    ''' <summary>
    ''' Returns a datatable of leases that are expired or mtm.  Used as the basis for lease renewals and mtms.
    ''' This is far more efficient than trying to do this through the API (which pulls in ALL leases).
    ''' </summary>
    ''' <param name="ConnectionString">Database connection string for dataaccesshelper.</param>
    ''' <returns>Datatable with list of renewals.</returns>
    ''' <remarks></remarks>
    Public Function GetExpiredLeasesAndMTM(ByVal ConnectionString As String, ByVal AsOfDate As Date) As DataTable
        ' The query runs directly against the database through MySQLHelper, so AsOfDate is the
        ' only input and no API call is made.
        Dim SQLQuery As String
        Dim LeaseTable As DataTable
        ' Rows come back as one row per lease with no open move-out date, whose property is active
        ' and whose PropertyType is not 8, joined to at least one LeaseRenewals row because that
        ' join is INNER.
        Dim Dal As New MySQLHelper

        ' AgreementType is 'MTM' when the renewal with the latest StartDate for the lease has a
        ' NULL EndDate, otherwise 'Lease'. LeaseEndDate re-reads that same latest renewal's
        ' EndDate. MTMRenewalDate and DelinquencyStatus come from UserDefinedValues keyed by the
        ' tenant account, and DelinquencyStatus falls back to an empty string. Balance sums Amount
        ' minus AmountAllocated over every charge on the account. Recurring charges active on
        ' AsOfDate are split by ChargeTypeID into RentCharges (2 and 60), MTMCharges (54) and
        ' OtherCharges (all other types), so each charge lands in exactly one column. The unit
        ' join is LEFT OUTER, so a lease without a unit still appears, with NULL UnitID and Unit.
        SQLQuery = "SELECT if((SELECT LR2.EndDate FROM LeaseRenewals LR2 WHERE LR2.StartDate = MAX(LR.StartDate) AND LR2.ParentLeaseID = L.LeaseID) Is NULL, 'MTM', 'Lease') as AgreementType, " _
            & "L.LeaseID, E.EntityID AS PropertyID, S.SubEntityID AS UnitID, A.AccountID as TenantID, E.ShortName as Property, S.Name as Unit, " _
            & "A.Name as Name, Date(L.MoveInDate) AS MoveInDate, Max(LR.StartDate) AS LeaseStartDate, " _
            & " (SELECT LR2.EndDate From LeaseRenewals LR2 Where LR2.StartDate = MAX(LR.StartDate) And LR2.ParentLeaseID = L.LeaseID) AS LeaseEndDate, " _
            & "Cast((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.UserDefinedFieldID = 85 " _
            & "And UDV.EntityKeyID = A.AccountID) as Date) As MTMRenewalDate, " _
            & "(SELECT sum(C.Amount - C.AmountAllocated) From Charges C Where C.AccountID = A.AccountID) as Balance, " _
            & "COALESCE((SELECT UDV.UDFValue From UserDefinedValues UDV Where UDV.EntityKeyID = A.AccountID " _
            & "And UDV.UserDefinedFieldID = 98), '') AS DelinquencyStatus, " _
            & "(SELECT MR.Amount From MarketRent MR Where MR.UnitID = s.SubEntityID " _
            & "And (MR.FromDate Is NULL Or MR.FromDate <= '" & AsOfDate.ToString("yyyy-MM-dd") & "') " _
            & "And (MR.ToDate Is NULL Or MR.ToDate >= '" & AsOfDate.ToString("yyyy-MM-dd") & "')) AS MarketRent, " _
            & "(SELECT SUM(RC.Amount) From RecurringCharges RC Where RC.ChargeTypeID In (2,60) " _
            & "And (RC.FromDate Is NULL Or RC.FromDate <= '" & AsOfDate.ToString("yyyy-MM-dd") & "') " _
            & "And (RC.ToDate Is NULL Or RC.ToDate >= '" & AsOfDate.ToString("yyyy-MM-dd") & "') And  RC.EntityTypeID = 1 And " _
            & " RC.EntityKeyID = A.AccountID) AS RentCharges, " _
            & "(SELECT SUM(RC.Amount) From RecurringCharges RC Where RC.ChargeTypeID = 54 " _
            & "And (RC.FromDate Is NULL Or RC.FromDate <= '" & AsOfDate.ToString("yyyy-MM-dd") & "') " _
            & "And (RC.ToDate Is NULL Or RC.ToDate >= '" & AsOfDate.ToString("yyyy-MM-dd") & "') And  RC.EntityTypeID = 1 And " _
            & " RC.EntityKeyID = A.AccountID) AS MTMCharges, " _
            & "(SELECT SUM(RC.Amount) From RecurringCharges RC Where RC.ChargeTypeID Not In (2,54,60) " _
            & "And (RC.FromDate Is NULL Or RC.FromDate <= '" & AsOfDate.ToString("yyyy-MM-dd") & "') " _
            & "And (RC.ToDate Is NULL Or RC.ToDate >= '" & AsOfDate.ToString("yyyy-MM-dd") & "') And  RC.EntityTypeID = 1 And " _
            & " RC.EntityKeyID = A.AccountID) AS OtherCharges " _
            & "From Leases L INNER Join Accounts A ON L.CustomerID = A.AccountID INNER Join Entities E ON L.PropertyID = E.EntityID " _
            & "INNER Join Properties P ON E.EntityID = P.PropertyID INNER Join LeaseRenewals LR ON L.LeaseID = LR.ParentLeaseID Left OUTER JOIN " _
            & "SubEntities S ON L.UnitID = S.SubEntityID " _
            & "WHERE L.MoveOutDate Is NULL And P.PropertyType <> 8 And E.IsActive = 1 " _
            & "GROUP BY L.LeaseID, E.EntityID, s.SubEntityID, A.AccountID, E.ShortName, s.Name, " _
            & "A.Name, L.MoveInDate " _
            & "HAVING(LeaseEndDate <= '" & AsOfDate.ToString("yyyy-MM-dd") & "') " _
            & "Or (LeaseEndDate Is NULL And (MTMRenewalDate Is NULL Or Length(MTMRenewalDate) <= 0 Or DATE(MTMRenewalDate) <= '" & AsOfDate.ToString("yyyy-MM-dd") & "')) " _
            & "ORDER BY 1, 11, 12"

        ' HAVING keeps a lease when its latest end date is on or before AsOfDate, or when it has
        ' no end date and its MTMRenewalDate is missing, empty, or on or before AsOfDate. ORDER BY
        ' uses column positions, 1, 11 and 12, which are AgreementType, LeaseEndDate and
        ' MTMRenewalDate. Adding or moving select columns above position 12 changes the sort
        ' without any error.
        LeaseTable = Dal.GetDataTable(ConnectionString, SQLQuery)

        Return LeaseTable

    End Function


    ''' <summary>
    ''' Renews this lease for a new tenancy period.  If enddate or leaseterm are passed then a fixed term lease is renewed.  
    ''' Otherwise its month-to-month... leave enddate off if not providing the leaseterm.
    ''' </summary>
    ''' <param name="RestURL">Base rest URL</param>
    ''' <param name="APIToken">User Name/Password Token</param>
    ''' <param name="LeaseID">The lease being renewed</param>
    ''' <param name="UnitID">Unit ID for the new lease renewal</param>
    ''' <param name="StartDate">New renewal start date</param>
    ''' <param name="LeaseTermID">New lease term ID (from GetFixedLeaseTerms)</param>
    ''' <param name="SignDate">New renewal sign date</param>
    ''' <param name="EndDate">New renewal end date</param>
    ''' <returns>PFDataResponse object with response.ReturnCode of 0 for success.</returns>
    ''' <remarks></remarks>
    Public Function RenewLease(ByVal RestURL As String, _
            ByVal APIToken As String, _
            ByVal LeaseID As Integer, _
            ByVal UnitID As Integer, _
            ByVal StartDate As Date, _
            Optional ByVal LeaseTermID As Integer = 0, _
            Optional ByVal SignDate As Date = #12:00:00 AM#, _
            Optional ByVal EndDate As Date = #12:00:00 AM#) As PFDataResponse

        ' This instance is not used; the renewal is built from the parameters and posted under the
        ' given LeaseID.
        Dim APIHelper As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim FilterValue As String
        Dim JSONData As String
        Dim LeaseResponse As RMAPIResponse

        ' The optional SignDate and EndDate default to #12:00:00 AM#, which in Visual Basic equals
        ' Date.MinValue, and LeaseTermID defaults to 0.
        Dim LeaseRenew As New LeaseRenew With {.LeaseRenewalID = -1, .ParentLeaseID = LeaseID,
            .UnitID = UnitID, .StartDate = StartDate}

        If Not IsNothing(LeaseTermID) Then LeaseRenew.LeaseTermID = LeaseTermID
        If Not IsNothing(SignDate) Then LeaseRenew.SignDate = SignDate
        If Not IsNothing(EndDate) Then LeaseRenew.EndDate = EndDate

        ' The lease ID goes in the path, so the renewal is attached to that lease whatever
        ' ParentLeaseID holds, although both come from the same parameter here.
        FilterValue = "/Leases/" & LeaseID.ToString & "/LeaseRenew"
        ' Every public property of LeaseRenew is serialized, including any that kept their
        ' defaults.
        JSONData = JsonConvert.SerializeObject(LeaseRenew)

        LeaseResponse = APIHelper.PostRentManagerData(RestURL, APIToken, FilterValue, JSONData)
        ' No response body is parsed; success or failure is reported only through the returned
        ' PFDataResponse.
        PFResponse.ProcessRMAPIError(LeaseResponse, False)

        Return PFResponse

    End Function


    ''' <summary>
    ''' Returns all leases, sorted by property, unit and tenant name.
    ''' </summary>
    ''' <param name="RestURL">Base rest URL</param>
    ''' <param name="APIToken">User Name/Password Token</param>
    ''' <param name="ActiveOnly">Defaulted to True, passing False will pull all leases.</param>
    ''' <returns>Datatable of leases.</returns>
    ''' <remarks></remarks>
    Public Function GetLeases(ByVal RestURL As String, _
            ByVal APIToken As String, _
            Optional ByVal ActiveOnly As Boolean = True) As DataTable

        ' Returns only a DataTable, so the PFDataResponse built here is never handed to the
        ' caller. On a nonzero ReturnCode or empty data, the caller gets the shaped table with no
        ' rows.
        Dim APIHelper As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim FilterValue As String
        Dim LeaseResponse As RMAPIResponse
        Dim LeaseTable As New DataTable
        Dim Lease As JObject
        Dim Property1 As JObject
        Dim Unit As JObject
        Dim Tenant As JObject
        Dim NewRow As DataRow

        ' With ActiveOnly, today's date is formatted as yyyy/M/d with the invariant culture, so
        ' the separators are slashes whatever the machine culture is. Without it, the move-out
        ' filter is omitted entirely. The fields list asks only for the values copied below.
        FilterValue = "/Leases?embeds=Property,Tenant,Unit" & (If(ActiveOnly, "&filters=MoveOutDate,gen," & Date.Today.ToString("yyyy/M/d", Globalization.CultureInfo.InvariantCulture), String.Empty)) & "&fields=TenantID,PropertyID,UnitID,Tenant.FirstName,Tenant.LastName,Property.ShortName,Unit.Name,LeaseID"

        LeaseResponse = APIHelper.GetRentManagerData(RestURL, APIToken, FilterValue)
        PFResponse.ProcessRMAPIError(LeaseResponse, False)

        LeaseTable.Columns.Add("TenantID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("FirstName", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("LastName", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("FullName", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("UnitID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("ShortName", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("Name", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("FullLease", System.Type.GetType("System.String"))
        LeaseTable.Columns.Add("LeaseID", System.Type.GetType("System.Int32"))

        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(LeaseResponse.ReturnData) Then
            Dim LeasesArray As JArray = JArray.Parse(LeaseResponse.ReturnData)

            ' Each element must carry the Property, Unit and Tenant embeds requested above; the
            ' nested objects are read without a null check.
            For Each Lease In LeasesArray
                NewRow = LeaseTable.NewRow
                NewRow.Item("PropertyID") = Lease.Item("PropertyID")
                NewRow.Item("UnitID") = Lease.Item("UnitID")
                NewRow.Item("TenantID") = Lease.Item("TenantID")
                NewRow.Item("LeaseID") = Lease.Item("LeaseID")
                Property1 = Lease.Item("Property")
                NewRow.Item("ShortName") = Property1.Item("ShortName")
                Unit = Lease.Item("Unit")
                NewRow.Item("Name") = Unit.Item("Name")
                Tenant = Lease.Item("Tenant")
                NewRow.Item("FirstName") = Tenant.Item("FirstName")
                NewRow.Item("LastName") = Tenant.Item("LastName")
                ' FullName is "Last, First", matching the tenant part of FullLease.
                NewRow.Item("FullName") = Tenant.Item("LastName").ToString & ", " & Tenant.Item("FirstName").ToString
                ' FullLease reads "ShortName UnitName (Last, First)", and it is the only sort key
                ' below.
                NewRow.Item("FullLease") = Property1.Item("ShortName").ToString & " " & Unit.Item("Name").ToString & " (" _
                    & Tenant.Item("LastName").ToString & ", " & Tenant.Item("FirstName").ToString & ")"
                LeaseTable.Rows.Add(NewRow)
            Next
        End If

        ' Sorting on the FullLease string gives property, then unit, then tenant order only as
        ' text, so unit "10" sorts before unit "2". ToTable copies the rows in view order into a
        ' new table.
        Dim dv As DataView = New DataView(LeaseTable) With {
            .Sort = "FullLease"
        }
        LeaseTable = dv.ToTable

        Return LeaseTable

    End Function


    ''' <summary>
    ''' A flat shape that combines lease fields with tenant names and a renewal sign date. Nothing
    ''' in this class fills or reads it.
    ''' </summary>
    Public Class LeasesFlattenedModel

        Public Property LeaseID() As Integer


        Public Property PropertyID() As Integer


        Public Property TenantID() As Integer


        Public Property UnitID() As Integer


        Public Property MoveInDate() As Date


        Public Property MoveOutDate() As Date


        Public Property ExpectedMoveOutDate() As Date


        Public Property CreateDate() As Date


        Public Property TenantFirstName() As String


        Public Property TenantLastName() As String


        Public Property LeaseRenewalSignDate() As Date


    End Class

    ''' <summary>
    ''' Holds only the values used for a move-in lease: a unit, a move-in date and its renewals.
    ''' </summary>
    Public Class MoveInLeaseModel
        Public Property UnitID As Integer
        Public Property MoveInDate As Date
        ''' <summary>
        ''' Initialized inline, so new instances start with an empty list rather than Nothing.
        ''' </summary>
        Public Property LeaseRenewals As New List(Of LeaseRenew)
    End Class

    ''' <summary>
    ''' Input for the typed GetLeases overload. A list that is Nothing or empty, a date left at
    ''' Date.MinValue, or a null UnitTypeIsOtherRentalItem each means that filter is left out of the
    ''' search. The four Include flags each add both an embed and its field group.
    ''' </summary>
    Public Class GetLeasesParameters
        Public Property PropertyIDs As List(Of Integer)
        Public Property LeaseIDs As List(Of Integer)
        Public Property TenantIDs As List(Of Integer)
        ''' <summary>
        ''' Date.MinValue is the "not set" marker, because the overload compares these dates to
        ''' Nothing, which for a Date is Date.MinValue.
        ''' </summary>
        Public Property FromCreateDate As Date = Date.MinValue
        Public Property ToCreateDate As Date = Date.MinValue
        Public Property FromLeaseRenewalSignDate As Date = Date.MinValue
        Public Property ToLeaseRenewalSignDate As Date = Date.MinValue
        Public Property IncludeTenantInfo As Boolean
        Public Property IncludePropertyInfo As Boolean
        Public Property IncludeUnitInfo As Boolean
        Public Property IncludeLeaseRenewals As Boolean
        ''' <summary>
        ''' Nullable so that three states exist: Nothing adds no filter, while True or False filters
        ''' on that value.
        ''' </summary>
        Public Property UnitTypeIsOtherRentalItem As Boolean?
        Public Property TenantStatuses As List(Of String)
    End Class

    ''' <summary>
    ''' Posts one search request and returns the typed PFDataResponse(Of Leases) straight from the
    ''' helper. Each filter fragment is built independently and ends in a semicolon, so any mix of
    ''' filters can be concatenated below.
    ''' </summary>
    Public Function GetLeases(ByVal RestURL As String, _
                  ByVal APIToken As String,
                  ByVal Filter As GetLeasesParameters) As PFDataResponse(Of Leases)

        Dim PropertyIDFilter As String = String.Empty
        ' For example, PropertyIDs {3, 7} gives "PropertyID,in,(3,7);".
        If Filter.PropertyIDs IsNot Nothing AndAlso Filter.PropertyIDs.Count > 0 Then PropertyIDFilter = "PropertyID,in,(" & String.Join(",", Filter.PropertyIDs.Select(Function(x) x.ToString).ToArray) & ");"
        Dim TenantIDFilter As String = String.Empty
        If Filter.TenantIDs IsNot Nothing AndAlso Filter.TenantIDs.Count > 0 Then TenantIDFilter = "TenantID,in,(" & String.Join(",", Filter.TenantIDs.Select(Function(x) x.ToString).ToArray) & ");"
        Dim LeaseIDFilter As String = String.Empty
        If Filter.LeaseIDs IsNot Nothing AndAlso Filter.LeaseIDs.Count > 0 Then LeaseIDFilter = "LeaseID,in,(" & String.Join(",", Filter.LeaseIDs.Select(Function(x) x.ToString).ToArray) & ");"
        Dim CreateDateFilter As String = String.Empty
        ' Comparing a Date with Nothing compares it with Date.MinValue, so a FromCreateDate left
        ' at its default adds no lower bound.
        If Filter.FromCreateDate <> Nothing Then CreateDateFilter = "CreateDate,ge," & Filter.FromCreateDate.ToString("yyyy-MM-dd") & ";"
        Dim ToCreateDateFilter As String = String.Empty
        ' The upper bound uses "lt" on the following day, so a ToCreateDate of day D becomes
        ' "CreateDate,lt,<D+1>" and covers every time on day D. The same pattern is applied to the
        ' sign date below.
        If Filter.ToCreateDate <> Nothing Then ToCreateDateFilter = "CreateDate,lt," & Filter.ToCreateDate.AddDays(1).ToString("yyyy-MM-dd") & ";" 'add 1 day so that the date filter is inclusive of the enddate DateTime
        Dim FromSignDate As String = String.Empty
        If Filter.FromLeaseRenewalSignDate <> Nothing Then FromSignDate = "LeaseRenewals.SignDate,ge," & Filter.FromLeaseRenewalSignDate.ToString("yyyy-MM-dd") & ";"
        Dim ToSignDate As String = String.Empty
        If Filter.ToLeaseRenewalSignDate <> Nothing Then ToSignDate = "LeaseRenewals.SignDate,lt," & Filter.ToLeaseRenewalSignDate.AddDays(1).ToString("yyyy-MM-dd") & ";" 'add 1 day so that the date filter is inclusive of the enddate DateTime

        Dim UnitTypeIsOtherRentableItem As String = String.Empty
        ' A Boolean? prints as "True" or "False", which is the value put into the eq filter.
        If Not IsNothing(Filter.UnitTypeIsOtherRentalItem) Then UnitTypeIsOtherRentableItem = "Unit.UnitType.IsOtherRentableItem,eq," & Filter.UnitTypeIsOtherRentalItem.ToString & ";"

        Dim TenantStatusFilter As String = String.Empty
        ' Status strings are joined as given, with no quoting or escaping, so a value containing a
        ' comma or parenthesis changes the expression.
        If Filter.TenantStatuses IsNot Nothing AndAlso Filter.TenantStatuses.Count > 0 Then TenantStatusFilter = "Tenant.Status,in,(" & String.Join(",", Filter.TenantStatuses.Select(Function(x) x).ToArray) & ");"

        ' Fragments join in a fixed order, and TrimEnd drops only the final semicolon. For
        ' example, TenantIDs {12} with PropertyIDs {3, 7} gives
        ' "TenantID,in,(12);PropertyID,in,(3,7)". With no filters set, the expression is an empty
        ' string.
        Dim FilterExpression As String = (CreateDateFilter & ToCreateDateFilter &
                                          FromSignDate & ToSignDate &
                                          TenantIDFilter & LeaseIDFilter &
                                          UnitTypeIsOtherRentableItem & PropertyIDFilter & TenantStatusFilter).TrimEnd(CChar(";"))

        ' The base lease fields are always requested. Each Include flag appends a nested field
        ' group with a trailing comma, and TrimEnd removes the last one.
        Dim RMFields As String = ("LeaseID,TenantID,UnitID,PropertyID,StartDate,EndDate,MoveInDate,MoveOutDate," &
                                 If(Filter.IncludeTenantInfo, "Tenant(FirstName,LastName,Status,TenantDisplayID),", String.Empty) &
                                 If(Filter.IncludeLeaseRenewals, "LeaseRenewals(LeaseRenewalID,SignDate,StartDate,EndDate),", String.Empty) &
                                 If(Filter.IncludeUnitInfo, "Unit(UnitID,Name),", String.Empty) &
                                 If(Filter.IncludePropertyInfo, "Property(PropertyID,Name,ShortName),", String.Empty)).TrimEnd(CChar(","))

        ' Embeds mirror the nested field groups above, so a flag adds both the embed and its
        ' fields. A new nested group needs both lists changed together.
        Dim RMEmbeds As String = (If(Filter.IncludeTenantInfo, "Tenant,", String.Empty) &
                                 If(Filter.IncludeLeaseRenewals, "LeaseRenewals,", String.Empty) &
                                 If(Filter.IncludeUnitInfo, "Unit,", String.Empty) &
                                 If(Filter.IncludePropertyInfo, "Property,", String.Empty)).TrimEnd(CChar(","))

        Dim Target As String = "/Leases/Search"
        Dim RMPostData As New RentManagerAPIHelper.GetOptionsModel With
        {
            .Embeds = RMEmbeds,
            .FilterExpression = FilterExpression,
            .Fields = RMFields, .PageNumber = -1, .PageSize = -1
        }
        Dim APIHelper As New RentManagerAPIHelper

        ' The search body is passed as a GetOptionsModel object instead of a JSON string, using
        ' the generic PostRentManagerData(Of Leases) overload.
        Return APIHelper.PostRentManagerData(Of Leases)(RestURL, APIToken, Target, RMPostData)

    End Function

    ''' <summary>
    ''' Returns all leases for a specific unit.
    ''' </summary>
    ''' <param name="RestURL">Base rest URL</param>
    ''' <param name="APIToken">User Name/Password Token</param>
    ''' <param name="UnitID">Unit ID being checked</param>
    ''' <param name="ActiveOnly">Defaulted to True, passing False will pull all leases.</param>
    ''' <returns>Datatable of leases for a unit.</returns>
    ''' <remarks></remarks>
    Public Function GetLeasesForUnit(ByVal RestURL As String, _
            ByVal APIToken As String, _
            ByVal UnitID As Integer, _
            Optional ByVal ActiveOnly As Boolean = True) As DataTable

        ' Same flow as the untyped GetLeases, but filtered to one unit and sorted by move-out date
        ' instead of by label. The PFDataResponse is not returned.
        Dim APIHelper As New RentManagerAPIHelper
        Dim FilterValue As String
        Dim LeaseResponse As RMAPIResponse
        Dim TenantTable As New DataTable
        Dim Lease As JObject
        Dim Property1 As JObject
        Dim Unit As JObject
        Dim Tenant As JObject
        Dim NewRow As DataRow
        Dim MoveOutDate As String
        Dim PFResponse As New PFDataResponse

        ' UnitID is always filtered. ActiveOnly adds the move-out filter after a semicolon, with
        ' the date formatted as yyyy/M/d in the invariant culture.
        FilterValue = "/Leases?embeds=Property,Tenant,Unit" & "&filters=" & "UnitID,eq," & UnitID.ToString & (If(ActiveOnly, ";MoveOutDate,gen," & Date.Today.ToString("yyyy/M/d", Globalization.CultureInfo.InvariantCulture), String.Empty)) & "&fields=LeaseID,MoveOutDate,PropertyID,TenantID,UnitID,Tenant.FirstName,Tenant.LastName,Property.ShortName,Unit.Name"

        LeaseResponse = APIHelper.GetRentManagerData(RestURL, APIToken, FilterValue)
        PFResponse.ProcessRMAPIError(LeaseResponse, False)

        TenantTable.Columns.Add("TenantID", System.Type.GetType("System.Int32"))
        TenantTable.Columns.Add("FirstName", System.Type.GetType("System.String"))
        TenantTable.Columns.Add("LastName", System.Type.GetType("System.String"))
        TenantTable.Columns.Add("FullLease", System.Type.GetType("System.String"))
        TenantTable.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        TenantTable.Columns.Add("UnitID", System.Type.GetType("System.Int32"))
        TenantTable.Columns.Add("ShortName", System.Type.GetType("System.String"))
        TenantTable.Columns.Add("Name", System.Type.GetType("System.String"))
        TenantTable.Columns.Add("LeaseID", System.Type.GetType("System.Int32"))
        TenantTable.Columns.Add("MoveOutDate", System.Type.GetType("System.DateTime"))

        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(LeaseResponse.ReturnData) Then
            Dim LeasesArray As JArray = JArray.Parse(LeaseResponse.ReturnData)

            For Each Lease In LeasesArray
                NewRow = TenantTable.NewRow
                NewRow.Item("PropertyID") = Lease.Item("PropertyID")
                NewRow.Item("UnitID") = Lease.Item("UnitID")
                NewRow.Item("TenantID") = Lease.Item("TenantID")
                NewRow.Item("LeaseID") = Lease.Item("LeaseID")
                Property1 = Lease.Item("Property")
                NewRow.Item("ShortName") = Property1.Item("ShortName")
                Unit = Lease.Item("Unit")
                NewRow.Item("Name") = Unit.Item("Name")
                Tenant = Lease.Item("Tenant")
                NewRow.Item("FirstName") = Tenant.Item("FirstName")
                NewRow.Item("LastName") = Tenant.Item("LastName")
                ' A JSON null prints as an empty string, so a lease with no move-out date skips
                ' this branch. Its MoveOutDate cell stays DBNull and its label shows "<N/A>".
                If Lease.Item("MoveOutDate").ToString.Length > 0 Then
                    MoveOutDate = Convert.ToDateTime(Lease.Item("MoveOutDate")).ToString("yyyy-MM-dd")
                    NewRow.Item("MoveOutDate") = Lease.Item("MoveOutDate")
                Else
                    MoveOutDate = "<N/A>"
                End If
                ' FullLease reads "Last, First - yyyy-MM-dd" or "Last, First - <N/A>", unlike the
                ' property-and-unit label built by GetLeases.
                NewRow.Item("FullLease") = Tenant.Item("LastName").ToString & ", " _
                    & Tenant.Item("FirstName").ToString & " - " & MoveOutDate
                TenantTable.Rows.Add(NewRow)
            Next
        End If

        ' Sorting is on the typed MoveOutDate column, so dates order chronologically, newest
        ' first, rather than as text.
        Dim dv As DataView = New DataView(TenantTable) With {
            .Sort = "MoveOutDate DESC "
        }
        TenantTable = dv.ToTable

        Return TenantTable

    End Function

    ''' <summary>
    ''' Saves changes to a lease.
    ''' </summary>
    ''' <param name="RestURL">Base rest URL</param>
    ''' <param name="APIToken">User Name/Password Token</param>
    ''' <param name="FieldsToSave">A comma separated string of fields to save.  If left off it will save all fields (dates will show as 00000000.</param>
    ''' <returns>PFDataResponse object with response.ReturnCode of 0 for success.</returns>
    ''' <remarks></remarks>
    Public Function EditLease(ByVal RestURL As String, _
            ByVal APIToken As String, _
            ByVal FieldsToSave As String) As PFDataResponse

        Dim PFResponse As New PFDataResponse
        Dim APIHelper As New RentManagerAPIHelper
        Dim LeaseResponse As RMAPIResponse
        Dim JSONData As String
        Dim TargetObject As String

        ' The whole current instance is serialized, nested Tenant, Unit, Property and renewal
        ' objects included, so the caller must load or set every field it means to save before
        ' calling.
        JSONData = JsonConvert.SerializeObject(Me)
        ' FieldsToSave goes into the query string unchanged, so it must already be a
        ' comma-separated list the API accepts.
        TargetObject = "/Leases?fields=" & FieldsToSave

        LeaseResponse = APIHelper.PostRentManagerData(RestURL, APIToken, TargetObject, JSONData)
        PFResponse.ProcessRMAPIError(LeaseResponse, False)

        Return PFResponse

    End Function

    ''' <summary>
    ''' Returns a datatable containing all leases for a list of tenants.
    ''' </summary>
    ''' <param name="RestURL">Base rest URL</param>
    ''' <param name="APIToken">User Name/Password Token</param>
    ''' <param name="TenantIDs">A list of leases to be checked.</param>
    ''' <param name="ActiveOnly">Defaulted to True, passing False will pull all leases.</param>
    ''' <returns>Datatable of leases for tenants.</returns>
    ''' <remarks></remarks>
    Public Function GetLeasesForTenants(ByVal RestURL As String, _
            ByVal APIToken As String, _
            ByVal TenantIDs As List(Of Tenants), _
            Optional ByVal ActiveOnly As Boolean = True) As PFDataResponse

        ' Posts a search and returns the PFDataResponse without parsing it into a table. When
        ' TenantIDs is Nothing, no request is made and a new, unprocessed PFDataResponse is
        ' returned.
        Dim APIHelper As New RentManagerAPIHelper
        Dim LeaseResponse As RMAPIResponse
        Dim TenantTable As New DataTable
        Dim PFResponse As New PFDataResponse
        Dim JSONData As String
        Dim FilterValue As String = String.Empty
        Dim TargetObject As String

        If Not TenantIDs Is Nothing Then
            ' The filter is built only when there are tenants or ActiveOnly is set. An empty list
            ' with ActiveOnly False leaves FilterValue empty, so the search runs with no filter
            ' expression.
            If TenantIDs.Count > 0 Or ActiveOnly = True Then
                If TenantIDs.Count > 0 Then
                    ' The ID list text comes from Tenants.ConvertTenantListToString. The semicolon
                    ' is added only when a move-out filter follows, so the expression never ends
                    ' in a separator.
                    FilterValue = FilterValue & "TenantID,in,(" & Tenants.ConvertTenantListToString(TenantIDs) & ")"
                    If ActiveOnly = True Then FilterValue = FilterValue & ";"
                End If
                If ActiveOnly = True Then
                    ' The date here is formatted as yyyy-MM-dd, unlike the yyyy/M/d used in the
                    ' GET query strings of the other methods.
                    FilterValue = FilterValue & "MoveOutDate,gen," & Date.Today.ToString("yyyy-MM-dd")
                End If
            End If

            TargetObject = "/Leases/Search"
            ' The embeds bring in renewals and the unit type, so each result can tell whether its
            ' unit is an other rentable item.
            JSONData = JsonConvert.SerializeObject(New RentManagerAPIHelper.GetOptionsModel With {.FilterExpression = FilterValue,
            .Embeds = "LeaseRenewals,Unit.UnitType",
                .Fields = "PropertyID,UnitID,LeaseID,TenantID,Unit.Name,StartDate,EndDate,Unit.UnitType.UnitTypeID,Unit.UnitType.Name,Unit.UnitType.IsOtherRentableItem",
                .PageNumber = -1, .PageSize = -1})
            LeaseResponse = APIHelper.PostRentManagerData(RestURL, APIToken, TargetObject, JSONData)
            PFResponse.ProcessRMAPIError(LeaseResponse, False)
        End If

        Return PFResponse

    End Function


    ''' <summary>
    ''' Serializes this instance as the new lease and posts it; every field the API needs must be
    ''' set before the call.
    ''' </summary>
    Public Function AddLease(ByVal RestURL As String,
                             ByVal APIToken As String) As PFDataResponse
        Dim APIHelper As New RentManagerAPIHelper
        Dim Response As New PFDataResponse

        ' The embeds cover LeaseRenewals and their UserDefinedValues, so renewals carried in the
        ' LeaseRenewals list go in the same request.
        Dim TargetObject As String = "/Leases/?embeds=LeaseRenewals,LeaseRenewals.UserDefinedValues"
        Dim RequestData As String = JsonConvert.SerializeObject(Me)
        Dim ResponseData As RMAPIResponse = APIHelper.PostRentManagerData(RestURL, APIToken, TargetObject, RequestData)
        Response.ProcessRMAPIError(ResponseData, False)

        Return Response

    End Function

    ''' <summary>
    ''' Fetches the single lease linked to one make-ready post and returns it as a one-row
    ''' DataTable, or as an empty table when the call fails or returns nothing.
    ''' </summary>
    Public Function GetLeaseForMakeReady(ByVal RestURL As String,
                             ByVal APIToken As String, ByVal MakeReadyPostID As Integer) As DataTable

        Dim APIHelper As New RentManagerAPIHelper
        Dim LeaseResponse As RMAPIResponse
        Dim LeaseTable As New DataTable
        Dim Lease As JObject
        Dim PFResponse As New PFDataResponse

        ' The path addresses one lease under the make-ready post, so the body is parsed as a
        ' single object, not an array.
        Dim TargetEndpoint As String = "/MakeReadyPosts/" & MakeReadyPostID.ToString & "/Lease?fields=ArrivalDate,DepartureDate,EndDate,ExpectedMoveOutDate,LeaseID,MoveInDate,MoveOutDate,NoticeDate,PropertyID,StartDate,TenantID,UnitID"
        LeaseResponse = APIHelper.GetRentManagerData(RestURL, APIToken, TargetEndpoint)
        PFResponse.ProcessRMAPIError(LeaseResponse, False)

        LeaseTable.Columns.Add("LeaseID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("TenantID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("UnitID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("PropertyID", System.Type.GetType("System.Int32"))
        LeaseTable.Columns.Add("MoveInDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("MoveOutDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("ExpectedMoveOutDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("NoticeDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("ArrivalDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("DepartureDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("StartDate", System.Type.GetType("System.DateTime"))
        LeaseTable.Columns.Add("EndDate", System.Type.GetType("System.DateTime"))

        ' Only one row is ever added, because the endpoint returns one lease object.
        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(LeaseResponse.ReturnData) Then
            Lease = JObject.Parse(LeaseResponse.ReturnData)
            Dim LeaseRow As DataRow = LeaseTable.NewRow
            LeaseRow.Item("LeaseID") = Lease.Item("LeaseID")
            LeaseRow.Item("TenantID") = Lease.Item("TenantID")
            LeaseRow.Item("UnitID") = Lease.Item("UnitID")
            LeaseRow.Item("PropertyID") = Lease.Item("PropertyID")
            ' Each date is copied only when it is not a JSON null, so a missing date stays DBNull
            ' in the row instead of failing the conversion into a DateTime column.
            If Lease.Item("MoveInDate").Type <> JTokenType.Null Then LeaseRow.Item("MoveInDate") = Lease.Item("MoveInDate")
            If Lease.Item("MoveOutDate").Type <> JTokenType.Null Then LeaseRow.Item("MoveOutDate") = Lease.Item("MoveOutDate")
            If Lease.Item("ExpectedMoveOutDate").Type <> JTokenType.Null Then LeaseRow.Item("ExpectedMoveOutDate") = Lease.Item("ExpectedMoveOutDate")
            If Lease.Item("NoticeDate").Type <> JTokenType.Null Then LeaseRow.Item("NoticeDate") = Lease.Item("NoticeDate")
            If Lease.Item("ArrivalDate").Type <> JTokenType.Null Then LeaseRow.Item("ArrivalDate") = Lease.Item("ArrivalDate")
            If Lease.Item("DepartureDate").Type <> JTokenType.Null Then LeaseRow.Item("DepartureDate") = Lease.Item("DepartureDate")
            If Lease.Item("EndDate").Type <> JTokenType.Null Then LeaseRow.Item("EndDate") = Lease.Item("EndDate")
            LeaseTable.Rows.Add(LeaseRow)
        End If

        Return LeaseTable

    End Function

    ''' <summary>
    ''' This will take a list of Leases and convert it to a comma-separated list of LeaseIDs.
    ''' </summary>
    ''' <param name="LeaseList">List of leases being converted</param>
    ''' <returns>Value of all Leases in the list</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertLeaseListToString(ByVal LeaseList As List(Of Leases)) As String

        Dim CurrentLease As Leases
        Dim LeaseListString As String = String.Empty

        ' LeaseList must not be Nothing, because For Each on Nothing throws. An empty list gives
        ' an empty string.
        For Each CurrentLease In LeaseList
            LeaseListString = LeaseListString & CurrentLease.LeaseID.ToString & ","
        Next

        ' Each ID is followed by a comma, and the last one is trimmed. For example, leases with
        ' IDs 4 and 9 build "4,9," and return "4,9".
        If LeaseListString.Length > 0 Then LeaseListString = LeaseListString.TrimEnd(CChar(","))

        Return LeaseListString

    End Function

End Class
