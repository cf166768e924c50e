Imports Newtonsoft.Json.Linq

''' <summary>
''' Make-ready posts: the work that readies a unit for its next tenant.
''' </summary>
Public Class MakeReady

    ''' <summary>
    ''' Which make-ready actions a service issue query keeps, measured against a list of
    ''' maintenance action IDs: only those in the list, only those not in it, or all of them.
    ''' </summary>
    Public Enum MakeReadyActionIDsToUse
        Maintenance
        NonMaintenance
        Both
    End Enum

    ''' <summary>
    ''' Returns the unit's latest make-ready post created within the last MonthsBack months, as
    ''' one row with MakeReadyPostID, UnitID and CreateDate. The table is empty (with the same
    ''' columns) when the unit has no such post or the call fails.
    ''' </summary>
    Public Function GetMostRecentMakeReadyForUnit(RestURL As String, APIToken As String, UnitID As Integer, MonthsBack As Integer) As DataTable
        Dim ReturnTable As New DataTable
        ReturnTable.Columns.Add("MakeReadyPostID", Type.GetType("System.Int32"))
        ReturnTable.Columns.Add("UnitID", Type.GetType("System.Int32"))
        ReturnTable.Columns.Add("CreateDate", Type.GetType("System.DateTime"))

        Dim APIHelper As New RentManagerAPIHelper
        ' For example unit 12 and 3 months on 20 May 2024 request
        ' /MakeReadyPosts?filters=UnitID,eq,12;CreateDate,ge,2024-02-20&fields=CreateDate,MakeReadyPostID,UnitID
        Dim Query As String = "/MakeReadyPosts?filters=UnitID,eq," & UnitID.ToString & ";CreateDate,ge," & Date.Today.AddMonths(-MonthsBack).ToString("yyyy-MM-dd") &
                              "&fields=CreateDate,MakeReadyPostID,UnitID"
        Dim Posts As PFDataResponse(Of JObject) = APIHelper.GetRentManagerData(Of JObject)(RestURL, APIToken, Query)

        If Posts.ReturnCode = 0 Then
            ' The latest post is the one created last; the higher ID decides between equal dates.
            Dim Latest As JObject = Posts.ValueListOrEmpty.
                OrderByDescending(Function(x) x.Value(Of Date?)("CreateDate")).
                ThenByDescending(Function(x) x.Value(Of Integer)("MakeReadyPostID")).
                FirstOrDefault()
            If Latest IsNot Nothing Then
                Dim Row As DataRow = ReturnTable.NewRow
                Row("MakeReadyPostID") = Latest.Value(Of Integer)("MakeReadyPostID")
                Row("UnitID") = UnitID
                Dim CreateDate As Date? = Latest.Value(Of Date?)("CreateDate")
                If CreateDate.HasValue Then Row("CreateDate") = CreateDate.Value
                ReturnTable.Rows.Add(Row)
            End If
        End If

        Return ReturnTable
    End Function
End Class
