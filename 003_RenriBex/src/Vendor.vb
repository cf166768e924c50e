''' <summary>
''' Models a vendor record and gathers the operations that read and write vendors. Create serializes
''' the instance to JSON and posts it through RentManagerAPIHelper, while the GetVendors overloads,
''' GetVendor, GetAddressTypes and GetPhoneNumberTypes fetch JSON and reshape it into DataTables
''' with fixed column names. IsVendor1099 builds on GetVendor, so it depends on that method's column
''' names. The credit-card, phone and e-mail lookups bypass the REST helper and run SQL built from
''' integer IDs through DataProvider or MySQLHelper. The REST-backed table methods add rows only
''' when the response carries data, so an unsuccessful call yields a table with its columns and no
''' rows.
''' </summary>
Public Class Vendor

    Public Const ParentTypeVendor As Integer = 6

    Public Property VendorID As Integer
    Public Property Name As String
    Public Property Payee As String
    Public Property TaxID As String
    Public Property Is1099 As Boolean
    Public Property IsActive As Boolean
    Public Property IsPrivate As Boolean
    Public Property DefaultTermID As Integer
    Public Property DefaultAccountID As Integer
    Public Property PaymentMethod As String
    Public Property Comment As String
    ''' <summary>
    ''' Addresses and Contact start as new instances because Create reads Addresses.Count and
    ''' Contact.PhoneNumbers.Count to choose its embeds; replacing either with Nothing makes Create
    ''' fail with a null reference.
    ''' </summary>
    Public Property Addresses As New List(Of Address)
    Public Property Contact As New Contact
    Public Property VendorProperties As New List(Of VendorPropertiesModel)

    ''' <summary>
    ''' Only PropertyID is serialized for each entry; VendorProperties is always named in Create's
    ''' embeds, even when the list is empty.
    ''' </summary>
    Public Class VendorPropertiesModel
        Public Property PropertyID As Integer
    End Class
    Public Function Create(RestURL As String, APIToken As String) As PFDataResponse
        Dim RMAPIHelper1 As New RentManagerAPIHelper
        Dim Response1 As New PFDataResponse
        ' Example: with two addresses and no phone numbers this yields
        ' "?embeds=VendorProperties,Addresses," and the TrimEnd below turns it into
        ' "?embeds=VendorProperties,Addresses".
        Dim Embeds As String = "?embeds=VendorProperties," &
            If(Addresses.Count > 0, "Addresses,", String.Empty) &
            If(Me.Contact.PhoneNumbers.Count > 0, "Contact,Contact.PhoneNumbers,", String.Empty)
        ' Removes the trailing comma left by whichever segment came last; VendorProperties is
        ' always present, so the embeds list is never empty.
        Embeds = Embeds.TrimEnd(","c)
        Dim RelativePath As String
        RelativePath = "/Vendors" & Embeds
        ' Unspecified handling writes any DateTime values in the object graph without converting
        ' them to UTC or local time.
        Dim Settings1 As New Newtonsoft.Json.JsonSerializerSettings With {.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified}
        Dim JSON1 As String
        ' The whole instance, including its nested address, contact and property lists, becomes
        ' the request body.
        JSON1 = Newtonsoft.Json.JsonConvert.SerializeObject(Me, Settings1)
        Dim RMAPIResponse1 As RMAPIResponse = RMAPIHelper1.PostRentManagerData(RestURL, APIToken, RelativePath, JSON1)
        ' Create returns only the PFDataResponse that ProcessRMAPIError builds from the raw
        ' response; the instance is not updated, so VendorID keeps whatever value it had before
        ' the call.
        Response1.ProcessRMAPIError(RMAPIResponse1, False)
        Return Response1
    End Function
    ''' <summary>
    ''' Gets a datatable of vendors
    ''' </summary>
    ''' <param name="RestURL"></param>
    ''' <param name="APIToken"></param>
    ''' <param name="ActiveOnly"></param>
    ''' <returns></returns>
    Public Function GetVendors(RestURL As String, APIToken As String, Optional ActiveOnly As Boolean = True) As DataTable
        Dim RMAPIHelper1 As New RentManagerAPIHelper
        Dim DT1 As New DataTable

        Dim RelativePath As String
        ' Example: with ActiveOnly True the path is
        ' "/Vendors/Search?fields=Is1099,IsActive,Name,VendorID&filterExpression=IsActive,eq,true&PageSize=5000";
        ' with False the filter is dropped and inactive vendors are included. A single request is
        ' made, so no further pages are fetched here.
        RelativePath = "/Vendors/Search?fields=Is1099,IsActive,Name,VendorID" &
            If(ActiveOnly, "&filterExpression=IsActive,eq,true", String.Empty) & "&PageSize=5000"
        ' Deserializes into the private VendorForGetVendors shape, which holds just the four
        ' requested fields.
        Dim Response1 As PFDataResponse(Of VendorForGetVendors) = RMAPIHelper1.GetRentManagerData(Of VendorForGetVendors)(RestURL, APIToken, RelativePath)
        ' These column names, VendorName rather than Name in particular, match the other
        ' GetVendors overload and the first four columns of GetVendor, so callers can treat the
        ' results alike.
        DT1.Columns.Add("VendorID", System.Type.GetType("System.Int32"))
        DT1.Columns.Add("VendorName", System.Type.GetType("System.String"))
        DT1.Columns.Add("Is1099", System.Type.GetType("System.Boolean"))
        DT1.Columns.Add("IsActive", System.Type.GetType("System.Boolean"))
        ' When ValueList is Nothing the loop is skipped and the table is returned with its columns
        ' and no rows.
        If Response1.ValueList IsNot Nothing Then
            For Each vendor1 As VendorForGetVendors In Response1.ValueList
                Dim NewRow As DataRow = DT1.NewRow
                NewRow("VendorID") = vendor1.VendorID
                NewRow("VendorName") = vendor1.Name
                NewRow("Is1099") = vendor1.Is1099
                NewRow("IsActive") = vendor1.IsActive
                DT1.Rows.Add(NewRow)
            Next
        End If
        ' Sorting through a DataView and calling ToTable returns a new table ordered by
        ' VendorName, ascending by default.
        Return (New DataView(DT1) With {.Sort = "VendorName "}).ToTable
    End Function

    Private Class VendorForGetVendors
        Public Property VendorID As Integer
        Public Property Name As String
        Public Property Is1099 As Boolean
        Public Property IsActive As Boolean
    End Class

    Public Function GetVendors(RestURL As String, APIToken As String, Parms As GetVendorsParms) As DataTable
        ' Builds a semicolon-separated filter from whichever conditions Parms sets; example:
        ' VendorIDs {3, 7} and IsActive True give "VendorID,in,(3,7);IsActive,eq,True" once the
        ' trailing semicolon is trimmed.
        Dim FilterExpression1 As String = String.Empty
        If Parms.VendorIDs IsNot Nothing AndAlso Parms.VendorIDs.Count > 0 Then
            FilterExpression1 = "VendorID,in,(" & String.Join(",", Parms.VendorIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If
        Dim FilterExpression2 As String = String.Empty
        ' IsNothing is true only when the nullable has no value, so IsActive False is still sent
        ' as a filter rather than ignored.
        If Not IsNothing(Parms.IsActive) Then
            FilterExpression2 = "IsActive,eq," & Parms.IsActive.ToString & ";"
        End If
        ' With neither condition set, the filter is an empty string.
        Dim filterExpression As String = (FilterExpression1 & FilterExpression2).TrimEnd(";"c)
        Dim fields As String = ("Is1099,IsActive,Name,VendorID,").TrimEnd(","c)
        Dim embeds As String = String.Empty
        Dim RelativePath As String = "/Vendors/Search"
        ' Unlike the first overload, the search options are posted to /Vendors/Search as a
        ' GetOptionsModel instead of being encoded in the path.
        Dim options1 As New RentManagerAPIHelper.GetOptionsModel With
            {
                .Embeds = embeds,
                .FilterExpression = filterExpression,
                .Fields = fields,
                .PageNumber = -1,
                .PageSize = -1
            }
        Dim RMAPIHelper1 As New RentManagerAPIHelper
        ' Results are deserialized as full Vendor objects, though only the four requested fields
        ' are read below.
        Dim Response1 As PFDataResponse(Of Vendor) = RMAPIHelper1.PostRentManagerData(Of Vendor)(RestURL, APIToken, RelativePath, options1)
        Dim DT1 As New DataTable
        DT1.Columns.Add("VendorID", System.Type.GetType("System.Int32"))
        DT1.Columns.Add("VendorName", System.Type.GetType("System.String"))
        DT1.Columns.Add("Is1099", System.Type.GetType("System.Boolean"))
        DT1.Columns.Add("IsActive", System.Type.GetType("System.Boolean"))
        ' Iterates ValueListOrEmpty, with no separate Nothing check as in the first overload.
        For Each vendor1 As Vendor In Response1.ValueListOrEmpty
            Dim NewRow As DataRow = DT1.NewRow
            NewRow("VendorID") = vendor1.VendorID
            NewRow("VendorName") = vendor1.Name
            NewRow("Is1099") = vendor1.Is1099
            NewRow("IsActive") = vendor1.IsActive
            DT1.Rows.Add(NewRow)
        Next
        Return (New DataView(DT1) With {.Sort = "VendorName "}).ToTable
    End Function

    ''' <summary>
    ''' Both members are optional: a Nothing or empty VendorIDs list and an IsActive without a value
    ''' each leave their condition out of the filter.
    ''' </summary>
    Public Class GetVendorsParms
        Public Property VendorIDs As List(Of Integer)
        Public Property IsActive As Boolean?
    End Class

    ''' <summary>
    ''' Fetches one vendor by ID with a fixed field list and returns it as a one-row table; its
    ''' columns extend those of GetVendors, with DefaultAccountID renamed GLAccountDefaultID.
    ''' </summary>
    Public Function GetVendor(RestURL As String, APIToken As String, VendorID As Integer) As DataTable
        Dim RMAPIHelper1 As New RentManagerAPIHelper
        Dim Response1 As New PFDataResponse
        Dim DT1 As New DataTable
        Dim RelativePath As String
        RelativePath = "/Vendors/" & VendorID.ToString & "?fields=DefaultAccountID,DefaultTermID,Is1099,IsActive,Name,PaymentMethod,VendorID"
        Dim RMAPIResponse1 As RMAPIResponse = RMAPIHelper1.GetRentManagerData(RestURL, APIToken, RelativePath)
        Response1.ProcessRMAPIError(RMAPIResponse1, False)
        DT1.Columns.Add("VendorID", System.Type.GetType("System.Int32"))
        DT1.Columns.Add("VendorName", System.Type.GetType("System.String"))
        DT1.Columns.Add("Is1099", System.Type.GetType("System.Boolean"))
        DT1.Columns.Add("IsActive", System.Type.GetType("System.Boolean"))
        DT1.Columns.Add("GLAccountDefaultID", System.Type.GetType("System.Int32"))
        DT1.Columns.Add("PaymentMethod", System.Type.GetType("System.String"))
        DT1.Columns.Add("DefaultTermID", System.Type.GetType("System.Int32"))
        ' A row is added only when ReturnCode is 0 and the body is non-empty; otherwise the table
        ' keeps its columns and has no rows.
        If Response1.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse1.ReturnData) Then
            Dim JSON1 As Newtonsoft.Json.Linq.JObject
            ' The body is parsed as a single JSON object and each field is read by its API name
            ' into the renamed column.
            JSON1 = Newtonsoft.Json.Linq.JObject.Parse(RMAPIResponse1.ReturnData)
            Dim NewRow As DataRow = DT1.NewRow
            NewRow("VendorID") = JSON1.Item("VendorID")
            NewRow("VendorName") = JSON1.Item("Name")
            NewRow("Is1099") = JSON1.Item("Is1099")
            NewRow("IsActive") = JSON1.Item("IsActive")
            NewRow("GLAccountDefaultID") = JSON1.Item("DefaultAccountID")
            NewRow("PaymentMethod") = JSON1.Item("PaymentMethod")
            NewRow("DefaultTermID") = JSON1.Item("DefaultTermID")
            DT1.Rows.Add(NewRow)
        End If
        Return DT1
    End Function
    ''' <summary>
    ''' Returns the Is1099 flag only when GetVendor yields exactly one row; the empty table
    ''' GetVendor returns for a failed or empty call gives False, so callers get False both for a
    ''' non-1099 vendor and for a failed lookup.
    ''' </summary>
    Public Function IsVendor1099(RestURL As String, APIToken As String, VendorID As Integer) As Boolean
        Dim DT1 As DataTable = GetVendor(RestURL, APIToken, VendorID)
        If DT1.Rows.Count = 1 Then
            ' found one vendor match
            Return CBool(DT1(0).Item("Is1099"))
        Else ' found no or more than one vendor match -- this shouldn't happen
            Return False
        End If
    End Function

    ''' <summary>
    ''' The two public overloads differ only in how the database is reached; each passes Nothing for
    ''' the other connection argument to the private worker, which hands both to
    ''' DataProvider.GetDataTable.
    ''' </summary>
    Public Function GetVendorToPayCreditCard(ConnectionString As String, ClientID As Integer, CreditCardID As Integer) As Integer
        Return GetVendorToPayCreditCard(ConnectionString, Nothing, ClientID, CreditCardID)
    End Function

    Public Function GetVendorToPayCreditCard(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, CreditCardID As Integer) As Integer
        Return GetVendorToPayCreditCard(Nothing, BridgeParams, ClientID, CreditCardID)
    End Function

    ''' <summary>
    ''' Finds the vendor linked to the client GL account whose ID is CreditCardID; returns -1 unless
    ''' exactly one row matches, so callers must check for -1 before using the result.
    ''' </summary>
    Private Function GetVendorToPayCreditCard(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, CreditCardID As Integer) As Integer
        Dim DP1 As New DataProvider
        Dim selectSQL1 As String = "SELECT GL.GLAccountID, GL.VendorID From ClientGLAccounts GL WHERE GL.ClientID = " & ClientID.ToString & " AND GL.GLAccountID = " & CreditCardID.ToString
        Dim DT1 As DataTable = DP1.GetDataTable(ConnectionString, BridgeParams, selectSQL1)
        If DT1.Rows.Count <> 1 Then
            ' found no credit card or more than one credit card (this shouldn't happen)
            Return -1
        End If
        ' CInt throws if the matched row's VendorID is DBNull.
        Dim vendorID As Integer = CInt(DT1(0).Item("VendorID"))
        Return vendorID
    End Function

    ''' <summary>
    ''' Joins vendor, account, contact and phone tables for one vendor; each optional flag appends
    ''' its own AND clause, so both True add "AND P.IsPrimary = 1 AND P.IsTextReady = 1 ".
    ''' </summary>
    Public Function GetPhoneNumbersForVendor(ConnectionString As String, VendorID As Integer, Optional PrimaryPhoneNumberOnly As Boolean = False,
                                             Optional TextableNumbersOnly As Boolean = False) As DataTable
        Dim MSH1 As New MySQLHelper
        Dim SQLConditions1 As String = ""
        Dim SelectSQL1 As String = "SELECT V.VendorID, A.Name, C.NameLast, P.PhoneNumberID, P.PhoneNumber, P.IsPrimary, P.IsTextReady, P.StrippedPhoneNumber From vendors V" &
            " INNER Join accounts A ON A.AccountID = V.VendorID" &
            " INNER Join contacts C ON V.VendorID = C.EntityKeyID" &
            " INNER Join phonenumbers P ON C.ContactID = P.EntityKeyID" &
            " WHERE P.EntityTypeID = 8" &
            " And V.VendorID = " & VendorID.ToString & " "
        ' Each fragment begins with AND and ends with a space, relying on the base query already
        ' ending in a space so the concatenated SQL stays well formed.
        If PrimaryPhoneNumberOnly Then
            SQLConditions1 &= "AND P.IsPrimary = 1 "
        End If
        If TextableNumbersOnly Then
            SQLConditions1 &= "AND P.IsTextReady = 1 "
        End If
        SelectSQL1 &= SQLConditions1
        Dim DTTenantPhoneNumbers As DataTable = MSH1.GetDataTable(ConnectionString, SelectSQL1)
        Return DTTenantPhoneNumbers
    End Function

    ''' <summary>
    ''' Returns a row for each contact whose EntityKeyID equals the vendor ID, together with the
    ''' account name.
    ''' </summary>
    Public Function GetEmailAddressForVendor(ConnectionString As String, VendorID As Integer) As DataTable
        Dim MSH1 As New MySQLHelper
        Dim SelectSQL1 As String = "SELECT V.VendorID, A.Name, C.NameLast, C.Email From vendors V" &
            " INNER Join accounts A ON A.AccountID = V.VendorID" &
            " INNER Join contacts C ON V.VendorID = C.EntityKeyID" &
            " WHERE V.VendorID = " & VendorID.ToString & " "
        Dim DT1 As DataTable = MSH1.GetDataTable(ConnectionString, SelectSQL1)
        Return DT1
    End Function

    ''' <summary>
    ''' The body is parsed as a JSON array and each element becomes one row in the order received;
    ''' SortOrder is copied but not applied.
    ''' </summary>
    Public Function GetAddressTypes(RestURL As String, APIToken As String) As DataTable
        Dim RMAPIHelper1 As New RentManagerAPIHelper
        Dim Response1 As New PFDataResponse
        Dim DT1 As New DataTable
        Dim RelativePath As String
        RelativePath = "/Vendors/AddressTypes"
        Dim RMAPIResponse1 As RMAPIResponse = RMAPIHelper1.GetRentManagerData(RestURL, APIToken, RelativePath)
        Response1.ProcessRMAPIError(RMAPIResponse1, False)
        DT1.Columns.Add("AddressTypeID", System.Type.GetType("System.Int32"))
        DT1.Columns.Add("Name", System.Type.GetType("System.String"))
        DT1.Columns.Add("SortOrder", System.Type.GetType("System.Int32"))
        If Response1.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse1.ReturnData) Then
            Dim JSON1 As Newtonsoft.Json.Linq.JArray
            JSON1 = Newtonsoft.Json.Linq.JArray.Parse(RMAPIResponse1.ReturnData)
            ' The For Each casts every array element to JObject, so a non-object element throws an
            ' InvalidCastException.
            For Each LineItem As Newtonsoft.Json.Linq.JObject In JSON1
                Dim NewRow As DataRow = DT1.NewRow
                NewRow("AddressTypeID") = LineItem.Item("AddressTypeID")
                NewRow("Name") = LineItem.Item("Name")
                NewRow("SortOrder") = LineItem.Item("SortOrder")
                DT1.Rows.Add(NewRow)
            Next
        End If
        Return DT1
    End Function

    ''' <summary>
    ''' Follows the same steps as GetAddressTypes against /Vendors/PhoneNumberTypes, with
    ''' PhoneNumberTypeID as the key column.
    ''' </summary>
    Public Function GetPhoneNumberTypes(RestURL As String, APIToken As String) As DataTable
        Dim RMAPIHelper1 As New RentManagerAPIHelper
        Dim Response1 As New PFDataResponse
        Dim DT1 As New DataTable

        Dim RelativePath As String
        RelativePath = "/Vendors/PhoneNumberTypes"
        Dim RMAPIResponse1 As RMAPIResponse = RMAPIHelper1.GetRentManagerData(RestURL, APIToken, RelativePath)
        Response1.ProcessRMAPIError(RMAPIResponse1, False)
        DT1.Columns.Add("PhoneNumberTypeID", System.Type.GetType("System.Int32"))
        DT1.Columns.Add("Name", System.Type.GetType("System.String"))
        DT1.Columns.Add("SortOrder", System.Type.GetType("System.Int32"))
        If Response1.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse1.ReturnData) Then
            Dim JSON1 As Newtonsoft.Json.Linq.JArray
            JSON1 = Newtonsoft.Json.Linq.JArray.Parse(RMAPIResponse1.ReturnData)
            For Each LineItem As Newtonsoft.Json.Linq.JObject In JSON1
                Dim NewRow As DataRow = DT1.NewRow
                NewRow("PhoneNumberTypeID") = LineItem.Item("PhoneNumberTypeID")
                NewRow("Name") = LineItem.Item("Name")
                NewRow("SortOrder") = LineItem.Item("SortOrder")
                DT1.Rows.Add(NewRow)
            Next
        End If
        Return DT1
    End Function
End Class
