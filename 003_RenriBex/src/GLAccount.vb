' Reads and deletes GL accounts through a REST API via RentManagerAPIHelper, and reshapes read
' results into DataTables for dropdowns. GetGLAccounts builds a query string with optional active
' and account-type filters, deserializes the list into a private narrow model, and copies each
' item into a row. GetGLAccount fetches one account as raw JSON and parses it into a single row
' with the same five columns. Both tables add a FullName column built from Reference, then " - ",
' then Name. DeleteGLAccount sends a delete request and returns the API outcome as a
' PFDataResponse.
Imports Newtonsoft.Json.Linq

Public Class GLAccount
    Public Property GLAccountID As Integer
    Public Property ParentGLAccountID As Integer
    Public Property ParentGLAccount As GLAccount
    Public Property Name As String
    Public Property Description As String
    Public Property Reference As String
    Public Property IsActive As Boolean

    ''' <summary>
    ''' Deserialization target for the list call. Its four properties match the fields list sent by
    ''' GetGLAccounts, so these are the only values requested.
    ''' </summary>
    Private Class GLAccountForGetGLAccounts
        Public Property GLAccountID As Integer
        Public Property ParentGLAccountID As Integer
        Public Property Name As String
        Public Property Reference As String
    End Class

    Public Function GetGLAccounts(RestURL As String,
                                  APIToken As String,
                                  Optional ActiveOnly As Boolean = True,
                                  Optional GLAccountTypes As String = "") As DataTable

        Dim io As New RentManagerAPIHelper
        Dim subdomain As String
        Dim response As PFDataResponse(Of GLAccountForGetGLAccounts)

        Dim DataTable As New DataTable
        Dim filterString As String = String.Empty

        ' Filters are appended only when at least one applies, so with ActiveOnly False and no
        ' types the query has no filters parameter at all. Each clause ends in a semicolon
        ' separator. For example, ActiveOnly True with GLAccountTypes "A,B" gives
        ' "&filters=IsActive,eq,True;GLAccountType,in,(A,B);".
        If ActiveOnly = True Or GLAccountTypes.Length > 0 Then
            filterString = "&filters="
            If ActiveOnly = True Then
                filterString = filterString & "IsActive,eq,True;"
            End If

            If GLAccountTypes.Length > 0 Then
                filterString = filterString & "GLAccountType,in,(" & GLAccountTypes & ");"
            End If

        End If

        ' The semicolon after the last clause is trimmed here, so the example above ends in
        ' "(A,B)". Results are requested ordered by SortOrder.
        subdomain = "/GLAccounts?" & "orderingOptions=SortOrder&fields=GLAccountID,Name,ParentGLAccountID,Reference" & filterString.TrimEnd(";"c)

        response = io.GetRentManagerData(Of GLAccountForGetGLAccounts)(RestURL, APIToken, subdomain)

        'Build data table with properties that will be used in Dropdowns. Otherwise, we'd be using the RM model Data... the JSON names are too long.
        DataTable.Columns.Add("GLAccountID", Type.GetType("System.Int32"))
        DataTable.Columns.Add("ParentGLAccountID", Type.GetType("System.Int32"))
        DataTable.Columns.Add("Name", Type.GetType("System.String"))
        DataTable.Columns.Add("Reference", Type.GetType("System.String"))
        DataTable.Columns.Add("FullName", Type.GetType("System.String"))

        ' A null ValueList yields a table with the five columns and no rows, so callers still get
        ' a bindable schema.
        If response.ValueList IsNot Nothing Then
            Dim NewRow As DataRow

            For Each gl In response.ValueList
                NewRow = DataTable.NewRow
                NewRow("GLAccountID") = gl.GLAccountID
                NewRow("ParentGLAccountID") = gl.ParentGLAccountID
                NewRow("Name") = gl.Name
                NewRow("Reference") = gl.Reference
                ' For example, Reference "4000" and Name "Rent" give FullName "4000 - Rent".
                NewRow("FullName") = gl.Reference + " - " + gl.Name
                DataTable.Rows.Add(NewRow)
            Next
        End If

        Return DataTable
    End Function

    ''' <summary>
    ''' Returns a table with the same columns as GetGLAccounts, holding one row when the call
    ''' succeeds with a body and no rows otherwise.
    ''' </summary>
    Public Function GetGLAccount(RestURL As String, APIToken As String, GLAccountID As Integer) As DataTable
        Dim io As New RentManagerAPIHelper
        Dim subdomain As String
        Dim response As New PFDataResponse
        Dim jo As JObject
        Dim rmAPIResponse As RMAPIResponse
        Dim NewRow As DataRow
        Dim DataTable As New DataTable

        subdomain = "/GLAccounts/" + GLAccountID.ToString() + "?fields=GLAccountID,Name,ParentGLAccountID,Reference"

        rmAPIResponse = io.GetRentManagerData(RestURL, APIToken, subdomain)

        'Build data table with generic properties that will be used in Dropdowns. Otherwise, we'd be using the RM model Data... the JSON names are too long.
        DataTable.Columns.Add("GLAccountID", Type.GetType("System.Int32"))
        DataTable.Columns.Add("ParentGLAccountID", Type.GetType("System.Int32"))
        DataTable.Columns.Add("Name", Type.GetType("System.String"))
        DataTable.Columns.Add("Reference", Type.GetType("System.String"))
        DataTable.Columns.Add("FullName", Type.GetType("System.String"))

        ' ProcessRMAPIError fills response from the raw API result. Only its ReturnCode is
        ' consulted below, and a nonzero code or an empty body leaves the table empty.
        response.ProcessRMAPIError(rmAPIResponse, False)

        If response.ReturnCode = 0 And Not String.IsNullOrEmpty(rmAPIResponse.ReturnData) Then
            jo = JObject.Parse(rmAPIResponse.ReturnData)
            NewRow = DataTable.NewRow

            NewRow("GLAccountID") = jo("GLAccountID")
            NewRow("ParentGLAccountID") = jo("ParentGLAccountID")
            NewRow("Name") = jo("Name")
            NewRow("Reference") = jo("Reference")
            ' The JSON tokens are turned into strings here because FullName is built by
            ' concatenation, while the other columns take the tokens directly.
            NewRow("FullName") = jo("Reference").ToString() + " - " + jo("Name").ToString()

            DataTable.Rows.Add(NewRow)
        End If

        Return DataTable
    End Function


    ''' <summary>
    ''' Deletes by ID with no lookup first. The caller learns the result by inspecting the returned
    ''' PFDataResponse, which ProcessRMAPIError populates from the API result.
    ''' </summary>
    Public Function DeleteGLAccount(RestURL As String, APIToken As String, GLAccountID As Integer) As PFDataResponse
        Dim response As New PFDataResponse
        Dim io As RentManagerAPIHelper = New RentManagerAPIHelper
        Dim rmAPIResponse As RMAPIResponse
        Dim subdomain As String = "/GLAccounts/" + GLAccountID.ToString()

        rmAPIResponse = io.DeleteRentManagerData(RestURL, APIToken, subdomain)
        response.ProcessRMAPIError(rmAPIResponse, False)

        Return response
    End Function


End Class
