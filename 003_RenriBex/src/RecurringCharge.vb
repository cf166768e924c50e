' Models a recurring charge with its credit allocations and an optional embedded charge type and
' tenant, and sends lists of these to the Rent Manager API through RentManagerAPIHelper. The
' create and edit methods serialize the whole list to JSON, post it, and pass the raw API response
' to PFDataResponse.ProcessRMAPIError, so callers read the outcome from one object.
' GetRecurringCharges builds three strings from a GetRecurringChargesParms: a semicolon-separated
' filter expression, a field list and an embed list. It then posts them as search options to the
' search endpoint. The nested classes are the payload and filter shapes these methods use.
Imports Newtonsoft.Json
Public Class RecurringCharge
    Public Property RecurringChargeID As Integer
    Public Property EntityType As String
    Public Property EntityKeyID As Integer
    Public Property UnitID As Integer
    Public Property Frequency As Integer
    Public Property ChargeTypeID As Integer
    Public Property Amount As Decimal
    Public Property Comment As String
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property MetaTag As String
    ''' <summary>
    ''' Starts as an empty list, so callers can Add without a null check, and Newtonsoft writes an
    ''' empty array rather than null.
    ''' </summary>
    Public Property CreditAllocations As New List(Of CreditAllocation)
    Public Property ChargeType As ChargeType
    Public Property Tenant As Tenants

    Public Function CreateRecurringCharges(RestURL As String, APIToken As String, RecurringCharges As List(Of RecurringCharge)) As PFDataResponse
        'Used to create initial recurring charges from a migration
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        ' Unspecified zone handling writes FromDate and ToDate without a time-zone offset or UTC
        ' marker, whatever Kind the Date values carry.
        Dim DateTimeHandling As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings() With {.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified}

        Dim RMAPIResponse As RMAPIResponse
        Dim Endpoint As String = "/RecurringCharges"

        ' The whole list goes in one request body, so an empty list still posts an empty JSON
        ' array.
        Dim JSonString As String = JsonConvert.SerializeObject(RecurringCharges, DateTimeHandling)
        RMAPIResponse = RentManagerAPIHelper.PostRentManagerData(RestURL, APIToken, Endpoint, JSonString)
        'Test for error
        PFDataResponse.ProcessRMAPIError(RMAPIResponse, False)

        Return PFDataResponse
    End Function

    Public Function EditRecurringCharges(RestURL As String, APIToken As String, RecurringCharges As List(Of RecurringCharge), FieldsToSave As String) As PFDataResponse
        'Used to modify recurring charges from a migration
        Dim PFDataResponse As New PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim RMAPIResponse As RMAPIResponse
        Dim Endpoint As String
        Dim DateTimeHandling As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings() With {.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified}

        Dim JSonString As String = JsonConvert.SerializeObject(RecurringCharges, DateTimeHandling)
        ' FieldsToSave is appended as written, with no encoding; for example, "Amount,Comment"
        ' gives "/RecurringCharges?fields=Amount,Comment".
        Endpoint = String.Concat("/RecurringCharges?fields=", FieldsToSave)
        RMAPIResponse = RentManagerAPIHelper.PostRentManagerData(RestURL, APIToken, Endpoint, JSonString)

        'Test for error
        PFDataResponse.ProcessRMAPIError(RMAPIResponse, False)

        Return PFDataResponse
    End Function
    Public Class MoveInModel
        Public Property ChargeTypeID As Integer
        Public Property UnitID As Integer
        Public Property Amount As Decimal
        Public Property Comment As String
        Public Property Frequency As Integer 'Use rentManagerAPIHelper.Frequency
        Public Property FromDate As Date
        Public Property ToDate As Date

    End Class

    Public Class CreditAllocation
        Public Property RecurringCreditAllocationID As Integer
        Public Property RecurringChargeID As Integer
        Public Property ChargeTypeID As Integer
        Public Property Amount As Decimal

    End Class

    ''' <summary>
    ''' Every member is optional: a null or empty list, a null EntityType or an unset ActiveAsOfDate
    ''' adds nothing to the search expression, and if all are unset the filter is an empty string.
    ''' </summary>
    Public Class GetRecurringChargesParms
        Public Property RecurringChargeIDs As List(Of Integer)
        Public Property ChargeTypeIDs As List(Of Integer)
        Public Property EntityKeyIDs As List(Of Integer)
        Public Property EntityType As RentManagerAPIHelper.EntityType?
        ''' <summary>
        ''' Nothing for a Date is Date.MinValue, which GetRecurringCharges treats as no date filter,
        ''' so that exact date can never be filtered on.
        ''' </summary>
        Public Property ActiveAsOfDate As Date = Nothing
        Public Property TenantStatuses As List(Of String)
        Public Property IncludeChargeType As Boolean
        Public Property IncludeTenant As Boolean

    End Class


    Public Function GetRecurringCharges(RestURL As String, APIToken As String, Filter As GetRecurringChargesParms) As PFDataResponse(Of RecurringCharge)

        'Create filter
        Dim FilterRecurringChargeIDs As String = String.Empty
        ' Each list filter becomes "Field,in,(a,b,...);" only when the list has items, e.g. IDs 5
        ' and 9 give "RecurringChargeID,in,(5,9);". Every clause ends in ";" and the final one is
        ' trimmed after all clauses are joined.
        If Not Filter.RecurringChargeIDs Is Nothing AndAlso Filter.RecurringChargeIDs.Count > 0 Then
            FilterRecurringChargeIDs = String.Concat("RecurringChargeID,in,(", String.Join(",", Filter.RecurringChargeIDs.Select(Function(x) x.ToString).ToArray), ");")
        End If

        Dim FilterChargeTypeIDs As String = String.Empty
        If Not Filter.ChargeTypeIDs Is Nothing AndAlso Filter.ChargeTypeIDs.Count > 0 Then
            FilterChargeTypeIDs = String.Concat("ChargeTypeID,in,(", String.Join(",", Filter.ChargeTypeIDs.Select(Function(x) x.ToString).ToArray), ");")
        End If

        Dim FilterEntityKeyIDs As String = String.Empty
        If Not Filter.EntityKeyIDs Is Nothing AndAlso Filter.EntityKeyIDs.Count > 0 Then
            FilterEntityKeyIDs = String.Concat("EntityKeyID,in,(", String.Join(",", Filter.EntityKeyIDs.Select(Function(x) x.ToString).ToArray), ");")
        End If

        Dim FilterEntityType As String = String.Empty
        If Not Filter.EntityType Is Nothing Then
            FilterEntityType = "EntityType,eq," & Filter.EntityType & ";"
        End If

        Dim FilterActiveAsOfDate As String = String.Empty
        If Not Filter.ActiveAsOfDate = Nothing Then
            ' Both clauses use the same date formatted as year-month-day: FromDate is compared
            ' with len and ToDate with gen against that one day.
            FilterActiveAsOfDate = "FromDate,len," & Filter.ActiveAsOfDate.ToString("yyyy-MM-dd") & ";" &
            "ToDate,gen," & Filter.ActiveAsOfDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim FilterTenantStatuses As String = String.Empty
        If Not Filter.TenantStatuses Is Nothing AndAlso Filter.TenantStatuses.Count > 0 Then
            ' Statuses are joined exactly as given, with no quoting, so a status containing a
            ' comma would split into two values.
            FilterTenantStatuses = String.Concat("Tenant.Status,in,(", String.Join(",", Filter.TenantStatuses.Select(Function(x) x).ToArray), ");")
        End If

        'Create filter
        Dim Filters As String = String.Concat(FilterRecurringChargeIDs,
                                              FilterChargeTypeIDs,
                                              FilterEntityKeyIDs,
                                              FilterEntityType,
                                              FilterActiveAsOfDate,
                                              FilterTenantStatuses
                                              ).TrimEnd(";")

        'Build fields 
        Dim Fields As String =
            "RecurringChargeID,EntityType,EntityKeyID,Frequency,ChargeTypeID,Amount,Comment,FromDate,ToDate," &
            If(Filter.IncludeChargeType, "ChargeType(ChargeTypeID,Name,Description,GLAccountID,DefaultAmount),", String.Empty) &
            If(Filter.IncludeTenant, "Tenant(TenantID,TenantDisplayID,FirstName,LastName),", String.Empty)

        ' Every optional part ends in a comma, so one trim removes the last comma whichever
        ' includes are set; with neither set, the string ends "ToDate," and becomes "ToDate".
        Fields = Fields.TrimEnd(",")

        'Build embeds 
        Dim Embeds As String =
            If(Filter.IncludeChargeType, "ChargeType,", String.Empty) &
            If(Filter.IncludeTenant, "Tenant", String.Empty)

        ' With only IncludeChargeType set, "ChargeType," trims to "ChargeType"; with neither flag
        ' set, Embeds stays empty.
        Embeds = Embeds.TrimEnd(",")

        Dim Endpoint As String = "/RecurringCharges/Search"

        Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel With {.Embeds = Embeds, .FilterExpression = Filters, .Fields = Fields, .PageNumber = -1, .PageSize = -1}

        'Get results
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        ' The generic overload already returns a typed PFDataResponse, so no separate error
        ' processing happens here, unlike in the create and edit methods.
        Dim Results As PFDataResponse(Of RecurringCharge) = RentManagerAPIHelper.PostRentManagerData(Of RecurringCharge)(RestURL, APIToken, Endpoint, GetOptions)

        Return Results

    End Function
End Class
