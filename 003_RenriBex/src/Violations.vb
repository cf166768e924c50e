Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Newtonsoft.Json

''' <summary>
''' A violation record, with its search and history-note requests. Related objects such as
''' Property and Tenant are requested only when the matching Include flag is set.
''' </summary>
Public Class Violations
    Public Property ViolationID As Integer

    Public Property PropertyID As Integer

    Public Property [Property] As Properties

    Public Property UnitID As Integer

    Public Property Unit As Units

    Public Property TenantID As Integer

    Public Property Tenant As Tenants

    Public Property ViolationCodeID As Integer

    Public Property ViolationCode As ViolationCodes

    Public Property ViolationCategoryID As Integer

    Public Property ViolationCategory As ViolationCategories

    Public Property ViolationDate As Date

    Public Property CurrentStage As ViolationStage

    Public Property Description As String

    Public Property ResolveAction As String

    Public Property CCRReference As String

    Public Property InternalNotes As String

    Public Property CloseDate As Date

    Public Property IsClosed As Boolean

    ''' <summary>
    ''' Builds one search request. Parms is changed in place, so setting IncludeTenantAddresses
    ''' also sets IncludeTenant on the caller's object.
    ''' </summary>
    Public Function GetViolations(RestURL As String, APIToken As String, Parms As Violations.GetViolationsParms) As PFDataResponse(Of Violations)
        ' Addresses are requested through the Tenant field block and the Tenant embed, so
        ' Tenant must be included whenever addresses are.
        If Parms.IncludeTenantAddresses = True Then
            Parms.IncludeTenant = True
        End If

        Dim IDFilter As String = String.Empty
        ' A null or empty ID list adds no clause, so it does not narrow the search. IDs 5 and
        ' 9 give "ViolationID,in,(5,9);".
        If Parms.ViolationIDs IsNot Nothing AndAlso Parms.ViolationIDs.Count > 0 Then
            IDFilter = String.Format("ViolationID,in,({0});", String.Join(",", Parms.ViolationIDs.Select(Function(x) x.ToString).ToArray()))
        End If

        Dim CategoryIDFilter As String = String.Empty
        If Parms.ViolationCategoryIDs IsNot Nothing AndAlso Parms.ViolationCategoryIDs.Count > 0 Then
            CategoryIDFilter = String.Format("ViolationCategoryID,in,({0});", String.Join(",", Parms.ViolationCategoryIDs.Select(Function(x) x.ToString).ToArray()))
        End If

        Dim PropertyIDFilter As String = String.Empty
        If Parms.PropertyIDs IsNot Nothing AndAlso Parms.PropertyIDs.Count > 0 Then
            PropertyIDFilter = String.Format("PropertyID,in,({0});", String.Join(",", Parms.PropertyIDs.Select(Function(x) x.ToString).ToArray()))
        End If


        Dim FromViolationDateFilter As String = String.Empty
        ' An unset Date equals Nothing, its default value, so this filter is skipped. Only the
        ' day is sent, and any time of day is dropped.
        If Parms.FromViolationDate <> Nothing Then
            FromViolationDateFilter = String.Format("ViolationDate,ge,{0};", Parms.FromViolationDate.ToString("yyyy-MM-dd"))
        End If

        Dim ToViolationDateFilter As String = String.Empty
        If Parms.ToViolationDate <> Nothing Then
            ' The end date is inclusive. A To date of the 15th is sent as "lt" the 16th, so
            ' the whole 15th matches. Date.MaxValue here would make AddDays throw.
            ToViolationDateFilter = String.Format("ViolationDate,lt,{0};", Parms.ToViolationDate.AddDays(1).ToString("yyyy-MM-dd"))
        End If

        Dim FromCurrentStageDueDateFilter As String = String.Empty
        If Parms.FromCurrentStageDueDate <> Nothing Then
            ' These follow the same rules as the violation date filters, applied to the
            ' current stage's due date.
            FromCurrentStageDueDateFilter = String.Format("CurrentStage.DueDate,ge,{0};", Parms.FromCurrentStageDueDate.ToString("yyyy-MM-dd"))
        End If

        Dim ToCurrentStageDueDateFilter As String = String.Empty
        If Parms.ToCurrentStageDueDate <> Nothing Then
            ToCurrentStageDueDateFilter = String.Format("CurrentStage.DueDate,lt,{0};", Parms.ToCurrentStageDueDate.AddDays(1).ToString("yyyy-MM-dd"))
        End If

        Dim ClosedFilter As String = String.Empty
        ' If IsClosed is left Nothing, the clause is skipped. Otherwise True or False is sent
        ' as text.
        If Not IsNothing(Parms.IsClosed) Then
            ClosedFilter = String.Format("IsClosed,eq,{0};", Parms.IsClosed.ToString)
        End If

        ' The clauses are joined with no separator because each one already ends in a
        ' semicolon. Only the last semicolon is trimmed.
        Dim FilterExpression As String = String.Concat(IDFilter,
                                      CategoryIDFilter,
                                      PropertyIDFilter,
                                      FromViolationDateFilter,
                                      ToViolationDateFilter,
                                      FromCurrentStageDueDateFilter,
                                      ToCurrentStageDueDateFilter,
                                      ClosedFilter).TrimEnd(";"c)

        ' Each Include flag adds a field block here and a matching entry in Embeds. Keep both
        ' lists in step when adding or removing a flag.
        Dim Fields As String = String.Concat("ViolationID,PropertyID,UnitID,TenantID,ViolationCodeID,ViolationCategoryID,ViolationDate,Description,ResolveAction,CCRReference,InternalNotes,CloseDate,IsClosed,",
                                    If(Parms.IncludeProperty, "Property(PropertyID,Name,ShortName,IsActive),", String.Empty),
                                    If(Parms.IncludeUnit, "Unit(UnitID,Name,UnitTypeID),", String.Empty),
                                    If(Parms.IncludeTenant, String.Format("Tenant(TenantID,TenantDisplayID,Name,FirstName,LastName,ColorID,Status,LastNameFirstName{0}),",
                                                                        If(Parms.IncludeTenantAddresses, ",Addresses.AddressID,Addresses.AddressTypeID,Addresses.Address,Addresses.Street,Addresses.City,Addresses.State,Addresses.PostalCode,Addresses.IsPrimary,Addresses.ParentID,Addresses.ParentType", String.Empty)), String.Empty),
                                    If(Parms.IncludeViolationCode, "ViolationCode(ViolationCodeID,ViolationCodeGroupID,Code,ViolationCategoryID,IsActive,LetterTemplateID,ChargeTypeID,CCRReference),", String.Empty),
                                    If(Parms.IncludeViolationCategory, "ViolationCategory(ViolationCategoryID,Name,Description,IsActive),", String.Empty),
                                    If(Parms.IncludeCurrentStage, "CurrentStage(ViolationStageID,ViolationID,Name,StageNumber,StageDate,DueDate,LetterTemplateID,IsCurrentStage,IsCommunicationSent),", String.Empty)).TrimEnd(","c)

        ' With both tenant flags set, the embed is "Tenant.Addresses". With every flag off,
        ' Embeds is empty.
        Dim Embeds As String = String.Concat(
                                    If(Parms.IncludeProperty, "Property,", String.Empty),
                                    If(Parms.IncludeUnit, "Unit,", String.Empty),
                                    If(Parms.IncludeTenant, String.Format("Tenant{0},",
                                                              If(Parms.IncludeTenantAddresses, ".Addresses", String.Empty)), String.Empty),
                                    If(Parms.IncludeViolationCode, "ViolationCode,", String.Empty),
                                    If(Parms.IncludeViolationCategory, "ViolationCategory,", String.Empty),
                                    If(Parms.IncludeCurrentStage, "CurrentStage,", String.Empty)).TrimEnd(","c)

        Dim url As String = "/Violations/Search"

        Dim APIParms As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = Embeds,
            .FilterExpression = FilterExpression,
            .Fields = Fields,
            .PageNumber = -1,
            .PageSize = -1
            }

        Dim Api As New RentManagerAPIHelper
        Return Api.PostRentManagerData(Of Violations)(RestURL, APIToken, url, APIParms)

    End Function

    ''' <summary>
    ''' Posts the whole list of history notes in one request. A null or empty list returns
    ''' ReturnCode -999 without calling the service.
    ''' </summary>
    Public Function CreateHistoryNotes(RestURL As String, APIToken As String, HistoryList As List(Of History)) As PFDataResponse
        Dim ret As New PFDataResponse
        Dim Api As New RentManagerAPIHelper
        Dim APIResponse As RMAPIResponse

        If HistoryList Is Nothing OrElse HistoryList.Count <= 0 Then
            Return New PFDataResponse With {
                .ReturnCode = -999,
                .ErrorMessage = "No history items were given to save."}
        End If

        Dim url As String = "/Violations/HistoryNotes"
        ' Unspecified handling writes dates without converting them to local time or UTC and
        ' without a zone offset.
        Dim serializerSettings As New JsonSerializerSettings With {.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified}
        Dim JsonString As String = JsonConvert.SerializeObject(HistoryList, serializerSettings)

        APIResponse = Api.PostRentManagerData(RestURL, APIToken, url, JsonString)

        ret.ProcessRMAPIError(APIResponse, False)

        Return ret
    End Function

    Public Class GetViolationsParms
        ''' <summary>
        ''' One or more unique identifiers for the Violation 
        ''' </summary>
        Public Property ViolationIDs As List(Of Integer)

        ''' <summary>
        ''' One or more unique identifiers for the the Property. For a PropertyGroup, use the Property Group Property 
        '''endpoint.
        ''' </summary>
        Public Property PropertyIDs As List(Of Integer)

        ''' <summary>
        ''' One or more unique identifiers for the Violation Category. 
        ''' </summary>
        Public Property ViolationCategoryIDs As List(Of Integer)

        ''' <summary>
        ''' The start of the range of Violation Dates to return.
        ''' </summary>
        Public Property FromViolationDate As Date = Nothing

        ''' <summary>
        ''' The end of the range of Dates to return. 
        ''' </summary>
        Public Property ToViolationDate As Date = Nothing

        ''' <summary>
        ''' The start of the range of Current Stage Due Dates to return.
        ''' </summary>
        Public Property FromCurrentStageDueDate As Date = Nothing

        ''' <summary>
        ''' The end of the range of Current Stage Due Dates to return.
        ''' </summary>
        Public Property ToCurrentStageDueDate As Date = Nothing

        ''' <summary>
        ''' A boolean value that indicates whether or not to include Property in the response.
        ''' </summary>
        ''' <returns>False</returns>
        Public Property IncludeProperty As Boolean

        ''' <summary>
        ''' A boolean value that indicates whether or not to include Tenant in the response.
        ''' </summary>
        ''' <returns>False</returns>
        Public Property IncludeTenant As Boolean

        ''' <summary>
        ''' A boolean value that indicates whether or not to include Tenant Addresses in the response.
        ''' </summary>
        ''' <returns>False</returns>
        Public Property IncludeTenantAddresses As Boolean

        ''' <summary>
        ''' A boolean value that indicates whether or not to include Unit in the response.
        ''' </summary>
        ''' <returns>False</returns>
        Public Property IncludeUnit As Boolean

        ''' <summary>
        ''' A boolean value that indicates whether or not to include Violation Code in the response.
        ''' </summary>
        ''' <returns>False</returns>
        Public Property IncludeViolationCode As Boolean

        ''' <summary>
        ''' A boolean value that indicates whether or not to include Violation Category in the response.
        ''' </summary>
        ''' <returns>False</returns>
        Public Property IncludeViolationCategory As Boolean

        ''' <summary>
        ''' A boolean value that indicates whether or not to include Current Stage in the response.
        ''' </summary>
        ''' <returns>False</returns>
        Public Property IncludeCurrentStage As Boolean

        ''' <summary>
        ''' A boolean value that indicates whether the Violation is closed. 
        ''' </summary>
        Public Property IsClosed As Nullable(Of Boolean)
    End Class
End Class
