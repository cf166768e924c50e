Public Class Credit
    Public Property CreditID As Integer
    Public Property ID As Integer
    Public Property AccountID As Integer
    Public Property UnitID As Integer
    Public Property PropertyID As Integer
    Public Property ChargeTypeID As Integer
    Public Property Amount As Decimal
    Public Property AmountAllocated As Decimal
    Public Property Comment As String
    Public Property Reference As String
    Public Property TransactionDate As Date
    Public Property TransactionType As String
    Public Property AccountType As String
    Public Property IsFullyAllocated As Boolean

    Public Property Tenant As Tenants
    Public Property ChargeType As ChargeType
    Public Property Allocations As List(Of Allocation)

    ''' <summary>
    ''' The whole object is serialized, including Tenant, ChargeType and Allocations. FieldsToSave
    ''' is passed as the fields query to limit what the API stores. Only the error status comes
    ''' back, and this object is not updated.
    ''' </summary>
    Public Function EditCredit(RestURL As String, APIToken As String, FieldsToSave As String) As PFDataResponse
        'This function will create a new Credit.
        Dim DataManager As New PFDataResponse
        Dim RMRes As RMAPIResponse
        Dim RMAPI As New RentManagerAPIHelper

        Dim strPostData As String
        Dim JsonSettings As New Newtonsoft.Json.JsonSerializerSettings
        ' With Unspecified, dates are written without converting to UTC or adding an offset, so
        ' TransactionDate goes out as the same calendar value.
        JsonSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified
        strPostData = Newtonsoft.Json.JsonConvert.SerializeObject(Me, JsonSettings)

        Dim RMURL As String = "/Credits?fields=" & FieldsToSave

        RMRes = RMAPI.PostRentManagerData(RestURL, APIToken, RMURL, strPostData)
        DataManager.ProcessRMAPIError(RMRes, False)

        Return DataManager
    End Function


    ''' <summary>
    ''' The whole list is posted in one request, and success or failure is reported as a single
    ''' response. No state of this instance is used.
    ''' </summary>
    Public Function CreateCredits(RestURL As String, APIToken As String, Credits As List(Of Credit)) As PFDataResponse
        'this function will create new credits via the API.
        Dim RMAPI As New RentManagerAPIHelper
        Dim DataManager As New PFDataResponse
        Dim RMURL As String = "/Credits"
        Dim RMRes As RMAPIResponse

        Dim strJSONData As String
        Dim JsonSettings As New Newtonsoft.Json.JsonSerializerSettings
        JsonSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified


        strJSONData = Newtonsoft.Json.JsonConvert.SerializeObject(Credits, JsonSettings)

        RMRes = RMAPI.PostRentManagerData(RestURL, APIToken, RMURL, strJSONData)
        DataManager.ProcessRMAPIError(RMRes, False)
        Return DataManager
    End Function


    Public Function AllocateToCharges(RestURL As String, APIToken As String, CreditID As Integer, Allocations As List(Of Allocation)) As PFDataResponse
        'This function is used to allocate existing Credits against charges.
        Dim RMAPI As New RentManagerAPIHelper
        Dim DataManager As New PFDataResponse
        ' The URL uses the CreditID parameter, not this object's CreditID.
        Dim RMURL As String = "/Credits/" & CreditID.ToString & "/Allocations"
        Dim RMRes As RMAPIResponse

        Dim strJSONData As String
        Dim JsonSettings As New Newtonsoft.Json.JsonSerializerSettings
        JsonSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified


        strJSONData = Newtonsoft.Json.JsonConvert.SerializeObject(Allocations, JsonSettings)

        RMRes = RMAPI.PostRentManagerData(RestURL, APIToken, RMURL, strJSONData)
        DataManager.ProcessRMAPIError(RMRes, False)
        Return DataManager
    End Function

    Public Function GetCredits(RestURL As String, APIToken As String, Filter As CreditFilterParameters) As PFDataResponse(Of Credit)
        'This function will recall all Credits based on the filter parameters provided. 
        Dim RMAPI As New RentManagerAPIHelper
        Dim DataManager As PFDataResponse(Of Credit)

        Dim FilterByCreditIDs As String = String.Empty
        ' Each clause ends with ";" and is left out when its list is Nothing or empty. For
        ' example, CreditIDs {3,7} gives "ID,in,(3,7);".
        If Filter.CreditIDs IsNot Nothing AndAlso Filter.CreditIDs.Count > 0 Then
            FilterByCreditIDs = "ID,in,(" & String.Join(",", (From x In Filter.CreditIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim FilterByAccountIDs As String = String.Empty
        If Filter.AccountIDs IsNot Nothing AndAlso Filter.AccountIDs.Count > 0 Then
            FilterByAccountIDs = "AccountID,in,(" & String.Join(",", (From x In Filter.AccountIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim FilterByChargeTypeIDs As String = String.Empty
        If Filter.ChargeTypeIDs IsNot Nothing AndAlso Filter.ChargeTypeIDs.Count > 0 Then
            FilterByChargeTypeIDs = "ChargeTypeID,in,(" & String.Join(",", (From x In Filter.ChargeTypeIDs Select s = x.ToString).ToArray) & ");"
        End If

        Dim FilterByFromDate As String = String.Empty
        ' A Date left at its default is Date.MinValue, which counts as unset here. Only the date
        ' part is sent, so ToDate covers that whole day at most.
        If Filter.FromDate <> Nothing Then
            FilterByFromDate = "TransactionDate,ge," & Filter.FromDate.ToString("yyyy-MM-dd") & ";"
        End If
        Dim FilterByToDate As String = String.Empty
        If Filter.ToDate <> Nothing Then
            FilterByToDate = "TransactionDate,le," & Filter.ToDate.ToString("yyyy-MM-dd") & ";"
        End If
        Dim FilterByIsFullyAllocated As String = String.Empty
        ' A nullable left as Nothing adds no clause. Otherwise ToString gives "True" or "False".
        If IsNothing(Filter.IsFullyAllocated) = False Then
            FilterByIsFullyAllocated = "IsFullyAllocated,eq," & Filter.IsFullyAllocated.ToString & ";"
        End If

        Dim FilterExpression As String = FilterByFromDate & FilterByToDate & FilterByCreditIDs & FilterByChargeTypeIDs & FilterByIsFullyAllocated & FilterByAccountIDs
        ' This removes the trailing separator. With no filters set, the expression is empty.
        FilterExpression = FilterExpression.TrimEnd(";")


        ' The Allocations fields are also requested when only IncludeAllocationChargeInfo is set,
        ' because the Charge fields are nested under Allocations.
        Dim Fields As String = "ID,CreditID,AccountID,ChargeTypeID,TransactionType,TransactionDate,PropertyID,UnitID,AmountAllocated,IsFullyAllocated,AccountType,Reference,Comment,Amount," &
                                    If(Filter.IncludeTenantInfo = True, "Tenant(TenantID,TenantDisplayID,Name),", String.Empty) & If(Filter.IncludeChargeTypeInfo = True, "ChargeType(ChargeTypeID,Name),", String.Empty) &
                                    If((Filter.IncludeAllocationInfo = True Or Filter.IncludeAllocationChargeInfo = True), "Allocations(AllocationID,ChargeID,AppliedCreditID,PropertyID,Amount,CreditID,DebitID,AllocationType),", String.Empty) &
                                    If(Filter.IncludeAllocationChargeInfo = True, "Allocations.Charge.ChargeID,Allocations.Charge.ChargeTypeID,Allocations.Charge.AccountID,Allocations.Charge.AccountType,Allocations.Charge.Amount,Allocations.Charge.AmountAllocated,Allocations.Charge.IsFullyAllocated,Allocations.Charge.TransactionDate,Allocations.Charge.PropertyID,", String.Empty)

        Fields = Fields.TrimEnd(",")


        Dim Embeds As String = String.Empty
        ' Every nested object named in Fields needs a matching embed, or its fields have nothing
        ' to come from. "Allocations" is added whenever either allocation flag is set.
        Embeds = If(Filter.IncludeTenantInfo = True, "Tenant,", String.Empty) & If(Filter.IncludeAllocationChargeInfo = True, "Allocations.Charge,", String.Empty) & If(Filter.IncludeChargeTypeInfo = True, "ChargeType,", String.Empty) & If((Filter.IncludeAllocationInfo = True Or Filter.IncludeAllocationChargeInfo = True), "Allocations", String.Empty)
        Embeds = Embeds.TrimEnd(",")


        Dim RMURL As String = "/Credits/Search"
        Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel()
        With GetOptions
            .Embeds = Embeds
            .FilterExpression = FilterExpression
            .Fields = Fields
            .PageNumber = -1 'This indicates to get all records across all pages.
            .PageSize = -1 'When set to a value less than zero, this sets the optional page_size parameter to the URL it will then use the maximum page size for optimal efficiency of paged data access.
        End With


        DataManager = RMAPI.PostRentManagerData(Of Credit)(RestURL, APIToken, RMURL, GetOptions)

        Return DataManager
    End Function

    Public Function DeleteCredit(RestURL As String, APIToken As String, CreditID As Integer, Optional AllocatePrePays As Boolean = False, Optional IgnoreHardClose As Boolean = False) As PFDataResponse
        Dim DataManager As New PFDataResponse
        Dim RMRes As RMAPIResponse
        Dim RMAPI As New RentManagerAPIHelper

        ' Both delete options are always sent. For example, the defaults give
        ' "/Credits/12?deleteOptions=AllocatePrePays,False;IgnoreHardClose,False".
        Dim RMURL As String = "/Credits/" & CreditID.ToString() &
                              "?deleteOptions=AllocatePrePays," & AllocatePrePays.ToString() & ";IgnoreHardClose," & IgnoreHardClose.ToString()

        RMRes = RMAPI.DeleteRentManagerData(RestURL, APIToken, RMURL)
        DataManager.ProcessRMAPIError(RMRes, False)

        Return DataManager
    End Function

    ''' <summary>
    ''' The dates default to Date.MinValue, which GetCredits treats as no date filter. Nothing or
    ''' empty lists add no clause.
    ''' </summary>
    Public Class CreditFilterParameters
        Public Property FromDate As Date = Nothing
        Public Property ToDate As Date = Nothing
        Public Property AccountIDs As List(Of Integer)
        Public Property CreditIDs As List(Of Integer)
        Public Property ChargeTypeIDs As List(Of Integer)
        Public Property IncludeTenantInfo As Boolean
        Public Property IncludeChargeTypeInfo As Boolean
        Public Property IncludeAllocationInfo As Boolean
        Public Property IncludeAllocationChargeInfo As Boolean
        Public Property IsFullyAllocated As Boolean?
    End Class
End Class
