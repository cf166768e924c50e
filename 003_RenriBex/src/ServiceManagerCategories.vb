' Fetches service manager categories from a remote REST service and returns them as a DataTable
' sorted by SortOrder. The method builds a search path with optional filters and passes it, with
' the URL and token, to the helper. It checks the response through PFDataResponse, then parses the
' JSON array into rows. It does not fill the instance's own properties, and IsActive serves only
' as a filter, never as a returned column.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RenriBex.Common

Public Class ServiceManagerCategories
#Region "Properties"

    Private _ServiceManagerCategoryID As Integer
    Public Property ServiceManagerCategoryID() As Integer
        Get
            Return _ServiceManagerCategoryID
        End Get
        Set(ByVal value As Integer)
            _ServiceManagerCategoryID = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Private _SortOrder As Integer
    Public Property SortOrder() As Integer
        Get
            Return _SortOrder
        End Get
        Set(ByVal value As Integer)
            _SortOrder = value
        End Set
    End Property

    Private _IsActive As Boolean
    Public Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            _IsActive = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Always returns a table with ID, Name, Description and SortOrder columns; when the call fails
    ''' or returns nothing, the table has no rows.
    ''' </summary>
    Public Function GetServiceManagerCategories(
        ByVal RestURL As String,
        ByVal APIToken As String,
        Optional ByVal ExcludeUnassigned As Boolean = True,
        Optional ByVal ActiveOnly As Boolean = True
    ) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ReturnCode As New PFDataResponse
        Dim SearchFields As String
        Dim RMAPIResponse As RMAPIResponse
        Dim ServiceManagerCategoriesDT As New DataTable

        'Get service manager categories
        SearchFields = "/ServiceManagerCategories/Search?fields=Description,Name,ServiceManagerCategoryID,SortOrder" &
            If(ExcludeUnassigned, "&filterExpression=ServiceManagerCategoryID,ne,1", String.Empty) &
            If(ActiveOnly, If(ExcludeUnassigned, ";", "&filterExpression=") &
                    "IsActive,eq,true", String.Empty)
        ' With both options True the path ends
        ' "&filterExpression=ServiceManagerCategoryID,ne,1;IsActive,eq,true", the semicolon
        ' joining a second condition to the existing filter. With only ActiveOnly it ends
        ' "&filterExpression=IsActive,eq,true", and with both False no filter is added.
        RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, SearchFields)
        'Process the return code form the rest call
        ReturnCode.ProcessRMAPIError(RMAPIResponse, False)

        'Create the return dt
        ServiceManagerCategoriesDT.Columns.Add("ServiceManagerCategoryID", Type.GetType("System.Int32"))
        ServiceManagerCategoriesDT.Columns.Add("Name", Type.GetType("System.String"))
        ServiceManagerCategoriesDT.Columns.Add("Description", Type.GetType("System.String"))
        ServiceManagerCategoriesDT.Columns.Add("SortOrder", Type.GetType("System.Int32"))

        ' Parsing runs only when the processed return code is zero and the body is non-empty, so
        ' errors yield an empty table.
        If ReturnCode.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim ServiceManagerCategoriesJO As JObject
            Dim row As DataRow


            Dim ServiceManagerCategoriesJA As JArray = JArray.Parse(RMAPIResponse.ReturnData)

            ' Each array element is read as an object and copied field by field into a new row. A
            ' DataView later sorts the rows ascending by SortOrder, so values 3, 1, 2 come back as
            ' 1, 2, 3.
            For Each ServiceManagerCategoriesJO In ServiceManagerCategoriesJA

                row = ServiceManagerCategoriesDT.NewRow()
                row("ServiceManagerCategoryID") = ServiceManagerCategoriesJO("ServiceManagerCategoryID")
                row("Name") = ServiceManagerCategoriesJO("Name")
                row("Description") = ServiceManagerCategoriesJO("Description")
                row("SortOrder") = ServiceManagerCategoriesJO("SortOrder")
                ServiceManagerCategoriesDT.Rows.Add(row)
            Next
        End If

        'Create the view to sort the table
        Dim ServiceManagerCategoriesDW As New DataView(ServiceManagerCategoriesDT) With {
            .Sort = "SortOrder"
        }
        'Assign the view (sorted table) to the dt to return
        ServiceManagerCategoriesDT = ServiceManagerCategoriesDW.ToTable

        'Return the table
        Return ServiceManagerCategoriesDT
    End Function

End Class
