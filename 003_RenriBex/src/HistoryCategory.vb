' Fetches history categories from the Rent Manager API and flattens the returned JSON array into a
' DataTable. GetHistoryCategories builds the resource path, calls RentManagerAPIHelper, and hands
' the response to PFDataResponse for error handling. It fills rows only when that reports return
' code 0 and the body is non-empty.
Imports Newtonsoft.Json.Linq

Public Class HistoryCategory
    Public Property HistoryCategoryID As Integer
    Public Property Name As String
    Public Property IsActive As Boolean

    Public Function GetHistoryCategories(ByVal RestURL As String, ByVal APIToken As String, Optional ByVal ActiveOnly As Boolean = True) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim APIResource As String
        Dim ReturnData As RMAPIResponse
        Dim HistoryCategoryTable As New DataTable

        ' With ActiveOnly left at True, the path gets an IsActive-equals-True filter; passing
        ' False requests every category.
        APIResource = "/HistoryCategory?fields=HistoryCategoryID,Name,IsActive" & If(ActiveOnly = True, "&filters=IsActive,eq,True", String.Empty)


        ReturnData = RMAPIHelper.GetRentManagerData(RestURL, APIToken, APIResource)

        ' process any errors
        PFDataResponse.ProcessRMAPIError(ReturnData, False)

        ' create the table
        HistoryCategoryTable.Columns.Add("HistoryCategoryID", Type.GetType("System.Int32"))
        HistoryCategoryTable.Columns.Add("Category", Type.GetType("System.String"))
        HistoryCategoryTable.Columns.Add("IsActive", Type.GetType("System.Boolean"))

        ' On an error or an empty body, the caller still gets the three-column table, just with no
        ' rows.
        If PFDataResponse.ReturnCode = 0 And Not String.IsNullOrEmpty(ReturnData.ReturnData) Then
            Dim ResponseJSON As JArray = JArray.Parse(ReturnData.ReturnData)
            Dim jobj As JObject
            Dim row As DataRow
            For Each jobj In ResponseJSON
                row = HistoryCategoryTable.NewRow
                row("HistoryCategoryID") = jobj("HistoryCategoryID")
                ' The API's Name field lands in a column called Category, not Name.
                row("Category") = jobj("Name")
                row("IsActive") = jobj("IsActive")
                HistoryCategoryTable.Rows.Add(row)
            Next
        End If
        Return HistoryCategoryTable
    End Function

End Class
