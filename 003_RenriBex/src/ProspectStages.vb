''' <summary>
''' Reads prospect stages from the Rent Manager API. GetProspectStages turns the nested filter class
''' into a semicolon-separated filter string and fixes the field list. It then posts both through
''' RentManagerAPIHelper to the GetByPost endpoint, and the same class is the row type of the typed
''' response.
''' </summary>
Public Class ProspectStages
    Public Property ProspectStageHistoryID As Integer
    Public Property ProspectStageID As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property SortOrder As Integer
    Public Property FromDate As DateTime
    Public Property ToDate As DateTime
    Public Property CreateDate As DateTime
    Public Property IsActive As Boolean

    ''' <summary>
    ''' Filter must not be Nothing. A missing or empty ID list and a Nothing IsActive each leave
    ''' their clause out, and with neither set the filter string stays empty.
    ''' </summary>
    Public Function GetProspectStages(ByVal RestURL As String, ByVal APIToken As String, ByVal Filter As ProspectStagesFilterParms) As PFDataResponse(Of ProspectStages)
        Dim FilterValue As String = String.Empty
        If Filter.ProspectStageIDs IsNot Nothing _
            AndAlso Filter.ProspectStageIDs.Count > 0 Then
            FilterValue = "ProspectStageID,in,(" + String.Join(",", Filter.ProspectStageIDs.Select(Function(x) x.ToString()).ToArray()) + ");"
        End If

        ' With IDs {3, 7} and IsActive True, the two clauses are joined and the trailing semicolon
        ' is trimmed, giving "ProspectStageID,in,(3,7);IsActive,eq,True".
        Dim ActiveStatusFilter As String = String.Empty
        If IsNothing(Filter.IsActive) = False Then
            ActiveStatusFilter = "IsActive,eq," + Filter.IsActive.ToString() + ";"
        End If

        ' Combine the filters
        FilterValue = (FilterValue + ActiveStatusFilter).TrimEnd(";"c)

        ' TrimEnd drops the trailing comma, leaving the five field names comma-separated.
        Dim FieldValue As String = ("ProspectStageID,Name,Description,IsActive,SortOrder,").TrimEnd(","c)
        Dim EmbedsValue As String = String.Empty

        Dim Options As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = EmbedsValue,
            .Filters = FilterValue,
            .Fields = FieldValue,
            .PageNumber = -1,
            .PageSize = -1
        }

        Dim APIHelper As New RentManagerAPIHelper()

        Return APIHelper.PostRentManagerData(Of ProspectStages)(RestURL, APIToken, "/ProspectStages/GetByPost", Options)

    End Function

    Public Class ProspectStagesFilterParms
        Public Property ProspectStageIDs As List(Of Integer)
        Public Property IsActive As Boolean?

        Public Sub New()

        End Sub
    End Class


End Class
