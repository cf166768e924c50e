' Fetches the property groups, ordered by name, from the Rent Manager REST API and turns the
' returned JSON array into a DataTable with four columns. The request goes through
' RentManagerAPIHelper, and the response is passed to PFDataResponse for error processing. Rows
' are built only when that object reports a zero return code and the response body is non-empty.
Imports Newtonsoft.Json.Linq
Public Class PropertyGroup

    Public Function GetPropertyGroups(RestURL As String, APIToken As String) As DataTable

        Dim RMAPIFunctions As New RentManagerAPIHelper
        Dim ResponseFunctions As New PFDataResponse

        'execute rentmanager
        Dim ResourceName As String = "/PropertyGroups?orderingOptions=Name"
        Dim RestResponse As RMAPIResponse = RMAPIFunctions.GetRentManagerData(RestURL, APIToken, ResourceName)

        'proces errors
        ResponseFunctions.ProcessRMAPIError(RestResponse, False)

        'convert JSON to DataTable
        Dim ResponseData As DataTable = New DataTable
        ResponseData.Columns.Add("GroupID", Type.GetType("System.Int32"))
        ResponseData.Columns.Add("PropertyGroupID", Type.GetType("System.Int32"))
        ResponseData.Columns.Add("Name", Type.GetType("System.String"))
        ResponseData.Columns.Add("UserID", Type.GetType("System.Int32"))

        Dim JsonParsed As Newtonsoft.Json.Linq.JArray
        Dim JsonResult As Newtonsoft.Json.Linq.JObject
        Dim DataRow As DataRow
        Dim eachResult As JToken
        ' On an error or an empty body, the table is returned with its columns but no rows, so
        ' callers always get the same schema.
        If ResponseFunctions.ReturnCode = 0 And Not String.IsNullOrEmpty(RestResponse.ReturnData) Then
            JsonParsed = JArray.Parse(RestResponse.ReturnData)

            For Each eachResult In JsonParsed
                ' Each array element is converted to a JObject, so an element that is not a JSON
                ' object would fail here.
                JsonResult = eachResult
                DataRow = ResponseData.NewRow
                DataRow("GroupID") = JsonResult.Item("GroupID")
                DataRow("PropertyGroupID") = JsonResult.Item("PropertyGroupID")
                DataRow("Name") = JsonResult.Item("Name")
                DataRow("UserID") = JsonResult.Item("UserID")
                ResponseData.Rows.Add(DataRow)
            Next
        End If

        Return ResponseData


    End Function
End Class
