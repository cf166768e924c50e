Public Class ContactType
    Public Property ContactTypeID As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property ParentType As String

    Public Function GetContactTypes(RestURL As String, APIToken As String, Optional ParentType As String = "") As DataTable
        'This uses an endpoint without p/u/d so it is a Admin level table that contains the available LU Values for the ConCEst ContactType field. This is a fixed list

        Dim RMAPI As New RentManagerAPIHelper
        Dim DataManager As New PFDataResponse
        Dim RMURL As String
        Dim RMRes As RMAPIResponse
        Dim ReturnData As New DataTable
        Dim ReturnRow As DataRow

        ' The columns are defined before the call, so callers always get a four-column table with
        ' an Int32 ID, even when the request fails or returns nothing.
        ReturnData.Columns.Add("ContactTypeID", Type.GetType("System.Int32"))
        ReturnData.Columns.Add("Name", Type.GetType("System.String"))
        ReturnData.Columns.Add("Description", Type.GetType("System.String"))
        ReturnData.Columns.Add("ParentType", Type.GetType("System.String"))


        ' The filter is added only when ParentType is non-empty, so the default empty string
        ' returns every contact type.
        RMURL = "/ContactTypes/Search" & If(ParentType.Length > 0, "?filterExpression=ParentType,eq," & ParentType, String.Empty)
        RMRes = RMAPI.GetRentManagerData(RestURL, APIToken, RMURL)
        DataManager.ProcessRMAPIError(RMRes, False)

        ' Rows are filled only when the response has no error code and a non-empty body. Otherwise
        ' the empty table is returned rather than Nothing.
        If DataManager.ReturnCode = 0 And String.IsNullOrEmpty(RMRes.ReturnData) = False Then
            Dim objResponse As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(RMRes.ReturnData)
            'Convert the returned records
            For Each objRecord As Newtonsoft.Json.Linq.JObject In objResponse
                ReturnRow = ReturnData.NewRow
                ReturnRow("ContactTypeID") = objRecord("ContactTypeID")
                ReturnRow("Name") = objRecord("Name")
                ReturnRow("Description") = objRecord("Description")
                ReturnRow("ParentType") = objRecord("ParentType")
                ReturnData.Rows.Add(ReturnRow)
            Next
        End If

        Return ReturnData
    End Function
End Class
