' Holds one violation category record and also fetches such records: GetViolationCategories turns
' the optional ID list and active flag in GetViolationCategoriesParms into a semicolon-joined
' filter expression, sets a fixed field list, and posts the query to the
' /ViolationCategories/Search path through RentManagerAPIHelper, which returns the results typed
' as this class.
Imports Newtonsoft.Json

Public Class ViolationCategories
    Public Property ViolationCategoryID As Integer

    Public Property Name As String

    Public Property Description As String

    Public Property IsActive As Boolean

    Public Function GetViolationCategories(RestURL As String, APIToken As String, Parms As ViolationCategories.GetViolationCategoriesParms) As PFDataResponse(Of ViolationCategories)
        Dim IDFilter As String = String.Empty
        ' A null or empty ID list adds no ID filter; for example, IDs 3 and 7 give
        ' "ViolationCategoryID,in,(3,7);".
        If Parms.ViolationCategoryIDs IsNot Nothing AndAlso Parms.ViolationCategoryIDs.Count > 0 Then
            IDFilter = String.Format("ViolationCategoryID,in,({0});", String.Join(",", Parms.ViolationCategoryIDs.Select(Function(x) x.ToString).ToArray()))
        End If

        Dim ActiveFilter As String = String.Empty
        ' When IsActive is Nothing, records are not filtered on that flag; True gives
        ' "IsActive,eq,True;" through Boolean.ToString.
        If Not IsNothing(Parms.IsActive) Then
            ActiveFilter = String.Format("IsActive,eq,{0};", Parms.IsActive.ToString)
        End If

        ' Each clause ends with a semicolon, so trimming only the last one leaves the separators
        ' between clauses; with neither filter set, the expression is empty.
        Dim FilterExpression As String = String.Concat(IDFilter,
                                      ActiveFilter).TrimEnd(";"c)

        Dim fields As String = "ViolationCategoryID,Name,Description,IsActive,".TrimEnd(","c)

        Dim Embeds As String = String.Empty
        Dim url As String = "/ViolationCategories/Search"

        Dim APIParms As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = Embeds,
            .FilterExpression = FilterExpression,
            .Fields = fields,
            .PageNumber = -1,
            .PageSize = -1
            }

        Dim Api As New RentManagerAPIHelper
        Return Api.PostRentManagerData(Of ViolationCategories)(RestURL, APIToken, url, APIParms)
    End Function

    Public Class GetViolationCategoriesParms
        ''' <summary>
        ''' One or more unique identifiers for the Violation Category. 
        ''' </summary>
        Public Property ViolationCategoryIDs As List(Of Integer)

        ''' <summary>
        ''' A boolean value that indicates whether the Violation Category is active.
        ''' </summary>
        Public Property IsActive As Nullable(Of Boolean)
    End Class
End Class
