' Looks up a tenant's contacts of one contact type through a Rent Manager GET. It returns them
' inside a PFDataResponse as a two-column DataTable of contact ID and a "Last, First" name. The
' return code set by ProcessRMAPIError decides whether the JSON body is parsed at all.
Imports Newtonsoft.Json.Linq

Public Class RentManagerContacts
    ''' <summary>
    ''' Fixed at 1, and exposed only through the read-only property.
    ''' </summary>
    Private _LesseeContactTypeID As Integer = 1

    Public ReadOnly Property LesseeContactTypeID As Integer
        Get
            Return _LesseeContactTypeID
        End Get
    End Property

    Public Function GetContactsForTenant(RestURL As String, APIToken As String, TenantID As Integer, ContactTypeID As Integer) As PFDataResponse
        Dim rmapi As New RentManagerAPIHelper
        Dim filter As String
        Dim rmResponse As RMAPIResponse
        Dim dataResponse As New PFDataResponse
        Dim dt As New DataTable
        Dim dr As DataRow

        'Set output table
        dt.Columns.Add("ContactID", Type.GetType("System.Int32"))
        dt.Columns.Add("ContactFullName", Type.GetType("System.String"))

        'Determine filters
        filter = String.Concat("/Contacts?", "filters=", "ParentID", ",eq,", TenantID.ToString, ";ContactTypeID,eq,", ContactTypeID.ToString, "&fields=ContactID,ContactTypeID,FirstName,LastName")

        'Get RM Data
        rmResponse = rmapi.GetRentManagerData(RestURL, APIToken, filter)

        'Prepare return
        dataResponse.ProcessRMAPIError(rmResponse, False)
        ' The table is attached only inside the loop, so an error or an empty JSON array leaves
        ' ReturnDataAsDataTable however the response already had it.
        If dataResponse.ReturnCode = CommonFunctions.eReturnCode.Success And Not String.IsNullOrEmpty(rmResponse.ReturnData) Then
            Dim JsonArray As JArray = JArray.Parse(rmResponse.ReturnData)

            For Each JsonData As JToken In JsonArray
                dr = dt.NewRow

                'Load values
                dr.Item("ContactID") = JsonData.Item("ContactID")
                ' A missing name property makes JsonData.Item return Nothing, and ToString on it
                ' then throws NullReferenceException; LastName Doe and FirstName Jane give "Doe,
                ' Jane".
                dr.Item("ContactFullName") = String.Concat(JsonData.Item("LastName").ToString, ", ", JsonData.Item("FirstName").ToString)

                'Load report datatable
                dt.Rows.Add(dr)
                dataResponse.ReturnDataAsDataTable = dt
            Next

        End If

        Return dataResponse
    End Function

End Class
