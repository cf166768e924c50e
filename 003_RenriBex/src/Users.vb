' Fetches user records from a remote REST API and reshapes them into DataTables, typed response
' objects or single numeric values. Each calling method builds a resource path and query string
' (fields, embeds and filter expressions), sends it through a new RentManagerAPIHelper, and hands
' the raw reply to PFDataResponse.ProcessRMAPIError. Methods that build tables parse the JSON with
' Newtonsoft only when ReturnCode is 0 and the returned text is not empty; otherwise they return a
' table that has its columns but no rows. GetBillRate and GetVendorID build on GetUserDefinedValue
' and read the NumericValue of the first matching record. Users is also the type argument for the
' typed reads in GetCurrentUser and the filtered GetUsers, while the nested classes carry property
' links and filter options.
Imports System.Security.AccessControl
Imports System.Text.Json
Imports Newtonsoft.Json
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json.Linq
''' <summary>
''' Holds one user's data and the methods that query and update users; the base URL and API token
''' are passed to every call rather than stored on the instance.
''' </summary>
Public Class Users

    ''' <summary>
    ''' Picks the sort column in the DataTable overload of GetUsers: SortByUserName sorts on
    ''' Username, and every other value falls to Lastname.
    ''' </summary>
    Public Enum UserSortOrder
        SortByUserName
        SortByLastName
    End Enum
    Private _UserID As Integer
    Public Property UserID As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            _UserID = value
        End Set
    End Property

    Private _Username As String
    Public Property Username As String
        Get
            Return _Username
        End Get
        Set(ByVal value As String)
            _Username = value
        End Set
    End Property

    Private _Lastname As String
    Public Property Lastname As String
        Get
            Return _Lastname
        End Get
        Set(ByVal value As String)
            _Lastname = value
        End Set
    End Property

    Private _Firstname As String
    Public Property Firstname As String
        Get
            Return _Firstname
        End Get
        Set(ByVal value As String)
            _Firstname = value
        End Set
    End Property

    Private _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _IsActive As Boolean
    Public Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            _IsActive = value
        End Set
    End Property

    Private _IsGroup As Boolean
    Public Property IsGroup As Boolean
        Get
            Return _IsGroup
        End Get
        Set(ByVal value As Boolean)
            _IsGroup = value
        End Set
    End Property

    Private _IsLeasingAgent As Boolean
    Public Property IsLeasingAgent As Boolean
        Get
            Return _IsLeasingAgent
        End Get
        Set(ByVal value As Boolean)
            _IsLeasingAgent = value
        End Set
    End Property


    Private _Email As String
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, so a new instance never returns Nothing here unless a caller
    ''' assigns Nothing.
    ''' </summary>
    Private _UserProperties As List(Of UserPropertiesModel) = New List(Of UserPropertiesModel)
    Public Property UserProperties As List(Of UserPropertiesModel)
        Get
            Return _UserProperties
        End Get
        Set(ByVal value As List(Of UserPropertiesModel))
            _UserProperties = value
        End Set
    End Property

    ''' <summary>
    ''' Fixed at 10 and exposed through a property with no setter, so it cannot change after
    ''' construction.
    ''' </summary>
    Private _ParentTypeUser As Integer = 10
    Public ReadOnly Property ParentTypeUser As Integer
        Get
            Return Me._ParentTypeUser
        End Get
    End Property
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Returns a one-row table for the given user, with phone columns filled only from a phone
    ''' entry that matches the test in the loop below.
    ''' </summary>
    Public Function GetUser(ByVal RestURL As String, ByVal APIToken As String, ByVal UserID As Integer) As DataTable

        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim RESTCommand As String = ""
        Dim RMAPIResponseObject As RMAPIResponse
        Dim ReturnDataTable As New DataTable
        Dim drow As DataRow
        Dim ReturnDataObject As JObject
        Dim PhoneNumbers As JArray
        Dim phoneNumber As JObject

        ' For UserID 42 the path reads "/Users/42?embeds=PhoneNumbers&fields=...", where the
        ' parenthesised list after PhoneNumbers selects which fields of each embedded phone entry
        ' come back.
        RESTCommand = "/Users/" & UserID.ToString & "?embeds=PhoneNumbers" &
                                  "&" &
                                  "fields=Email,Firstname,Lastname,PhoneNumbers(PhoneNumberID,PhoneNumber,IsPrimary,IsTextReady,Extension,StrippedPhoneNumber,IsOptOut,PhoneNumberTypeID),UserID,Username"
        RMAPIResponseObject = RMAPIHelper.GetRentManagerData(RestURL, APIToken, RESTCommand)
        ' The reply is passed in before any parsing, and the ReturnCode it leaves on
        ' ResponseObject decides below whether the JSON is read at all.
        ResponseObject.ProcessRMAPIError(RMAPIResponseObject, False)

        ' Columns are added before the status check, so callers get the same schema even when the
        ' request fails and the table has no rows.
        ReturnDataTable.Columns.Add("UserID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Username", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Lastname", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Firstname", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("UserFullName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Email", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("PhoneNumberID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("PhoneNumberTypeID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("PhoneNumber", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Extension", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("StrippedPhoneNumber", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("IsPrimary", Type.GetType("System.Boolean"))
        ReturnDataTable.Columns.Add("IsTextReady", Type.GetType("System.Boolean"))
        ReturnDataTable.Columns.Add("IsOptOut", Type.GetType("System.Boolean"))

        ' The row is built only on a zero ReturnCode with non-empty data; any other outcome
        ' returns the empty, fully shaped table.
        If ResponseObject.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponseObject.ReturnData) Then

            ReturnDataObject = JObject.Parse(RMAPIResponseObject.ReturnData)

            drow = ReturnDataTable.NewRow
            drow("UserID") = ReturnDataObject("UserID")
            drow("Username") = ReturnDataObject("Username")
            drow("Lastname") = ReturnDataObject("Lastname")
            drow("Firstname") = ReturnDataObject("Firstname")
            ' Built as Lastname, comma, space, Firstname; a Lastname of "A" and a Firstname of "B"
            ' give "A, B".
            drow("UserFullName") = ReturnDataObject("Lastname").ToString & ", " & ReturnDataObject("Firstname").ToString
            drow("Email") = ReturnDataObject("Email")

            ' The embedded phone list is read from the key requested through embeds=PhoneNumbers
            ' in the path.
            PhoneNumbers = ReturnDataObject("PhoneNumbers")
            For Each phoneNumber In PhoneNumbers
                ' Only a phone with type ID 17 whose IsTextReady flag converts to True is copied;
                ' if several match, each one overwrites the same row fields and the last one
                ' stays, and if none match the phone columns stay DBNull.
                If Convert.ToInt32(phoneNumber("PhoneNumberTypeID")) = 17 And Convert.ToBoolean(phoneNumber("IsTextReady")) Then
                    drow("PhoneNumberID") = phoneNumber("PhoneNumberID")
                    drow("PhoneNumberTypeID") = phoneNumber("PhoneNumberTypeID")
                    drow("PhoneNumber") = phoneNumber("PhoneNumber")
                    drow("Extension") = phoneNumber("Extension")
                    drow("StrippedPhoneNumber") = phoneNumber("StrippedPhoneNumber")
                    drow("IsPrimary") = phoneNumber("IsPrimary")
                    drow("IsTextReady") = phoneNumber("IsTextReady")
                    drow("IsOptOut") = phoneNumber("IsOptOut")
                End If
            Next
            ' The row is added once, after the loop, whatever number of phones matched.
            ReturnDataTable.Rows.Add(drow)

        End If

        Return ReturnDataTable

    End Function

    ''' <summary>
    ''' Returns a table of non-group, non-partner users, optionally restricted to active ones and
    ''' excluding UserID 0, sorted by the chosen column.
    ''' </summary>
    Public Function GetUsers(ByVal RestURL As String, ByVal APIToken As String,
                             Optional ByVal ActiveOnly As Boolean = True,
                             Optional IncludeUnassignedUser As Boolean = False,
                             Optional SortOrder As UserSortOrder = UserSortOrder.SortByUserName) As DataTable

        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim RESTCommand As String = ""
        Dim RMAPIResponseObject As RMAPIResponse
        Dim ReturnDataTable As New DataTable
        Dim drow As DataRow
        Dim ReturnDataArray As JArray
        Dim ReturnDataObject As JObject

        ' With the defaults (ActiveOnly True, IncludeUnassignedUser False) the filter becomes
        ' "IsGroup,eq,false;IsPartnerUser,eq,false;IsActive,eq,True;UserID,ne,0"; each optional
        ' clause carries its own leading semicolon, so skipping it leaves the expression well
        ' formed.
        RESTCommand = "/Users/Search?filterExpression=IsGroup,eq,false;IsPartnerUser,eq,false" &
                      If(ActiveOnly = True, ";IsActive,eq,True", String.Empty) &
                      If(IncludeUnassignedUser = False, ";UserID,ne,0", String.Empty) &
                      "&" &
                      "fields=Email,Firstname,Lastname,UserID,Username"

        RMAPIResponseObject = RMAPIHelper.GetRentManagerData(RestURL, APIToken, RESTCommand)
        ResponseObject.ProcessRMAPIError(RMAPIResponseObject, False)

        ' The schema is set before the status check so an empty result still has these six
        ' columns.
        ReturnDataTable.Columns.Add("UserID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Username", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Lastname", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Firstname", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("UserFullName", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Email", Type.GetType("System.String"))

        If ResponseObject.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponseObject.ReturnData) Then

            ' The search endpoint replies with a JSON array, unlike the single object returned by
            ' "/Users/{id}" in GetUser.
            ReturnDataArray = JArray.Parse(RMAPIResponseObject.ReturnData)

            ' Each array element is taken as a JObject and becomes one row, so the row count
            ' equals the number of users returned.
            For Each ReturnDataObject In ReturnDataArray
                drow = ReturnDataTable.NewRow
                drow("UserID") = ReturnDataObject("UserID")
                drow("Username") = ReturnDataObject("Username")
                drow("Lastname") = ReturnDataObject("Lastname")
                drow("Firstname") = ReturnDataObject("Firstname")
                drow("UserFullName") = ReturnDataObject("Lastname").ToString & ", " & ReturnDataObject("Firstname").ToString
                drow("Email") = ReturnDataObject("Email")
                ReturnDataTable.Rows.Add(drow)
            Next

        End If

        Dim DefaultView As DataView
        Dim SortText As String = ""

        ' Sorting runs on a DataView over the filled table, and ToTable copies the rows out in the
        ' view's order, so the returned table is already sorted.
        DefaultView = New DataView(ReturnDataTable)
        Select Case SortOrder
            Case UserSortOrder.SortByUserName
                SortText = "Username"
            Case Else
                SortText = "Lastname"
        End Select

        DefaultView.Sort = SortText

        Return DefaultView.ToTable

    End Function
    ''' <summary>
    ''' Reads the user tied to the API token and returns it as a typed Users object inside the
    ''' response rather than as a table.
    ''' </summary>
    Public Function GetCurrentUser(ByVal RestURL As String, ByVal APIToken As String, ByVal Parms As GetCurrentUserParms) As PFDataResponse(Of Users)
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim ReturnDataTable As New DataTable
        Dim RESTCommand As String

        ' The optional clause ends with a comma and TrimEnd removes it; without properties the
        ' list ends at "IsGroup", and with them it ends at "PropertyID)".
        Dim fieldsList As String = ("UserID,SupervisorID,Username,Lastname,Firstname,Name,Email,HasAPIAccess,IsActive,IsAdmin,IsGroup," &
            If(Parms.IncludeUserProperties, "UserProperties(UserPropertyID,UserID,PropertyID),", String.Empty)).TrimEnd(",")


        Dim embeds As String = String.Empty
        ' Yields "embeds=UserProperties" when properties are requested and an empty string
        ' otherwise.
        embeds = (If(Parms.IncludeUserProperties,
                                "embeds=UserProperties,",
                                String.Empty)).TrimEnd(",")


        ' The embeds parameter is appended with "&" only when non-empty, giving
        ' "/Current/User?fields=...&embeds=UserProperties" or just "/Current/User?fields=...".
        RESTCommand = String.Format("/Current/User?fields={0}",
                                     fieldsList) &
                                    If(embeds.Length > 0, String.Format("&{0}", embeds), String.Empty)

        Dim ReturnUser As PFDataResponse(Of Users)

        ' The generic helper call returns the typed response directly, so this method does not use
        ' ProcessRMAPIError or a DataTable.
        ReturnUser = RMAPIHelper.GetRentManagerDataObject(Of Users)(RestURL, APIToken, RESTCommand)


        Return ReturnUser
    End Function

    ''' <summary>
    ''' Returns the NumericValue of the user's value for the given user-defined field as a Decimal,
    ''' or 0 when the call fails, nothing is returned or the value is not numeric.
    ''' </summary>
    Public Function GetBillRate(ByVal RestURL As String, ByVal APIToken As String, ByVal UserID As Integer, ByVal UserUDFIDBillRate As Integer) As Decimal
        Dim ResponseObject As PFDataResponse
        Dim BillRate As Decimal
        Dim strRate As String
        Dim ReturnDataArray As JArray
        Dim ReturnDataObject As JObject

        ' The user-defined value lookup is filtered on both the field ID and the user ID, and its
        ' JSON comes back through ReturnDataAsJSON.
        ResponseObject = GetUserDefinedValue(RestURL, APIToken, UserID, UserUDFIDBillRate)
        If ResponseObject.ReturnCode = 0 And Not String.IsNullOrEmpty(ResponseObject.ReturnDataAsJSON) Then
            ReturnDataArray = JArray.Parse(ResponseObject.ReturnDataAsJSON)
            ' An empty array returns BillRate while it still holds its default of 0.
            If ReturnDataArray.Count = 0 Then Return BillRate
            ' Only the first record is read; any further records for the same field and user are
            ' ignored.
            ReturnDataObject = ReturnDataArray(0)
            strRate = ReturnDataObject("NumericValue")
            ' IsNumeric guards the conversion, so a NumericValue of "42.5" becomes 42.5 and a
            ' non-numeric text becomes 0.
            If IsNumeric(strRate) Then
                BillRate = Convert.ToDecimal(strRate)
            Else
                BillRate = 0.0
            End If
        End If

        Return BillRate
    End Function

    ''' <summary>
    ''' Same lookup as GetBillRate, but reads the NumericValue of the given user-defined field as a
    ''' vendor ID and returns it as an Integer, with 0 for a failed call, an empty result or a
    ''' non-numeric value.
    ''' </summary>
    Public Function GetVendorID(ByVal RestURL As String, ByVal APIToken As String, ByVal UserID As Integer, ByVal UserUDFIDVendorID As Integer) As Integer
        Dim ResponseObject As New PFDataResponse
        Dim VendorID As Decimal
        Dim strVendorID As String
        Dim ReturnDataArray As JArray
        Dim ReturnDataObject As JObject

        ResponseObject = GetUserDefinedValue(RestURL, APIToken, UserID, UserUDFIDVendorID)
        If ResponseObject.ReturnCode = 0 And Not String.IsNullOrEmpty(ResponseObject.ReturnDataAsJSON) Then
            ReturnDataArray = JArray.Parse(ResponseObject.ReturnDataAsJSON)
            ' An empty array returns VendorID while it is still 0.
            If ReturnDataArray.Count = 0 Then Return VendorID
            ReturnDataObject = ReturnDataArray(0)
            strVendorID = ReturnDataObject("NumericValue")
            If IsNumeric(strVendorID) Then
                ' A NumericValue of "12" becomes 12; only the first record's value is used.
                VendorID = Convert.ToInt32(strVendorID)
            Else
                VendorID = 0.0
            End If
        End If

        Return VendorID
    End Function
    ''' <summary>
    ''' Returns a one-row table of the user's name, email and phone fields, with a smaller field
    ''' list than GetUser and no UserFullName column.
    ''' </summary>
    Public Function GetContactInfoForUser(ByVal RestURL As String, ByVal APIToken As String, ByVal UserID As Integer) As DataTable

        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim RESTCommand As String = ""
        Dim RMAPIResponseObject As RMAPIResponse
        Dim ReturnDataTable As New DataTable
        Dim drow As DataRow
        Dim ReturnDataObject As JObject
        Dim PhoneNumbers As JArray
        Dim phoneNumber As JObject

        ' Requests fewer phone fields than GetUser: no extension, type ID or opt-out flag.
        RESTCommand = "/Users/" & UserID.ToString & "?embeds=PhoneNumbers" &
                                  "&" &
                                  "fields=Email,Firstname,Lastname,PhoneNumbers(PhoneNumberID,PhoneNumber,IsPrimary,IsTextReady,StrippedPhoneNumber),UserID,Username"

        RMAPIResponseObject = RMAPIHelper.GetRentManagerData(RestURL, APIToken, RESTCommand)
        ResponseObject.ProcessRMAPIError(RMAPIResponseObject, False)

        ReturnDataTable.Columns.Add("UserID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("Username", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Lastname", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Firstname", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("Email", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("PhoneNumberID", Type.GetType("System.Int32"))
        ReturnDataTable.Columns.Add("PhoneNumber", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("StrippedPhoneNumber", Type.GetType("System.String"))
        ReturnDataTable.Columns.Add("IsPrimary", Type.GetType("System.Boolean"))
        ReturnDataTable.Columns.Add("IsTextReady", Type.GetType("System.Boolean"))

        ' As in GetUser, the row is built only on a zero ReturnCode and non-empty data; otherwise
        ' the table keeps its columns and no rows.
        If ResponseObject.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponseObject.ReturnData) Then

            ReturnDataObject = JObject.Parse(RMAPIResponseObject.ReturnData)

            drow = ReturnDataTable.NewRow
            drow("UserID") = ReturnDataObject("UserID")
            drow("Username") = ReturnDataObject("Username")
            drow("Lastname") = ReturnDataObject("Lastname")
            drow("Firstname") = ReturnDataObject("Firstname")
            drow("Email") = ReturnDataObject("Email")

            PhoneNumbers = ReturnDataObject("PhoneNumbers")
            ' No phone entry is filtered out, so each one overwrites the same fields and the row
            ' ends with the values of the last phone in the list; with no phones those columns
            ' stay DBNull.
            For Each phoneNumber In PhoneNumbers
                drow("PhoneNumberID") = phoneNumber("PhoneNumberID")
                drow("PhoneNumber") = phoneNumber("PhoneNumber")
                drow("StrippedPhoneNumber") = phoneNumber("StrippedPhoneNumber")
                drow("IsPrimary") = phoneNumber("IsPrimary")
                drow("IsTextReady") = phoneNumber("IsTextReady")
            Next
            ReturnDataTable.Rows.Add(drow)

        End If

        Return ReturnDataTable

    End Function

    ''' <summary>
    ''' Returns the raw response for one user's value of one user-defined field, leaving the parsing
    ''' to callers such as GetBillRate and GetVendorID.
    ''' </summary>
    Public Function GetUserDefinedValue(ByVal RestURL As String, ByVal APIToken As String, ByVal UserID As Integer, ByVal UserDefinedFieldID As Integer) As PFDataResponse

        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim RESTCommand As String
        Dim RMAPIResponseObject As RMAPIResponse

        ' For field 5 and user 42 the filter reads
        ' "filters=UserDefinedFieldID,eq,5;User.UserID,eq,42", with the user matched through the
        ' related User object's UserID.
        RESTCommand = "/Users/UserDefinedValues" &
                "?" &
                "fields=UserDefinedValueID,UserDefinedFieldID,ParentID,Name,Value,NumericValue" &
                "&" &
                "filters=UserDefinedFieldID,eq," & UserDefinedFieldID.ToString &
                ";" &
                "User.UserID,eq," & UserID.ToString

        RMAPIResponseObject = RMAPIHelper.GetRentManagerData(RestURL, APIToken, RESTCommand)
        ResponseObject.ProcessRMAPIError(RMAPIResponseObject, False)


        Return ResponseObject

    End Function

    ''' <summary>
    ''' Lists the user-defined fields declared for users, with the table shape decided by
    ''' UserDefinedFields.CreateUserDefinedFieldDatatable.
    ''' </summary>
    Public Function GetUserDefinedFields(ByVal RestURL As String, ByVal APIToken As String) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim ReturnDataTable As DataTable
        Dim RESTCommand As String
        Dim RMAPIResponseObject As RMAPIResponse
        Dim objUserDefinedFields As New UserDefinedFields

        RESTCommand = "/Users/UserDefinedFields"

        RMAPIResponseObject = RMAPIHelper.GetRentManagerData(RestURL, APIToken, RESTCommand)
        ResponseObject.ProcessRMAPIError(RMAPIResponseObject, False)

        ' The processed response goes straight to the table builder, including when the request
        ' failed.
        ReturnDataTable = objUserDefinedFields.CreateUserDefinedFieldDatatable(ResponseObject)

        Return ReturnDataTable

    End Function
    ''' <summary>
    ''' Returns the raw response listing users whose SupervisorID equals the given user ID, with no
    ''' DataTable built here.
    ''' </summary>
    Public Function GetSubordinateUsersForUser(ByVal RestURL As String, ByVal APIToken As String, ByVal UserID As Integer,
         Optional ActiveOnly As Boolean = True) As PFDataResponse

        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim ReturnDataTable As New DataTable
        Dim RESTCommand As String
        Dim RMAPIResponseObject As RMAPIResponse

        ' For UserID 42 and ActiveOnly True the filter reads
        ' "IsActive,eq,true;SupervisorID,eq,42"; with ActiveOnly False only the supervisor clause
        ' remains.
        RESTCommand = "/Users/Search?filterExpression=" & If(ActiveOnly, "IsActive,eq,true;", String.Empty) & "SupervisorID,eq," & UserID.ToString &
                        "&" &
                        "fields=Firstname,IsActive,Lastname,UserID,Username"

        RMAPIResponseObject = RMAPIHelper.GetRentManagerData(RestURL, APIToken, RESTCommand)
        ResponseObject.ProcessRMAPIError(RMAPIResponseObject, False)

        Return ResponseObject

    End Function

    ''' <summary>
    ''' Joins the UserID of each user in list order into a comma-separated string, so IDs 3, 7 and 9
    ''' give "3,7,9".
    ''' </summary>
    Public Shared Function ConvertUserListToString(UserList As List(Of Users)) As String
        Dim user As Users
        Dim strUserList As String = String.Empty
        For Each user In UserList
            strUserList = strUserList & user.UserID.ToString & ","
        Next

        ' The trailing comma from the loop is removed only when something was appended; an empty
        ' list returns an empty string.
        If strUserList.Length > 0 Then
            strUserList = strUserList.TrimEnd(",")
        End If

        Return strUserList

    End Function

    ''' <summary>
    ''' Searches users through the helper's POST call using filter options, returning typed Users
    ''' objects instead of a DataTable.
    ''' </summary>
    Public Function GetUsers(ByVal RestURL As String, ByVal APIToken As String, ByVal Filter As UserFilterParameters) As PFDataResponse(Of Users)
        Dim strUserIDs As String = String.Empty
        ' Each clause is added only for a non-Nothing, non-empty list and ends with its own
        ' semicolon, so any mix of clauses can be joined and trimmed once at the end.
        If Filter.UserIDs IsNot Nothing AndAlso Filter.UserIDs.Count > 0 Then
            strUserIDs = "UserID,in,(" & String.Join(",", Filter.UserIDs.Select(Function(x) x.ToString).ToArray()) & ");"
        End If

        Dim strSupervisorIDs As String = String.Empty
        If Filter.SupervisorIDs IsNot Nothing AndAlso Filter.SupervisorIDs.Count > 0 Then
            strSupervisorIDs = "SupervisorID,in,(" & String.Join(",", Filter.SupervisorIDs.Select(Function(x) x.ToString).ToArray()) & ");"
        End If

        Dim strUsernames As String = String.Empty
        If Filter.Usernames IsNot Nothing AndAlso Filter.Usernames.Count > 0 Then
            ' Usernames are joined as given, with no quoting or escaping added here.
            strUsernames = "Username,in,(" & String.Join(",", Filter.Usernames.Select(Function(x) x).ToArray()) & ");"
        End If

        Dim strIsActive As String = String.Empty
        ' An unset nullable Boolean boxes to Nothing, so IsNothing skips the clause; a set value
        ' prints as "True" or "False".
        If Not IsNothing(Filter.IsActive) Then
            strIsActive = "IsActive,eq," & Filter.IsActive.ToString & ";"
        End If

        Dim strIsLeasingAgent As String = String.Empty
        If Not IsNothing(Filter.IsLeasingAgent) Then
            strIsLeasingAgent = "IsLeasingAgent,eq," & Filter.IsLeasingAgent.ToString & ";"
        End If

        Dim strIsGroup As String = String.Empty
        If Not IsNothing(Filter.IsGroup) Then
            strIsGroup = "IsGroup,eq," & Filter.IsGroup.ToString & ";"
        End If


        ' The clauses join in a fixed order and the last semicolon is trimmed; UserIDs {5,8} with
        ' IsActive True give "UserID,in,(5,8);IsActive,eq,True", and no options at all give an
        ' empty expression.
        Dim FilterExpressionText As String = (strUserIDs & strSupervisorIDs & strIsActive & strIsLeasingAgent & strIsGroup & strUsernames).TrimEnd(";")

        ' Requests IsLeasingAgent, which the current-user field list leaves out; the optional
        ' properties clause loses its trailing comma to TrimEnd just as in GetCurrentUser.
        Dim fieldsList As String = ("UserID,SupervisorID,Username,Lastname,Firstname,Name,Email,HasAPIAccess,IsActive,IsAdmin,IsGroup,IsLeasingAgent," &
            If(Filter.IncludeUserProperties, "UserProperties(UserPropertyID,UserID,PropertyID),", String.Empty)).TrimEnd(",")


        ' The Embeds option takes only the bare name "UserProperties", because the options model
        ' carries it as its own value rather than as a "embeds=" query fragment.
        Dim embeds As String = (If(Filter.IncludeUserProperties,
                                "UserProperties,",
                                String.Empty)).TrimEnd(",")

        Dim restResource As String = "/Users/Search"
        ' The page number and page size are both passed as -1 alongside the filter, fields and
        ' embeds.
        Dim rmOptions As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = embeds,
            .FilterExpression = FilterExpressionText,
            .Fields = fieldsList,
            .PageNumber = -1,
            .PageSize = -1
            }


        Dim objRMAPIHelper As New RentManagerAPIHelper()
        Return objRMAPIHelper.PostRentManagerData(Of Users)(RestURL, APIToken, restResource, rmOptions)
    End Function


    ''' <summary>
    ''' Sends a batch of user-defined values in one request body and returns the processed response.
    ''' </summary>
    Public Function SetUserDefinedValues(ByVal RestURL As String, ByVal APIToken As String, ByVal UDVs As List(Of UserDefinedFields.UserDefinedValue)) As PFDataResponse
        Dim rmAPIHelper As New RentManagerAPIHelper
        Dim ResponseObject As New PFDataResponse
        Dim strRESTResource As String = "/Users/UserDefinedValues"

        ' The whole list is serialized with Newtonsoft's JsonConvert, so the body is a JSON array
        ' with one element per value in list order.
        Dim strUDVs As String = JsonConvert.SerializeObject(UDVs)
        Dim RMAPIResponseObject As RMAPIResponse = rmAPIHelper.PostRentManagerData(RestURL, APIToken, strRESTResource, strUDVs)
        ResponseObject.ProcessRMAPIError(RMAPIResponseObject, False)

        Return ResponseObject

    End Function

    ''' <summary>
    ''' Links a user to a property; its three properties match the subfields requested in
    ''' "UserProperties(UserPropertyID,UserID,PropertyID)".
    ''' </summary>
    Public Class UserPropertiesModel
        Private _UserPropertyID As Integer
        Public Property UserPropertyID As Integer
            Get
                Return _UserPropertyID
            End Get
            Set(ByVal value As Integer)
                _UserPropertyID = value
            End Set
        End Property
        Private _UserID As Integer
        Public Property UserID As Integer
            Get
                Return _UserID
            End Get
            Set(ByVal value As Integer)
                _UserID = value
            End Set
        End Property
        Private _PropertyID As Integer
        Public Property PropertyID As Integer
            Get
                Return _PropertyID
            End Get
            Set(ByVal value As Integer)
                _PropertyID = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Options for the filtered GetUsers overload; lists that are Nothing or empty and flags left
    ''' as Nothing add no clause to the filter expression.
    ''' </summary>
    Public Class UserFilterParameters

        Private _UserIDs As List(Of Integer)
        Public Property UserIDs As List(Of Integer)
            Get
                Return _UserIDs
            End Get
            Set(ByVal value As List(Of Integer))
                _UserIDs = value
            End Set
        End Property

        Private _SupervisorIDs As List(Of Integer)
        Public Property SupervisorIDs As List(Of Integer)
            Get
                Return _SupervisorIDs
            End Get
            Set(ByVal value As List(Of Integer))
                _SupervisorIDs = value
            End Set
        End Property

        Private _Usernames As List(Of String)
        Public Property Usernames As List(Of String)
            Get
                Return _Usernames
            End Get
            Set(ByVal value As List(Of String))
                _Usernames = value
            End Set
        End Property

        ''' <summary>
        ''' Nullable so that "no filter" (Nothing) can be told apart from filtering on False.
        ''' </summary>
        Private _IsActive As Boolean?
        Public Property IsActive As Boolean?
            Get
                Return _IsActive
            End Get
            Set(ByVal value As Boolean?)
                _IsActive = value
            End Set
        End Property

        Private _IsLeasingAgent As Boolean?
        Public Property IsLeasingAgent As Boolean?
            Get
                Return _IsLeasingAgent
            End Get
            Set(ByVal value As Boolean?)
                _IsLeasingAgent = value
            End Set
        End Property

        Private _IsGroup As Boolean?
        Public Property IsGroup As Boolean?
            Get
                Return _IsGroup
            End Get
            Set(ByVal value As Boolean?)
                _IsGroup = value
            End Set
        End Property


        ''' <summary>
        ''' When True, GetUsers adds the UserProperties field group to the field list and sets the
        ''' Embeds option.
        ''' </summary>
        Private _IncludeUserProperties As Boolean
        Public Property IncludeUserProperties As Boolean
            Get
                Return _IncludeUserProperties
            End Get
            Set(ByVal value As Boolean)
                _IncludeUserProperties = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Options for GetCurrentUser; IncludeUserProperties adds both the UserProperties field group
    ''' and the matching embeds parameter to the request.
    ''' </summary>
    Public Class GetCurrentUserParms

        Private _IncludeUserProperties As Boolean
        Public Property IncludeUserProperties As Boolean
            Get
                Return _IncludeUserProperties
            End Get
            Set(ByVal value As Boolean)
                _IncludeUserProperties = value
            End Set
        End Property
    End Class


End Class
