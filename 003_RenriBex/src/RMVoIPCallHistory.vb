' Builds a Rent Manager search for VoIP call history records and posts it. GetRMVoIPCallHistory
' turns the optional lists and dates of a GetRMVoIPCallHistoryParameters into semicolon-separated
' filter clauses. It chooses the field list and embeds from the three Include flags. It then hands
' them, in a GetOptionsModel, to RentManagerAPIHelper.PostRentManagerData, with this class as the
' type argument, and returns the resulting PFDataResponse unchanged.
Imports RenriBex.CommonFunctions

Public Class RMVoIPCallHistory

    Public Property RMVoIPCallHistoryID As Integer
    Public Property CallerID As String
    Public Property CallFrom As String
    Public Property CallTo As String
    Public Property DialedPhoneNumber As String
    Public Property StartTime As Date
    Public Property StartTimeUTC As Date
    Public Property EndTime As Date
    Public Property HistoryCategoryID As Integer
    Public Property IsContactMade As Boolean
    Public Property IsOutbound As Boolean
    Public Property Notes As String
    Public Property ParentID As Integer
    Public Property ParentType As String
    Public Property RMVoIPFileName As String
    Public Property UserIDFrom As Integer
    Public Property UserIDTo As Integer
    Public Property UserFrom As Users
    Public Property UserTo As Users

    ''' <summary>
    ''' Every member is optional: a list that is Nothing or empty adds no clause, a date left at the
    ''' default Date value adds no clause, and the three flags decide which related objects are
    ''' requested.
    ''' </summary>
    Public Class GetRMVoIPCallHistoryParameters
        Public Property RMVoIPCallHistoryIDs As List(Of Integer)
        Public Property ParentIDs As List(Of Integer)
        Public Property HistoryCategoryIDs As List(Of Integer)
        Public Property ParentTypes As List(Of String)
        Public Property FromStartTime As Date
        Public Property ToStartTime As Date
        Public Property IncludeHistoryCategoryInfo As Boolean
        Public Property IncludeUserToInfo As Boolean
        Public Property IncludeUserFromInfo As Boolean
    End Class

    ''' <summary>
    ''' Returns VOIP Call history data represented by the provided parameters.
    ''' </summary>
    Public Function GetRMVoIPCallHistory(RestURL As String, APIToken As String, Filter As GetRMVoIPCallHistoryParameters) As PFDataResponse(Of RMVoIPCallHistory)
        'Declare
        Dim StartTimeAdmin As Date

        'Rent Manager Filters and other API related pieces
        Dim RMVoIPCallHistoryIDFilters As String = String.Empty
        Dim ParentIDFilters As String = String.Empty
        Dim HistoryCategoryFilters As String = String.Empty
        Dim ParentTypeFilters As String = String.Empty
        Dim FromStartTimeFilter As String = String.Empty
        Dim ToStartTimeFilter As String = String.Empty
        Dim CombinedFilters As String
        Dim Fields As String
        Dim Embeds As String
        Dim Path As String
        Dim Options As RentManagerAPIHelper.GetOptionsModel
        Dim rmapi As RentManagerAPIHelper

        'Get correct category filters
        If Filter.RMVoIPCallHistoryIDs IsNot Nothing AndAlso Filter.RMVoIPCallHistoryIDs.Count > 0 Then
            ' Each non-empty list becomes one clause of the form Field,in,(a,b); so IDs {5, 7}
            ' give RMVoIPCallHistoryID,in,(5,7); and the clauses are later joined with the last
            ' semicolon trimmed, so no criteria at all gives an empty filter expression. A Filter
            ' that is Nothing throws NullReferenceException before this point.
            RMVoIPCallHistoryIDFilters = String.Concat("RMVoIPCallHistoryID", ",in,(", String.Join(",", Filter.RMVoIPCallHistoryIDs.Select(Function(x) x.ToString).ToArray), ");")
        End If

        If Filter.ParentIDs IsNot Nothing AndAlso Filter.ParentIDs.Count > 0 Then
            ParentIDFilters = String.Concat("ParentID", ",in,(", String.Join(",", Filter.ParentIDs.Select(Function(x) x.ToString).ToArray), ");")
        End If

        If Filter.HistoryCategoryIDs IsNot Nothing AndAlso Filter.HistoryCategoryIDs.Count > 0 Then
            HistoryCategoryFilters = String.Concat("HistoryCategoryID", ",in,(", String.Join(",", Filter.HistoryCategoryIDs.Select(Function(x) x.ToString).ToArray), ");")
        End If

        If Filter.ParentTypes IsNot Nothing AndAlso Filter.ParentTypes.Count > 0 Then
            ' Type strings go in exactly as given, joined by commas with no quoting, so {Tenant,
            ' Prospect} gives ParentType,in,(Tenant,Prospect);.
            ParentTypeFilters = String.Concat("ParentType", ",in,(", String.Join(",", Filter.ParentTypes.ToArray), ");")
        End If

        'Get start time filters
        If Filter.FromStartTime <> Nothing Then
            ' Sends the full value, time included, in the invariant culture's format.
            FromStartTimeFilter = String.Concat("StartTime", ",ge,", Filter.FromStartTime.ToString(System.Globalization.CultureInfo.InvariantCulture), ";")
        End If

        ' Comparing a Date with Nothing tests it against the default Date value, so only an end
        ' date that was actually set adds a clause.
        If Filter.ToStartTime <> Nothing Then
            'use an AddDays to effectively use less than for the end date.
            StartTimeAdmin = Filter.ToStartTime.AddDays(1)
            ' Only the date part is sent, one day later, with lt. An end of the 15th at 14:30
            ' yields StartTime,lt, the 16th, so calls later that afternoon still match.
            ' Date.MaxValue makes AddDays throw ArgumentOutOfRangeException.
            ToStartTimeFilter = String.Concat("StartTime", ",lt,", StartTimeAdmin.ToString("yyyy-MM-dd"), ";")
        End If

        'Combine all filters so they are searched together
        CombinedFilters = String.Concat(RMVoIPCallHistoryIDFilters, ParentIDFilters, HistoryCategoryFilters, ParentTypeFilters, FromStartTimeFilter, ToStartTimeFilter).TrimEnd(";"c)

        'Get correct fields
        Fields = String.Concat(
            "CallerID", ",",
            "CallFrom", ",",
            "CallTo", ",",
            "DialedPhoneNumber", ",",
            "EndTime", ",",
            "HistoryCategoryID", ",",
            "IsContactMade", ",",
            "IsOutbound", ",",
            "LeadSourceID", ",",
            "LocationID", ",",
            "Notes", ",",
            "ParentID", ",",
            "ParentType", ",",
            "RMVoIPCallHistoryID", ",",
            "StartTime", ",",
            "StartTimeUTC", ",",
            "RMVoIPFileName", ",",
            "UserIDFrom", ",",
            "UserIDTo", ",",
            If(Filter.IncludeUserFromInfo, "UserFrom(UserID,Username,Firstname,Lastname,Name,IsActive),", String.Empty),
            If(Filter.IncludeUserToInfo, "UserTo(UserID,Username,Firstname,Lastname,Name,IsActive),", String.Empty),
            If(Filter.IncludeHistoryCategoryInfo, "HistoryCategory(Name),", String.Empty)).TrimEnd(","c)

        'Handle embeds
        Embeds = String.Concat(
            If(Filter.IncludeUserFromInfo, "UserFrom,", String.Empty),
            If(Filter.IncludeUserToInfo, "UserTo,", String.Empty),
            If(Filter.IncludeHistoryCategoryInfo, "HistoryCategory,", String.Empty)).TrimEnd(","c)

        'Set the path
        Path = "/RMVoIPCallHistory/Search"

        'Set options
        Options = New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = Embeds,
            .FilterExpression = CombinedFilters,
            .Fields = Fields
        }

        'Set default options
        Options.PageNumber = -1
        Options.PageSize = -1

        'Perform API search
        rmapi = New RentManagerAPIHelper
        ' Fields and Embeds change together: each Include flag adds both the embed name and its
        ' nested field list, and each string's trailing comma is trimmed. The post's result is
        ' returned without any check of its return code here.
        Return rmapi.PostRentManagerData(Of RMVoIPCallHistory)(RestURL, APIToken, Path, Options)

    End Function


End Class
