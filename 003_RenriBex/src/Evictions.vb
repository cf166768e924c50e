' Holds one eviction record and fetches lists of them from a remote REST service. GetEvictions
' turns a GetEvictionsParms object into three strings: a semicolon-joined filter expression, a
' comma-joined field list and a comma-joined embed list. It posts them to the /Evictions/Search
' endpoint through the API helper and returns its typed response. Each Include flag in the
' parameters adds both a nested field list and an embed name, so related tenant, reason, stage and
' user-defined value records come back attached to each eviction.
Imports System.Text.Json.Serialization
Imports System.Net.Http
Imports System.Net.Http.Formatting

Public Class Evictions
#Region "Internal Properties"
    Public Property EvictionID As Int32
    Public Property CustomerID As Int32
    Public Property EvictionReasonID As Int32
    Public Property EvictionWorkFlowID As Int32
    Public Property CurrentStageID As Int32
    Public Property StartDate As DateTime
    Public Property CurrentStageStartDate As DateTime
    Public Property NoticeDate As DateTime
    Public Property DateSentToAttorney As DateTime
    Public Property EvictionFiledDate As DateTime
    Public Property CourtDate As DateTime
    Public Property VacateDate As DateTime
    Public Property LockoutDate As DateTime
    Public Property CloseDate As DateTime
    Public Property CaseNumber As String
    Public Property JudgementAmount As Decimal
    Public Property EvictionOutcomeID As Int32
#End Region

#Region "External Properties"
    ''' <summary>
    ''' Related records that GetEvictions can request as embeds through the Include flags of
    ''' GetEvictionsParms.
    ''' </summary>
    Public Property Tenant As Tenants
    Public Property EvictionReason As EvictionReasons
    Public Property EvictionWorkflowStage As EvictionWorkflowStage
    Public Property UserDefinedValues As List(Of UserDefinedFields.UserDefinedValue)
#End Region

#Region "Methods"
    ''' <summary>
    ''' Uses no instance state; every input comes from the three arguments.
    ''' </summary>
    Public Function GetEvictions(ByVal RestURL As String, ByVal APIToken As String, ByVal Parms As GetEvictionsParms) As PFDataResponse(Of Evictions)
        'build filters
        Dim idFilter As String = String.Empty
        If Parms.EvictionIDs IsNot Nothing AndAlso Parms.EvictionIDs.Count > 0 Then
            ' Each non-empty list becomes one "in" clause, so IDs 3 and 7 give
            ' "EvictionID,in,(3,7);"; a null or empty list adds nothing.
            idFilter = String.Format("EvictionID,in,({0});", String.Join(",", Parms.EvictionIDs.Select(Function(x) x.ToString()).ToArray))
        End If
        Dim reasonFilter As String = String.Empty
        If Parms.EvictionReasonIDs IsNot Nothing AndAlso Parms.EvictionReasonIDs.Count > 0 Then
            reasonFilter = String.Format("EvictionReasonID,in,({0});", String.Join(",", Parms.EvictionReasonIDs.Select(Function(x) x.ToString()).ToArray))
        End If
        Dim fromStartFilter As String = String.Empty
        ' A Date compared with Nothing is tested against its default value, so a date left unset
        ' in the parameters adds no clause.
        If Parms.FromStartDate <> Nothing Then
            fromStartFilter = String.Format("StartDate,ge,{0};", Parms.FromStartDate.ToString("yyyy-MM-dd"))
        End If
        Dim toStartFilter As String = String.Empty
        If Parms.ToStartDate <> Nothing Then
            ' The upper bound is made inclusive by moving it one day forward and using lt: a To
            ' date of the 10th becomes "lt" the 11th, so evictions started any time on the 10th
            ' still match.
            toStartFilter = String.Format("StartDate,lt,{0};", Parms.ToStartDate.AddDays(1).ToString("yyyy-MM-dd"))
        End If
        Dim fromStageStartFilter As String = String.Empty
        If Parms.FromCurrentStageStartDate <> Nothing Then
            fromStageStartFilter = String.Format("CurrentStageStartDate,ge,{0};", Parms.FromCurrentStageStartDate.ToString("yyyy-MM-dd"))
        End If
        Dim toStageStartFilter As String = String.Empty
        If Parms.ToCurrentStageStartDate <> Nothing Then
            toStageStartFilter = String.Format("CurrentStageStartDate,lt,{0};", Parms.ToCurrentStageStartDate.AddDays(1).ToString("yyyy-MM-dd"))
        End If
        ' Every clause ends in a semicolon, so joining them and trimming the last one gives, for
        ' example, "EvictionID,in,(3,7);StartDate,ge,..." with no trailing separator; with no
        ' criteria the filter is an empty string.
        Dim QueryFilters As String = (idFilter & reasonFilter & fromStartFilter & toStartFilter & fromStageStartFilter & toStageStartFilter).TrimEnd(";"c)

        'build field lists
        Dim ParmFieldNames As String = "EvictionID,CustomerID,EvictionReasonID,EvictionWorkFlowID,CurrentStageID,StartDate,CurrentStageStartDate,NoticeDate,DateSentToAttorney,EvictionFiledDate,CourtDate,VacateDate,LockoutDate,CloseDate,CaseNumber,JudgementAmount,EvictionOutcomeID," & _
            If(Parms.IncludeTenant, "Tenant(TenantID,TenantDisplayID,Name,FirstName,LastName,ColorID,Status,LastNameFirstName),", String.Empty) & _
            If(Parms.IncludeEvictionReason, "EvictionReason(EvictionReasonID,Name,Description,IsActive,SortOrder),", String.Empty) & _
            If(Parms.IncludeEvictionWorkflowStage, "EvictionWorkflowStage(EvictionWorkflowStageID,EvictionWorkflowID,Name,Instructions,LetterTemplateID),", String.Empty) & _
            If(Parms.IncludeUserDefinedValues, "UserDefinedValues(UserDefinedValueID,UserDefinedFieldID,ViolationID,ParentID,Name,Value),", String.Empty)
        ' The base field list ends in a comma, as does each included nested list, so one trim
        ' removes the last separator whichever flags are set.
        ParmFieldNames = ParmFieldNames.TrimEnd(","c)

        ' Embed names mirror the nested field lists above; adding an embed here without its field
        ' list there, or the reverse, makes the two strings disagree.
        Dim ParmEmbeds As String = If(Parms.IncludeTenant, "Tenant,", String.Empty) & _
            If(Parms.IncludeEvictionReason, "EvictionReason,", String.Empty) & _
            If(Parms.IncludeEvictionWorkflowStage, "EvictionWorkflowStage,", String.Empty) & _
            If(Parms.IncludeUserDefinedValues, "UserDefinedValues,", String.Empty)
        ParmEmbeds = ParmEmbeds.TrimEnd(","c)

        'get data
        Dim URL As String = "/Evictions/Search"
        ' The embed, filter and field strings built above are passed together in one options
        ' object.
        Dim EvictionOptions = New RentManagerAPIHelper.GetOptionsModel With {.Embeds = ParmEmbeds, .FilterExpression = QueryFilters, .Fields = ParmFieldNames, .PageNumber = -1, .PageSize = -1}

        Dim apiHelper As New RentManagerAPIHelper
        ' The helper receives the base URL, token, endpoint path and options, and its response is
        ' returned typed as Evictions.
        Return apiHelper.PostRentManagerData(Of Evictions)(RestURL, APIToken, URL, EvictionOptions)
    End Function

    ''' <summary>
    ''' Search criteria: null lists and dates left at their default are ignored, and each Include
    ''' flag pulls in one related record type.
    ''' </summary>
    Public Class GetEvictionsParms
        Public Property EvictionIDs As List(Of Int32)
        Public Property EvictionReasonIDs As List(Of Int32)
        Public Property FromStartDate As Date = Nothing
        Public Property ToStartDate As Date = Nothing
        Public Property FromCurrentStageStartDate As Date = Nothing
        Public Property ToCurrentStageStartDate As Date = Nothing
        Public Property IncludeTenant As Boolean
        Public Property IncludeEvictionReason As Boolean
        Public Property IncludeEvictionWorkflowStage As Boolean
        Public Property IncludeUserDefinedValues As Boolean
    End Class
#End Region

End Class
