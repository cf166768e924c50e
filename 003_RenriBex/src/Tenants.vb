' Holds a tenant's record fields and wraps calls to a remote REST API, plus one MySQL query, for
' tenant reports, balances, charges and contacts. None of the methods read the property fields;
' every input comes from the arguments. Each API method builds a relative path with query
' parameters, sends it through a new RentManagerAPIHelper with the caller's base URL and token,
' and passes the RMAPIResponse to PFDataResponse.ProcessRMAPIError. Methods that parse results do
' so only when ReturnCode is 0 and ReturnData is not empty, using Newtonsoft.Json. They copy
' chosen fields into a DataTable, an integer or a decimal on the response. The GetTenantBalance
' overload that takes a date depends on GetBalanceDueReport; the other methods share no state
' beyond their arguments.
Partial Public Class Tenants
    Private _TenantID As Integer
    Public Property TenantID() As Integer
        Get
            Return _TenantID
        End Get
        Set(ByVal value As Integer)
            _TenantID = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1 and has no setter, so it stays 1 for the life of the object; nothing else in
    ''' this class reads or changes it.
    ''' </summary>
    Private _ParentTypeTenant As Integer = 1

    Public ReadOnly Property ParentTypeTenant() As Integer
        Get
            Return _ParentTypeTenant
        End Get
    End Property


    ''' <summary>
    ''' Created empty with the object, so the getter yields an empty list rather than Nothing unless
    ''' a caller assigns Nothing through the setter. The setter replaces the list reference itself,
    ''' not its contents.
    ''' </summary>
    Private _UserDefinedValues As List(Of UserDefinedFields.UserDefinedValue) = New List(Of UserDefinedFields.UserDefinedValue)

    Public Property UserDefinedValues() As List(Of UserDefinedFields.UserDefinedValue)
        Get
            Return _UserDefinedValues
        End Get
        Set(ByVal value As List(Of UserDefinedFields.UserDefinedValue))
            _UserDefinedValues = value
        End Set
    End Property

    Private _TenantDisplayID As Integer
    Public Property TenantDisplayID() As Integer
        Get
            Return _TenantDisplayID
        End Get
        Set(ByVal value As Integer)
            _TenantDisplayID = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _FirstName As String
    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
        End Set
    End Property

    Private _LastName As String
    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
        End Set
    End Property

    Private _Status As String
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property

    Private _CreateDate As Date
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            _CreateDate = value
        End Set
    End Property

    Private _PropertyID As Integer
    Public Property PropertyID() As Integer
        Get
            Return _PropertyID
        End Get
        Set(ByVal value As Integer)
            _PropertyID = value
        End Set
    End Property

    ''' <summary>
    ''' Also created empty; as with UserDefinedValues, the setter swaps the whole list reference.
    ''' </summary>
    Private _Addresses As List(Of Address) = New List(Of Address)
    Public Property Addresses() As List(Of Address)
        Get
            Return _Addresses
        End Get
        Set(ByVal value As List(Of Address))
            _Addresses = value
        End Set
    End Property

    ''' <summary>
    ''' Left Nothing until assigned, so callers reading CashPayUser must allow for a missing value.
    ''' </summary>
    Private _CashPayUser As CashPayUser
    Public Property CashPayUser() As CashPayUser
        Get
            Return _CashPayUser
        End Get
        Set(ByVal value As CashPayUser)
            _CashPayUser = value
        End Set
    End Property

    Private _Comment As String
    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal value As String)
            _Comment = value
        End Set
    End Property

    ''' <summary>
    ''' This gets the delinquency report including past, current and future tenants.
    ''' </summary>
    Public Function GetDelinquencyReport(ByVal RestURL As String, ByVal APIToken As String) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse
        ' IsSummary,true asks report 85 for its summary form, returned as a JSON stream; the path
        ' is fixed and takes no tenant or property filter.
        RelativePath = "/Reports/85/RunReport?GetOptions=ReturnJSONStream&parameters=IsSummary,true"
        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        ' The DataTable below is built even when this call records an error, but it is attached to
        ' the response only on success, so on failure ReturnDataAsDataTable is left as the new
        ' response had it.
        PFResponse.ProcessRMAPIError(RMResponse, False)

        Dim MoveInDate As Date?

        Const _const_UnitID As String = "UnitID"
        Const _const_UnitName As String = "UnitName"
        Const _const_TenantID As String = "TenantID"
        Const _const_TenantName As String = "TenantName"
        Const _const_MoveInDate As String = "MoveInDate"

        ' Five typed columns; each JSON value copied in below must convert to its column's type
        ' when the row is filled.
        Dim dtTenants As DataTable = New DataTable
        dtTenants.Columns.Add(_const_UnitID, Type.GetType("System.Int32"))
        dtTenants.Columns.Add(_const_UnitName, Type.GetType("System.String"))
        dtTenants.Columns.Add(_const_TenantID, Type.GetType("System.Int32"))
        dtTenants.Columns.Add(_const_TenantName, Type.GetType("System.String"))
        dtTenants.Columns.Add(_const_MoveInDate, Type.GetType("System.DateTime"))

        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RMResponse.ReturnData) Then
            'Parse the Return Data into a JSON array
            Dim rJSON As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(RMResponse.ReturnData)
            ' The payload is an object whose Grid1 member holds the rows; re-parsing its text
            ' gives a JArray. If Grid1 were absent, ToString would be called on Nothing and throw.
            Dim rJSONArray As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(rJSON("Grid1").ToString)

            For Each jCharge As Newtonsoft.Json.Linq.JToken In rJSONArray
                ' Only items that carry an AccountsAccountID member become rows; any other item in
                ' Grid1 is skipped.
                If Not IsNothing(jCharge("AccountsAccountID")) Then
                    Dim r As DataRow = dtTenants.NewRow
                    ' A missing or null LeasesMoveInDate leaves the row's move-in date DBNull.
                    MoveInDate = CType(jCharge("LeasesMoveInDate"), Date?)
                    ' Unit and tenant IDs and names come straight from the report's SubEntities
                    ' and Accounts fields.
                    r(_const_UnitID) = jCharge("SubEntitiesSubEntityID")
                    r(_const_UnitName) = jCharge("SubEntitiesName")
                    r(_const_TenantID) = jCharge("AccountsAccountID")
                    r(_const_TenantName) = jCharge("AccountsName")
                    ' The date is stored as short-date text and converted back into the DateTime
                    ' column when it is assigned.
                    If MoveInDate.HasValue Then r(_const_MoveInDate) = MoveInDate.Value.ToShortDateString
                    dtTenants.Rows.Add(r)
                End If
            Next

            PFResponse.ReturnDataAsDataTable = dtTenants
        End If

        Return PFResponse

    End Function
    ''' <summary>
    ''' This gets the rent roll analysis report including past, current and future tenants.
    ''' </summary>
    ''' <param name="AsOfDate">"AsOfDate" is required. If omitted defaults to Today.</param>
    Public Function GetRentRollAnalysisReport(ByVal RestURL As String, ByVal APIToken As String, Optional ByVal PropID As Integer = -1, Optional AsOfDate As Date = CType(Nothing, Date)) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        ' Unlike the delinquency and balance-due paths, this one carries no GetOptions setting,
        ' only parameters.
        RelativePath = "/Reports/70/RunReport"

        'AsOfDate is required. If omitted defaults to Today.
        If AsOfDate = Nothing Then
            ' Nothing for a Date is its minimum value, so an explicit Date.MinValue is also
            ' replaced by today.
            AsOfDate = Today
        End If

        ' AsOfDate is always sent, in the same fixed yyyy-MM-dd format used for the balance-due
        ' report. PropertyIDs is added only when PropID is not -1.
        RelativePath = RelativePath & "?parameters=AsOfDate," & AsOfDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
        ' Example: PropID 12 appends ";PropertyIDs,12" after the AsOfDate pair, while the default
        ' -1 sends no property filter.
        If Not PropID = -1 Then
            RelativePath = RelativePath & ";PropertyIDs," & PropID.ToString
        End If
        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        PFResponse.ProcessRMAPIError(RMResponse, False)

        Dim MoveInDate As Date?

        Const _const_UnitID As String = "UnitID"
        Const _const_UnitName As String = "UnitName"
        Const _const_TenantID As String = "TenantID"
        Const _const_TenantName As String = "TenantName"
        Const _const_MoveInDate As String = "MoveInDate"

        Dim dtTenants As DataTable = New DataTable
        dtTenants.Columns.Add(_const_UnitID, Type.GetType("System.Int32"))
        dtTenants.Columns.Add(_const_UnitName, Type.GetType("System.String"))
        dtTenants.Columns.Add(_const_TenantID, Type.GetType("System.Int32"))
        dtTenants.Columns.Add(_const_TenantName, Type.GetType("System.String"))
        dtTenants.Columns.Add(_const_MoveInDate, Type.GetType("System.DateTime"))

        ' Parsing and row building match GetDelinquencyReport: only items with AccountsAccountID
        ' become rows, and the table is attached only on success.
        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RMResponse.ReturnData) Then
            'Parse the Return Data into a JSON array
            Dim rJSON As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(RMResponse.ReturnData)
            Dim rJSONArray As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(rJSON("Grid1").ToString)

            For Each jCharge As Newtonsoft.Json.Linq.JToken In rJSONArray
                If Not IsNothing(jCharge("AccountsAccountID")) Then
                    Dim r As DataRow = dtTenants.NewRow
                    MoveInDate = CType(jCharge("LeasesMoveInDate"), Date?)
                    r(_const_UnitID) = jCharge("SubEntitiesSubEntityID")
                    r(_const_UnitName) = jCharge("SubEntitiesName")
                    r(_const_TenantID) = jCharge("AccountsAccountID")
                    r(_const_TenantName) = jCharge("AccountsName")
                    If MoveInDate.HasValue Then r(_const_MoveInDate) = MoveInDate.Value.ToShortDateString
                    dtTenants.Rows.Add(r)
                End If
            Next

            PFResponse.ReturnDataAsDataTable = dtTenants
        End If

        Return PFResponse

    End Function
    ''' <summary>
    ''' This function get the "Tenant Balance" by running the "Balance Due" report.
    ''' With in this report there is an option to include additional "ValuesToInclude,b;" including "Security Deposits" and "Prorations"
    ''' This is an enhancement for Rent Manager.
    ''' </summary>
    ''' <remarks>The result "Balance" for a tenant can be negative if a RM user pays ahead for a future charge.</remarks>
    Public Function GetTenantBalance(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer, ByVal AsOfDate As Date) As Decimal

        ' Passing String.Empty drops both ValuesToInclude pairs from the request, and the status
        ' value asks for past, current and future tenants, so the search is not narrowed by tenant
        ' status.
        Dim PFResponse As PFDataResponse = GetBalanceDueReport(RestURL, APIToken, AsOfDate, RentManagerAPIHelper.TenantStatus.PastAndCurrentAndFuture, String.Empty, Decimal.Zero)

        ' A failed report and a tenant absent from Grid1 both end in Decimal.Zero, so a zero
        ' result does not tell the caller which of the two happened.
        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(PFResponse.ReturnDataAsJSON) Then
            Dim ThisTenantBalance As TenantModelForBalanceDueReport.TenantBalanceModel
            ' The whole report for past, current and future tenants is fetched and searched here.
            ' If several rows share the CustomerID, FirstOrDefault takes the first one.
            ThisTenantBalance = Newtonsoft.Json.JsonConvert.DeserializeObject(Of TenantModelForBalanceDueReport)(PFResponse.ReturnDataAsJSON).Grid1.FirstOrDefault(Function(x) x.CustomerID = TenantID)
            If Not IsNothing(ThisTenantBalance) Then
                Return ThisTenantBalance.Balance
            End If
        End If

        Return Decimal.Zero

    End Function

    ''' <summary>
    ''' Only builds and sends the request; the caller reads the result from the response, as
    ''' GetTenantBalance does with ReturnDataAsJSON. TenantStatus is sent as its integer value. When
    ''' ValuesToInclude is empty, ValuesToIncludeAmount is ignored and neither pair is sent.
    ''' </summary>
    Public Function GetBalanceDueReport(ByVal RestURL As String, ByVal APIToken As String, ByVal AsOfDate As Date, ByVal TenantStatus As RentManagerAPIHelper.TenantStatus, ByVal ValuesToInclude As String, ByVal ValuesToIncludeAmount As Decimal) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse
        ' Parameters are name,value pairs, each ended by ";". AsOfDate uses a fixed yyyy-MM-dd
        ' format, and the amount uses the invariant culture. ValuesToInclude must not be Nothing,
        ' since its Length is read. With "b" and an amount of zero the tail reads
        ' "ValuesToInclude,b;ValuesToIncludeAmount,0;".
        RelativePath = "/Reports/82/RunReport?GetOptions=ReturnJSONStream&parameters=" _
            & "AsOfDate," & AsOfDate.ToString("yyyy-MM-dd") & ";" _
            & "CustomerStatus," & CType(TenantStatus, Integer) & ";" _
            & If(ValuesToInclude.Length > 0, "ValuesToInclude," & ValuesToInclude & ";" _
            & "ValuesToIncludeAmount," & ValuesToIncludeAmount.ToString(System.Globalization.CultureInfo.InvariantCulture) & ";", String.Empty)
        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        PFResponse.ProcessRMAPIError(RMResponse, False)
        Return PFResponse

    End Function

    ''' <summary>
    ''' Counts the contacts whose ParentID equals the tenant ID as the length of the returned array.
    ''' </summary>
    Public Function GetContactCountForTenant(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer) As PFDataResponse
        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        RelativePath = "/Contacts?filters=ParentID,eq," & TenantID.ToString

        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        PFResponse.ProcessRMAPIError(RMResponse, False)

        ' ReturnDataAsInteger is set only on success with a non-empty body; otherwise it keeps
        ' whatever the new response held.
        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RMResponse.ReturnData) Then
            'Parse the Return Data into a JSON array
            Dim rJSONArray As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(RMResponse.ReturnData)
            PFResponse.ReturnDataAsInteger = rJSONArray.Count
        End If

        Return PFResponse
    End Function

    ''' <summary>
    ''' Builds a Charge with ID and ChargeID both -1 and posts it. TenantID goes into both AccountID
    ''' and the URL path.
    ''' </summary>
    Public Function AddTenantCharge(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer, ByVal PropertyID As Integer, ByVal UnitID As Integer, ByVal ChargeTypeID As Integer, ByVal Amount As Decimal, ByVal Comment As String, ChargeDate As Date) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim JSONContent As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        Dim RMCharge As New Charge

        RMCharge.ID = -1
        RMCharge.ChargeID = -1
        RMCharge.AccountID = TenantID
        RMCharge.PropertyID = PropertyID
        RMCharge.UnitID = UnitID
        RMCharge.ChargeTypeID = ChargeTypeID
        RMCharge.Amount = Amount
        RMCharge.Comment = Comment
        RMCharge.TransactionDate = ChargeDate

        Dim serializerSettings As New Newtonsoft.Json.JsonSerializerSettings
        ' With Unspecified, Json.NET drops the DateTimeKind of TransactionDate, so the date is
        ' written with no Z or offset suffix. The recurring-charge methods below serialize with
        ' default settings instead.
        serializerSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified

        JSONContent = Newtonsoft.Json.JsonConvert.SerializeObject(RMCharge, serializerSettings)
        RelativePath = "/Tenants/" & TenantID.ToString & "/Charges"
        ' Posts to the tenant's Charges collection. The outcome is reported only through the
        ' response's error handling; the returned body is not parsed.
        RMResponse = RMHelper.PostRentManagerData(RestURL, APIToken, RelativePath, JSONContent)

        PFResponse.ProcessRMAPIError(RMResponse, False)

        Return PFResponse
    End Function
    ''' <summary>
    ''' Builds a RecurringCharge for the tenant with RecurringChargeID -1 and Frequency fixed at 1,
    ''' serializes it with default settings, and posts it to the tenant's RecurringCharges
    ''' collection.
    ''' </summary>
    Public Function AddTenantRecurringCharge(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer, ByVal UnitID As Integer, ByVal ChargeTypeID As Integer, ByVal Amount As Decimal, ByVal Comment As String, ByVal FromDate As Date, ByVal ToDate As Date) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim JSONContent As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        Dim RecurringCharge As New RecurringCharge
        RecurringCharge.RecurringChargeID = -1
        RecurringCharge.EntityType = "Tenant"
        RecurringCharge.EntityKeyID = TenantID
        RecurringCharge.UnitID = UnitID
        RecurringCharge.Frequency = 1
        RecurringCharge.ChargeTypeID = ChargeTypeID
        RecurringCharge.Amount = Amount
        RecurringCharge.Comment = Comment
        ' Nothing for a Date equals Date.MinValue, so passing that leaves FromDate as the new
        ' RecurringCharge had it, and Date.MaxValue likewise leaves ToDate unset. Any other date
        ' is copied over.
        If FromDate <> Nothing Then
            RecurringCharge.FromDate = FromDate
        End If
        If ToDate <> Date.MaxValue Then
            RecurringCharge.ToDate = ToDate
        End If

        JSONContent = Newtonsoft.Json.JsonConvert.SerializeObject(RecurringCharge)
        RelativePath = "/Tenants/" & TenantID.ToString & "/RecurringCharges"
        RMResponse = RMHelper.PostRentManagerData(RestURL, APIToken, RelativePath, JSONContent)

        PFResponse.ProcessRMAPIError(RMResponse, False)

        Return PFResponse

    End Function

    ''' <summary>
    ''' Same shape as AddTenantRecurringCharge, but the amount is negated and the caller's
    ''' CreditAllocations list is attached before posting.
    ''' </summary>
    Public Function AddTenantRecurringCredit(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer, ByVal UnitID As Integer, ByVal ChargeTypeID As Integer, ByVal Amount As Decimal, ByVal Comment As String, ByVal FromDate As Date, ByVal ToDate As Date, CreditAllocations As List(Of RecurringCharge.CreditAllocation)) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim JSONContent As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        Dim RecurringCharge As New RecurringCharge
        RecurringCharge.RecurringChargeID = -1
        RecurringCharge.EntityType = "Tenant"
        RecurringCharge.EntityKeyID = TenantID
        RecurringCharge.UnitID = UnitID
        RecurringCharge.Frequency = 1
        RecurringCharge.ChargeTypeID = ChargeTypeID
        ' Callers pass the credit as a positive number: an Amount of 50 is sent as -50. A negative
        ' Amount would therefore go out as positive.
        RecurringCharge.Amount = Decimal.Negate(Amount)
        RecurringCharge.Comment = Comment
        ' The list reference is stored as given, and that includes Nothing.
        RecurringCharge.CreditAllocations = CreditAllocations
        If FromDate <> Nothing Then
            RecurringCharge.FromDate = FromDate
        End If
        If ToDate <> Date.MaxValue Then
            RecurringCharge.ToDate = ToDate
        End If

        JSONContent = Newtonsoft.Json.JsonConvert.SerializeObject(RecurringCharge)
        ' The embeds option names CreditAllocations, the same collection attached to the body
        ' above.
        RelativePath = "/Tenants/" & TenantID.ToString & "/RecurringCharges?embeds=CreditAllocations"
        RMResponse = RMHelper.PostRentManagerData(RestURL, APIToken, RelativePath, JSONContent)

        PFResponse.ProcessRMAPIError(RMResponse, False)

        Return PFResponse

    End Function

    ''' <summary>
    ''' Builds the same body as AddTenantRecurringCharge and posts it to the same path. The only
    ''' difference is that RecurringChargeID is the caller's value rather than -1.
    ''' </summary>
    Public Function EditTenantRecurringCharge(ByVal RestURL As String, ByVal APIToken As String, ByVal RecurringChargeID As Integer, ByVal TenantID As Integer, ByVal UnitID As Integer, ByVal ChargeTypeID As Integer, ByVal Amount As Decimal, ByVal Comment As String, ByVal FromDate As Date, ByVal ToDate As Date) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim JSONContent As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        Dim RecurringCharge As New RecurringCharge
        RecurringCharge.RecurringChargeID = RecurringChargeID
        RecurringCharge.EntityType = "Tenant"
        RecurringCharge.EntityKeyID = TenantID
        RecurringCharge.UnitID = UnitID
        RecurringCharge.Frequency = 1
        RecurringCharge.ChargeTypeID = ChargeTypeID
        RecurringCharge.Amount = Amount
        RecurringCharge.Comment = Comment
        ' Same date sentinels as the add methods: Date.MinValue leaves FromDate unset and
        ' Date.MaxValue leaves ToDate unset.
        If FromDate <> Nothing Then
            RecurringCharge.FromDate = FromDate
        End If
        If ToDate <> Date.MaxValue Then
            RecurringCharge.ToDate = ToDate
        End If

        JSONContent = Newtonsoft.Json.JsonConvert.SerializeObject(RecurringCharge)
        RelativePath = "/Tenants/" & TenantID.ToString & "/RecurringCharges"
        RMResponse = RMHelper.PostRentManagerData(RestURL, APIToken, RelativePath, JSONContent)

        PFResponse.ProcessRMAPIError(RMResponse, False)

        Return PFResponse

    End Function

    ''' <summary>
    ''' Reads straight from the database through MySQLHelper rather than the REST API, and returns
    ''' whatever DataTable GetDataTable builds.
    ''' </summary>
    Public Function GetRecurringChargesForTenant(ByVal ConnectionString As String, ByVal TenantID As Integer) As DataTable

        Dim DAL As New MySQLHelper
        Dim sSQL As String

        'Pull the Recurring Charges of this Tenant (EntityTypeID = 1)
        'Join the Recurring Charges with Entities, SubEntities, Accounts and ChargeTypes using the associated keys/IDs
        sSQL = "SELECT RC.RecurringChargeID, E.EntityID as PropertyID, S.SubEntityID as UnitID, A.AccountID as TenantID, CT.ChargeTypeID, E.ShortName, S.Name AS Unit, A.Name AS Tenant, CT.Name As ChargeType, RC.FromDate, RC.ToDate, RC.Amount, RC.Comment " _
                & "From RecurringCharges RC " _
                & "INNER Join Accounts A ON RC.EntityKeyID = A.AccountID " _
                & "INNER Join SubEntities S ON RC.SubEntityID = S.SubEntityID " _
                & "INNER Join Entities E ON S.EntityID = E.EntityID " _
                & "INNER Join ChargeTypes CT ON RC.ChargeTypeID = CT.ChargeTypeID " _
                & "WHERE RC.EntityTypeID = 1 And A.AccountID = " & TenantID.ToString & " " _
                & "ORDER BY A.AccountID, E.EntityID, s.SubEntityID, RC.FromDate, RC.ToDate "

        Return DAL.GetDataTable(ConnectionString, sSQL)

    End Function
    ''' <summary>
    ''' Finds tenants that have a contact whose last name contains the given text. It returns only
    ''' each tenant's ID and name; a Nothing name is searched as empty text.
    ''' </summary>
    Public Function GetResidentsForContactLastName(ByVal RestURL As String, ByVal APIToken As String, ByVal ContactLastName As String) As PFDataResponse

        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        Dim dtTenants As DataTable = New DataTable

        ' ContactLastName is URL-encoded before it is appended, so characters such as &, #, comma
        ' or semicolon are sent as part of the search text.
        RelativePath = "/Tenants?embeds=Leases.Unit,Property&filters=Contacts.LastName,ct," & Uri.EscapeDataString(If(ContactLastName, String.Empty))
        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        PFResponse.ProcessRMAPIError(RMResponse, False)

        ' The table gets its two columns even on failure, and it is attached to the response on
        ' every path. Callers therefore always receive a table, which is empty when the call fails
        ' or nothing matches.
        dtTenants.Columns.Add("TenantID", Type.GetType("System.Int32"))
        dtTenants.Columns.Add("TenantName", Type.GetType("System.String"))

        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RMResponse.ReturnData) Then
            'Parse the Return Data into a JSON array
            Dim rJSONArray As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(RMResponse.ReturnData)

            For Each jTenant As Newtonsoft.Json.Linq.JToken In rJSONArray

                ' One row per element of the returned array, holding that tenant's TenantID and
                ' Name.
                Dim r As DataRow = dtTenants.NewRow
                r("TenantID") = jTenant("TenantID")
                r("TenantName") = jTenant("Name")
                dtTenants.Rows.Add(r)

            Next
        End If

        PFResponse.ReturnDataAsDataTable = dtTenants
        Return PFResponse

    End Function
    ''' <summary>
    ''' Overload without a date: it asks the tenant's Balance endpoint directly and returns the
    ''' whole response instead of a Decimal.
    ''' </summary>
    Public Function GetTenantBalance(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer) As PFDataResponse
        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        RelativePath = "/Tenants/" & TenantID.ToString & "/Balance"

        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        PFResponse.ProcessRMAPIError(RMResponse, False)

        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RMResponse.ReturnData) Then
            ' The body must look numeric to be converted: a body of 125.50 gives 125.50, while any
            ' non-numeric body stores zero. On failure ReturnDataAsDecimal is not touched.
            If IsNumeric(RMResponse.ReturnData) Then PFResponse.ReturnDataAsDecimal = Convert.ToDecimal(RMResponse.ReturnData) Else PFResponse.ReturnDataAsDecimal = Decimal.Zero
        End If

        Return PFResponse
    End Function
    ''' <summary>
    ''' This functions gets the Phone Number(s) from the REST Contacts associated with a Tenant
    ''' </summary>
    ''' <param name="RestURL">The Rest Base URL to connect to the REST API</param>
    ''' <param name="APIToken">The API Token used to access the REST API</param>
    ''' <param name="TenantID">The Tenant ID of interest</param>
    ''' <param name="PrimaryContactOnly">An optional True/False indicating if only the ContactID and PhoneNumber(s) associated with the Tenant should be returned. Default is False (All Contacts).</param>
    Function GetPhoneNumbersForTenant(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer, Optional ByVal PrimaryContactOnly As Boolean = False, Optional ByVal PrimaryPhoneNumberOnly As Boolean = False _
                                      , Optional ByVal TextableNumbersOnly As Boolean = False _
                                      ) _
        As DataTable
        ' Returns the DataTable itself, so any error recorded in PFResponse is not passed back. A
        ' failed call yields the typed table with no rows.
        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        Dim dtContacts As DataTable = New DataTable

        ' The fields option limits the returned members to those copied below. PrimaryContactOnly
        ' adds a filter to the request, while PrimaryPhoneNumberOnly and TextableNumbersOnly are
        ' applied in the loop after the data arrives.
        RelativePath = "/Tenants/" & TenantID.ToString & "/Contacts?embeds=PhoneNumbers,Tenant&fields=Tenant.TenantID,Tenant.Name,ContactID,FirstName,LastName,IsPrimary,PhoneNumbers.PhoneNumberID,PhoneNumbers.PhoneNumber,PhoneNumbers.StrippedPhoneNumber,PhoneNumbers.IsPrimary,PhoneNumbers.IsTextReady" & If(PrimaryContactOnly, "&filters=IsPrimary,eq,true", String.Empty)
        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        PFResponse.ProcessRMAPIError(RMResponse, False)

        dtContacts.Columns.Add("AccountID", Type.GetType("System.Int32"))
        dtContacts.Columns.Add("TenantName", Type.GetType("System.String"))
        dtContacts.Columns.Add("ContactID", Type.GetType("System.Int32"))
        dtContacts.Columns.Add("ContactFirstName", Type.GetType("System.String"))
        dtContacts.Columns.Add("ContactLastName", Type.GetType("System.String"))
        dtContacts.Columns.Add("ContactIsPrimary", Type.GetType("System.Boolean"))
        dtContacts.Columns.Add("PhoneNumberID", Type.GetType("System.Int32"))
        dtContacts.Columns.Add("PhoneNumber", Type.GetType("System.String"))
        dtContacts.Columns.Add("StrippedPhoneNumber", Type.GetType("System.String"))
        dtContacts.Columns.Add("PhoneNumberIsPrimary", Type.GetType("System.Boolean"))
        dtContacts.Columns.Add("IsTextReady", Type.GetType("System.Boolean"))

        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RMResponse.ReturnData) Then
            'Parse the Return Data into a JSON array
            Dim jsonContacts As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(RMResponse.ReturnData)
            For Each jContact As Newtonsoft.Json.Linq.JObject In jsonContacts
                ' A contact without a PhoneNumbers array adds no rows, so a contact with no
                ' numbers does not appear in the result at all.
                Dim jsonPhoneNumbers As Newtonsoft.Json.Linq.JArray = CType(jContact("PhoneNumbers"), Newtonsoft.Json.Linq.JArray)

                If Not IsNothing(jsonPhoneNumbers) Then
                    'Get embedded Tenant of which this Contact is a member
                    Dim jsonParentTenant As Newtonsoft.Json.Linq.JObject = CType(jContact("Tenant"), Newtonsoft.Json.Linq.JObject)
                    'Deserialize the PhoneNumbers for each contact into JObjects
                    'associate the ContactID and Name with the PhoneNumbers
                    For Each jPhoneNumber As Newtonsoft.Json.Linq.JObject In jsonPhoneNumbers
                        'Continue For either the PhoneNumber is not primary 
                        'or we can only text to those numbers and this one is not text-enabled
                        If PrimaryPhoneNumberOnly And Not Convert.ToBoolean(jPhoneNumber("IsPrimary")) Then Continue For
                        ' Convert.ToBoolean of a missing flag gives False, so with either option
                        ' set a number lacking that flag is skipped. Example: with both options
                        ' on, a primary number that is not text-ready is dropped.
                        If TextableNumbersOnly And Not Convert.ToBoolean(jPhoneNumber("IsTextReady")) Then Continue For

                        ' Each row pairs one phone number with its contact and tenant, so a
                        ' contact with three kept numbers yields three rows that repeat its name
                        ' fields.
                        Dim r As DataRow = dtContacts.NewRow
                        r("ContactID") = jContact("ContactID")
                        r("ContactFirstName") = jContact("FirstName")
                        r("ContactLastName") = jContact("LastName")
                        r("ContactIsPrimary") = jContact("IsPrimary")
                        r("AccountID") = jsonParentTenant("TenantID")
                        r("TenantName") = jsonParentTenant("Name")
                        r("PhoneNumberID") = jPhoneNumber("PhoneNumberID")
                        r("PhoneNumber") = jPhoneNumber("PhoneNumber")
                        r("StrippedPhoneNumber") = jPhoneNumber("StrippedPhoneNumber")
                        r("PhoneNumberIsPrimary") = jPhoneNumber("IsPrimary")
                        r("IsTextReady") = jPhoneNumber("IsTextReady")
                        dtContacts.Rows.Add(r)
                    Next
                End If
            Next
        End If

        Return dtContacts
    End Function
    ''' <summary>
    ''' This functions gets the Name and Email Addresses from the REST Contacts associated with a Tenant
    ''' </summary>
    ''' <param name="RestURL">The Rest Base URL to connect to the REST API</param>
    ''' <param name="APIToken">The API Token used to access the REST API</param>
    ''' <param name="TenantID">The Tenant ID of interest</param>
    ''' <param name="PrimaryContactOnly">An optional True/False indicating if only the Email Addresses for the primary Contact of the Tenant should be returned. Default is False (All Contacts).</param>
    Function GetEmailAddressesForTenant(ByVal RestURL As String, ByVal APIToken As String, ByVal TenantID As Integer, Optional ByVal PrimaryContactOnly As Boolean = False) As DataTable
        ' As with phone numbers, only the table is returned, and an API error leaves it with no
        ' rows.
        Dim RMHelper As New RentManagerAPIHelper()
        Dim RelativePath As String
        Dim RMResponse As RMAPIResponse
        Dim PFResponse As New PFDataResponse

        Dim dtEmails As DataTable = New DataTable

        'Get all of the Contacts for this Tenant since we only need their Email
        RelativePath = "/Tenants/" & TenantID.ToString & "/Contacts?filters=Email,ct,@" & If(PrimaryContactOnly, ";IsPrimary,eq,true", String.Empty) & "&fields=ContactID,Email,FirstName,IsPrimary,LastName,ParentID"
        ' The filter keeps only contacts whose Email contains an @ sign. With PrimaryContactOnly,
        ' a second IsPrimary filter is joined to it by a semicolon in the same filters value.
        RMResponse = RMHelper.GetRentManagerData(RestURL, APIToken, RelativePath)
        PFResponse.ProcessRMAPIError(RMResponse, False)

        dtEmails.Columns.Add("ContactID", Type.GetType("System.Int32"))
        dtEmails.Columns.Add("Email", Type.GetType("System.String"))
        dtEmails.Columns.Add("FirstName", Type.GetType("System.String"))
        dtEmails.Columns.Add("LastName", Type.GetType("System.String"))
        dtEmails.Columns.Add("IsPrimary", Type.GetType("System.Boolean"))
        dtEmails.Columns.Add("TenantID", Type.GetType("System.Int32"))

        If PFResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(RMResponse.ReturnData) Then
            'Parse the Return Data into a JSON array
            Dim json As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(RMResponse.ReturnData)
            ' One row per returned contact; the TenantID column is filled from the contact's
            ' ParentID.
            For Each jContact As Newtonsoft.Json.Linq.JObject In json
                Dim r As DataRow = dtEmails.NewRow
                r("ContactID") = jContact("ContactID")
                r("Email") = jContact("Email")
                r("LastName") = jContact("LastName")
                r("FirstName") = jContact("FirstName")
                r("IsPrimary") = jContact("IsPrimary")
                r("TenantID") = jContact("ParentID")
                dtEmails.Rows.Add(r)
            Next
        End If
        Return dtEmails
    End Function
End Class
