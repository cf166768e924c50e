' Reads and changes tenant data over a REST API through RentManagerAPIHelper, where each call adds
' an endpoint path with its fields, filters, embeds or ordering query to the caller's RestURL and
' APIToken. Most read methods turn the JSON reply into a DataTable with a fixed column set, and
' they fill rows only after ProcessRMAPIError leaves a ReturnCode of 0 and data came back. Write,
' search and user-defined-value calls hand back the PFDataResponse itself for the caller to read.
' Some methods chain others: the register opens from GetTenantBalance, the make-ready lookup goes
' through Leases and then GetTenant, and SendText sends to each number from
' GetPhoneNumbersForTenant. EditTenant serializes the current instance, so its properties must be
' set before it is called.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Tenants

  ''' <summary>
  ''' Builds a ledger for one tenant between StartDate and EndDate, with a running balance that
  ''' starts from the balance on the day before StartDate. Nonnegative amounts go to Charge and
  ''' negative amounts to Payment as a positive figure. For example, an opening balance of 100, then
  ''' a charge of 50, then a payment of -30 gives rows with Balance 150 and 120, and the second row
  ''' shows Payment 30.
  ''' </summary>
  Public Function GetTenantRegister(RestURL As String,
                                    APIToken As String,
                                    TenantID As Integer,
                                    StartDate As Date,
                                    EndDate As Date,
                                    Optional CollapseInvoices As Boolean = False,
                                    Optional SortOrder As RentManagerAPIHelper.SortOrder = RentManagerAPIHelper.SortOrder.Ascending) As DataTable

    ' CollapseInvoices
    ' Summarizes multiple transactions with the same invoice number, date and reference into a single row.

    Dim DA As New RentManagerAPIHelper
    ' The query string selects the transaction fields that the loop below and the collapse
    ' grouping read, including CreateDate for ordering.
    Dim StrURLAddOn As String
    ' A typed response whose ValueList holds the transactions already deserialized as
    ' TenantRegisterModel.
    Dim PFDataRsp As PFDataResponse(Of TenantRegisterModel)

    ' The columns are always created, so the caller gets the same schema even when no transactions
    ' come back.
    Dim DTReturn As New DataTable
    DTReturn.Columns.Add("TransactionType", Type.GetType("System.String"))
    DTReturn.Columns.Add("ID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("TenantID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("PropertyID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("UnitID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("TransactionDate", Type.GetType("System.DateTime"))
    DTReturn.Columns.Add("Reference", Type.GetType("System.String"))
    DTReturn.Columns.Add("InvoiceID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("Type", Type.GetType("System.String"))
    DTReturn.Columns.Add("Comment", Type.GetType("System.String"))
    DTReturn.Columns.Add("Charge", Type.GetType("System.Decimal"))
    DTReturn.Columns.Add("Payment", Type.GetType("System.Decimal"))
    DTReturn.Columns.Add("Balance", Type.GetType("System.Decimal"))

    ' Taking the balance one day before StartDate gives the opening figure, so the first row's
    ' Balance equals that figure plus the first amount.
    Dim Balance As Decimal = GetTenantBalance(RestURL, APIToken, TenantID, StartDate.AddDays(-1))
    Dim TenantList As List(Of TenantRegisterModel)

    ' SortOrder picks the server's date ordering, and the date filter uses the yyyy-MM-dd format
    ' on both ends of the range.
    StrURLAddOn = "/Tenants/" & TenantID.ToString & "/Transactions?orderingOptions=" + If(SortOrder = RentManagerAPIHelper.SortOrder.Descending, "TransactionDateDesc", "TransactionDateAsc") & "&fields=AccountID,Amount,Comment,Description,ID,PropertyID,RunningTotal,TransactionDate,TransactionType,UnitID,Reference,InvoiceID,CreateDate&filters=TransactionDate,bt,(" + StartDate.ToString("yyyy-MM-dd") & "," & EndDate.ToString("yyyy-MM-dd") & ")"
    ' When ValueList is Nothing, no rows are added and an empty table with the full schema is
    ' returned.
    PFDataRsp = DA.GetRentManagerData(Of TenantRegisterModel)(RestURL, APIToken, StrURLAddOn)

    If Not PFDataRsp.ValueList Is Nothing Then

      ' The collapsed list is ordered ascending by date and then by CreateDate whatever SortOrder
      ' is. The descending case is still handled later by inserting each row at the top.
      If CollapseInvoices Then

        ' Only rows with an InvoiceID other than -1 are grouped, on the Key fields; ID and
        ' CreateDate come from the group's first row. Each group becomes one row whose Amount is
        ' the sum of the group, with an empty Comment and Description and a RunningTotal of 0.
        Dim TenantTransactionList = PFDataRsp.ValueList.Where(Function(w) w.InvoiceID <> -1) _
                                                       .GroupBy(Function(g) New With {Key g.TransactionDate, Key g.AccountID, Key g.InvoiceID, Key g.Reference, Key g.PropertyID, Key g.UnitID, Key g.TransactionType, g.ID, g.CreateDate}) _
                                                       .Select(Function(s) New TenantRegisterModel With {.InvoiceID = s.Key.InvoiceID, .Reference = s.Key.Reference, .TransactionDate = s.Key.TransactionDate, .AccountID = s.Key.AccountID, .Comment = String.Empty, .Description = String.Empty, .PropertyID = s.Key.PropertyID, .UnitID = s.Key.UnitID, .ID = s.Key.ID, .CreateDate = s.Key.CreateDate, .RunningTotal = 0, .TransactionType = s.Key.TransactionType, .Amount = s.Sum(Function(t) t.Amount)}) _
                                                       .Union(PFDataRsp.ValueList.Where(Function(w) w.InvoiceID = -1)) _
                                                       .OrderBy(Function(ob) ob.TransactionDate) _
                                                       .ThenBy(Function(tb) tb.CreateDate) _
                                                       .ToList()

        ' Rows with InvoiceID -1 pass through unchanged alongside the grouped rows, so their
        ' Comment, Description and RunningTotal keep their own values.
        TenantList = TenantTransactionList

      Else

        ' List(Of T).Reverse works in place, so this also reverses PFDataRsp.ValueList, because
        ' both names refer to the same list.
        TenantList = PFDataRsp.ValueList
        ' A descending list is walked oldest first, so the balance runs forward in time.
        If SortOrder = RentManagerAPIHelper.SortOrder.Descending Then TenantList.Reverse()

      End If

      ' Each row both adds to Balance and receives it, so the list must be in oldest-first order
      ' here for the balances to be correct.
      For Each rsp As TenantRegisterModel In TenantList
        Dim DR As DataRow
        DR = DTReturn.NewRow
        DR("TransactionType") = rsp.TransactionType
        DR("ID") = rsp.ID
        ' The TenantID column is filled from AccountID, not from the TenantID parameter.
        DR("TenantID") = rsp.AccountID
        DR("PropertyID") = rsp.PropertyID
        DR("UnitID") = rsp.UnitID
        DR("TransactionDate") = rsp.TransactionDate
        DR("Reference") = rsp.Reference
        DR("InvoiceID") = rsp.InvoiceID
        ' The Type column holds the transaction's Description text.
        DR("Type") = rsp.Description
        DR("Comment") = rsp.Comment

        Dim Amount As Object = CType(rsp.Amount, Object)

        ' A zero amount counts as a charge. Only one of Charge and Payment is set, and the other
        ' stays DBNull.
        If Amount >= 0 Then
          DR("Charge") = Amount
        Else
          ' Multiplying by -1 stores the payment as a positive number, while Balance below still
          ' subtracts it through the signed Amount.
          DR("Payment") = Amount * -1
        End If

        ' Balance adds the signed amount oldest first. In a descending order each row goes on
        ' top, so the newest row comes first and carries the closing balance.
        Balance += Amount

        DR("Balance") = Balance
        If SortOrder = RentManagerAPIHelper.SortOrder.Descending Then DTReturn.Rows.InsertAt(DR, 0) Else DTReturn.Rows.Add(DR)
      Next
    End If

    Return DTReturn

  End Function

  ''' <summary>
  ''' Lists the tenant's history entries from StartDate through the whole of EndDate, ordered by
  ''' HistoryDate, with the creating user's name when it is embedded.
  ''' </summary>
  Public Function GetHistory(RestURL As String,
                             APIToken As String,
                             TenantID As Integer,
                             StartDate As Date,
                             EndDate As Date) As DataTable

    Dim DA As New RentManagerAPIHelper
    Dim StrResponseData As String
    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse

    Dim DTReturn As New DataTable
    DTReturn.Columns.Add("Type", Type.GetType("System.String"))
    DTReturn.Columns.Add("ID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("TenantID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("Date", Type.GetType("System.DateTime"))
    DTReturn.Columns.Add("Description", Type.GetType("System.String"))
    DTReturn.Columns.Add("UserID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("User", Type.GetType("System.String"))

    ' The upper bound is "lt" the day after EndDate, so entries at any time on EndDate are
    ' included. CreateUser is embedded so that its Username can be read below.
    StrURLAddOn = "/Tenants/" & TenantID.ToString & "/History?embeds=CreateUser&orderingOptions=HistoryDate&fields=CreateUser.Username,CreateUserID,HistoryDate,HistoryID,HistoryType,Note,ParentID&filters=HistoryDate,ge," & StartDate.ToString("yyyy-MM-dd") & ";HistoryDate,lt," & EndDate.AddDays(1).ToString("yyyy-MM-dd")
    RMRsp = DA.GetRentManagerData(RestURL, APIToken, StrURLAddOn)
    ' Rsp takes the outcome of the call, and the rows are parsed only when its ReturnCode is 0 and
    ' the body is not empty.
    Rsp.ProcessRMAPIError(RMRsp, False)

    If Rsp.ReturnCode = 0 And Not String.IsNullOrEmpty(RMRsp.ReturnData) Then
      StrResponseData = RMRsp.ReturnData

      ' The reply is expected to be a JSON array with one object per history entry.
      Dim tasks As JArray = JArray.Parse(StrResponseData)

      For Each task As JObject In tasks
        Dim DR = DTReturn.NewRow
        DR("Type") = task("HistoryType")
        DR("ID") = task("HistoryID")
        DR("TenantID") = task("ParentID")
        DR("Date") = task("HistoryDate")
        DR("Description") = task("Note")
        DR("UserID") = task("CreateUserID")
        ' When the CreateUser embed is missing, the User column stays DBNull while UserID is still
        ' filled.
        If Not IsNothing(task("CreateUser")) Then
          DR("User") = task("CreateUser")("Username")
        End If
        DTReturn.Rows.Add(DR)
      Next
    End If

    Return DTReturn

  End Function

  ''' <summary>
  ''' Saves the current Tenants instance by posting it, serialized, to /Tenants, with FieldsToSave
  ''' passed as the fields query value.
  ''' </summary>
  Public Function EditTenant(RestURL As String,
                             APIToken As String,
                             FieldsToSave As String) As PFDataResponse

    ' NOTE if Updating fields in addresses or adding/updating/deleting addresses, you
    ' have to include the child object(s) to edit. For example FieldsToSave = city, Addresses

    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim StrJSON As String
    Dim strEmbeds As String
    Dim RMRsp As RMAPIResponse

    Dim JSONSerializerSettings As JsonSerializerSettings
    JSONSerializerSettings = New JsonSerializerSettings()
    ' With Unspecified, Json.NET writes DateTime values without converting them to UTC or local
    ' time.
    JSONSerializerSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

    ' Builds an embeds list from whichever child collections hold items. For example, if both are
    ' non-empty the result is "UserDefinedValues,Addresses", and the TrimEnd removes the comma
    ' left after the last item.
    strEmbeds = (If((Not UserDefinedValues Is Nothing AndAlso UserDefinedValues.Count > 0), "UserDefinedValues,", String.Empty) + If((Not Addresses Is Nothing AndAlso Addresses.Count > 0), "Addresses,", String.Empty)).TrimEnd(CChar(","))

    ' The whole object is serialized, so every public property of this instance goes into the
    ' request body.
    StrJSON = JsonConvert.SerializeObject(Me, JSONSerializerSettings)
    ' The embeds parameter is added only when at least one child collection was found.
    StrURLAddOn = String.Format("/Tenants?fields={0}{1}", FieldsToSave, If(strEmbeds.Length > 0, "&embeds=" + strEmbeds, String.Empty))

    RMRsp = DA.PostRentManagerData(RestURL, APIToken, StrURLAddOn, StrJSON)
    Rsp.ProcessRMAPIError(RMRsp, False)

    Return Rsp

  End Function

  ''' <summary>
  ''' Posts one history note. The tenant whose notes receive it is taken from History.ParentID, so
  ''' ParentID must be set before the call.
  ''' </summary>
  Public Function AddTenantHistoryNote(RestURL As String,
                                       APIToken As String,
                                       History As History) As PFDataResponse

    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim StrJSON As String
    Dim RMRsp As RMAPIResponse

    Dim JSONSerializerSettings As JsonSerializerSettings
    JSONSerializerSettings = New JsonSerializerSettings()
    JSONSerializerSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

    ' Uses the same date-handling settings as EditTenant, so dates in the note are written without
    ' zone conversion.
    StrJSON = JsonConvert.SerializeObject(History, JSONSerializerSettings)
    StrURLAddOn = "/Tenants/" & History.ParentID.ToString & "/HistoryNotes"

    RMRsp = DA.PostRentManagerData(RestURL, APIToken, StrURLAddOn, StrJSON)
    Rsp.ProcessRMAPIError(RMRsp, False)

    Return Rsp

  End Function

  ''' <summary>
  ''' Sends TextMessage to each number returned for the tenant and collects one TextResponse per
  ''' number. The optional flags are passed on to narrow which contacts and numbers are used.
  ''' </summary>
  Public Function SendText(RestURL As String,
                           APIToken As String,
                           TenantID As Integer,
                           TextMessage As String,
                           Optional PrimaryContactOnly As Boolean = False,
                           Optional PrimaryPhoneNumberOnly As Boolean = False,
                           Optional TextableNumbersOnly As Boolean = False) As List(Of TextMessage.TextResponse)

    ' Sends a text message to the contact(s) of the tenant

    Dim PhoneNumbersTable As DataTable
    ' The stripped form is the one that is sent, while PhoneNumber is kept only for the caller's
    ' display.
    Dim StrippedNumber As String
    Dim PhoneNumber As String
    Dim ContactFirstName As String
    Dim ContactLastName As String
    Dim TM As New TextMessage
    Dim Rsp As PFDataResponse
    Dim TextResponseClass As TextMessage.TextResponse
    Dim TextResponseList As New List(Of TextMessage.TextResponse)

    ' The three optional flags go straight to the phone lookup, so they decide which rows this
    ' loop sees.
    PhoneNumbersTable = GetPhoneNumbersForTenant(RestURL, APIToken, TenantID, PrimaryContactOnly, PrimaryPhoneNumberOnly, TextableNumbersOnly)

    For Each r As DataRow In PhoneNumbersTable.Rows
      StrippedNumber = r("StrippedPhoneNumber")
      PhoneNumber = r("PhoneNumber")
      ContactFirstName = r("ContactFirstName")
      ContactLastName = r("ContactLastName")

      ' Each send gets its own response, so one number's outcome is recorded separately from the
      ' others.
      Rsp = TM.SendText(RestURL, APIToken, TenantID, Me.ParentTypeTenant, StrippedNumber, TextMessage)

      TextResponseClass = New TextMessage.TextResponse
      TextResponseClass.PFDataRsp = Rsp
      ' The name is the first and last name joined by a single space.
      TextResponseClass.Name = ContactFirstName + " " + ContactLastName
      TextResponseClass.PhoneNumber = PhoneNumber
      TextResponseList.Add(TextResponseClass)
      TextResponseClass = Nothing
    Next

    Return TextResponseList

  End Function

  ''' <summary>
  ''' Finds the tenant tied to a make-ready post through its lease. It returns a single row only
  ''' when exactly one lease and exactly one tenant are found; otherwise it returns an empty table
  ''' with the three columns.
  ''' </summary>
  Public Function GetTenantForMakeReady(RestURL As String,
                                        APIToken As String,
                                        MakeReadyPostID As Integer) As DataTable

    Dim DTReturn As New DataTable
    DTReturn.Columns.Add("MakeReadyPostID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("TenantID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("Name", Type.GetType("System.String"))

    Dim L As New Leases
    Dim DTLease As DataTable

    DTLease = L.GetLeaseForMakeReady(RestURL, APIToken, MakeReadyPostID)

    ' Zero leases or more than one lease both lead to the empty table.
    If DTLease.Rows.Count = 1 Then
      Dim TenantID As Object
      ' TenantID is read as Object from the DataRow and is converted to Integer when it is passed
      ' to GetTenant.
      TenantID = DTLease(0)("TenantID")

      Dim T As New Tenants
      Dim DTTenant As DataTable

      ' A separate Tenants instance is used for the lookup, so this instance's state plays no part
      ' in it.
      DTTenant = T.GetTenant(RestURL, APIToken, TenantID)

      If DTTenant.Rows.Count = 1 Then
        Dim DR As DataRow
        DR = DTReturn.NewRow
        DR("MakeReadyPostID") = MakeReadyPostID
        DR("TenantID") = DTTenant(0)("TenantID")
        DR("Name") = DTTenant(0)("Name")
        DTReturn.Rows.Add(DR)
      End If

    End If

    Return DTReturn

  End Function

  ''' <summary>
  ''' Returns a table with at most one row for the tenant, filled only when the call succeeds and
  ''' returns a body.
  ''' </summary>
  Public Function GetTenant(RestURL As String,
                            APIToken As String,
                            TenantID As Integer) As DataTable

    ' ***************************************
    ' Get a single tenant given its TenantID
    ' ***************************************

    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse
    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim StrResponseData As String
    Dim DTReturn As New DataTable

    ' Requests only the four name and ID fields, and these match the columns added below.
    StrURLAddOn = "/Tenants/" & TenantID.ToString & "?fields=LastName,TenantID,FirstName,Name"
    RMRsp = DA.GetRentManagerData(RestURL, APIToken, StrURLAddOn)
    Rsp.ProcessRMAPIError(RMRsp, False)

    DTReturn.Columns.Add("TenantID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("FirstName", Type.GetType("System.String"))
    DTReturn.Columns.Add("LastName", Type.GetType("System.String"))
    DTReturn.Columns.Add("Name", Type.GetType("System.String"))

    If Rsp.ReturnCode = 0 And Not String.IsNullOrEmpty(RMRsp.ReturnData) Then
      StrResponseData = RMRsp.ReturnData

      ' The tenant endpoint answers with a single object, so JObject.Parse is used here instead of
      ' JArray.
      Dim task As JObject = JObject.Parse(StrResponseData)

      Dim DR = DTReturn.NewRow
      DR("TenantID") = task("TenantID")
      DR("FirstName") = task("FirstName")
      DR("LastName") = task("LastName")
      DR("Name") = task("Name")

      DTReturn.Rows.Add(DR)
    End If

    Return DTReturn

  End Function

  ''' <summary>
  ''' Returns tenants sorted by a FullName column that this method builds.
  ''' </summary>
  Public Function GetTenants(RestURL As String,
                             APIToken As String,
                             Optional ActiveOnly As Boolean = True) As DataTable

    ' Optional parameter ActiveOnly: by default only Current tenants are returned;
    ' pass False to get all tenants.

    Dim StrResponseData As String
    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse
    Dim Rsp As PFDataResponse = New PFDataResponse

    Dim DTReturn As New DataTable
    DTReturn.Columns.Add("TenantID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("FirstName", Type.GetType("System.String"))
    DTReturn.Columns.Add("LastName", Type.GetType("System.String"))
    DTReturn.Columns.Add("FullName", Type.GetType("System.String"))
    DTReturn.Columns.Add("Name", Type.GetType("System.String"))

    ' Without ActiveOnly, no filter is added and all tenants are requested.
    StrURLAddOn = "/Tenants?fields=FirstName,LastName,TenantID,Name" & If(ActiveOnly, "&filters=Status,eq,Current", String.Empty)
    RMRsp = DA.GetRentManagerData(RestURL, APIToken, StrURLAddOn)
    Rsp.ProcessRMAPIError(RMRsp, False)

    If Rsp.ReturnCode = 0 And Not String.IsNullOrEmpty(RMRsp.ReturnData) Then
      StrResponseData = RMRsp.ReturnData

      Dim tasks As JArray = JArray.Parse(StrResponseData)

      For Each task As JObject In tasks
        Dim DR = DTReturn.NewRow
        DR("TenantID") = task("TenantID")
        DR("FirstName") = task("FirstName")
        DR("LastName") = task("LastName")
        ' FullName is built as "LastName, FirstName" and used only for sorting and display,
        ' because the server sends no such field.
        DR("FullName") = task("LastName").ToString + ", " + task("FirstName").ToString
        DR("Name") = task("Name")
        DTReturn.Rows.Add(DR)
      Next
    End If

    ' DataView.ToTable returns a new table in the sorted order, so the caller gets rows sorted by
    ' last name and then first name.
    Dim DV As New DataView(DTReturn)
    DV.Sort = "FullName"

    Return DV.ToTable

  End Function

  ''' <summary>
  ''' Deletes one history note, using History.ParentID for the tenant path and History.HistoryID as
  ''' the ids query value.
  ''' </summary>
  Public Function DeleteTenantHistoryNote(RestURL As String,
                                          APIToken As String,
                                          History As History) As PFDataResponse

    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse

    StrURLAddOn = "/Tenants/" & CStr(History.ParentID) & "/HistoryNotes" & "?ids=" & History.HistoryID.ToString
    RMRsp = DA.DeleteRentManagerData(RestURL, APIToken, StrURLAddOn)
    Rsp.ProcessRMAPIError(RMRsp, False)

    Return Rsp

  End Function

  ''' <summary>
  ''' Searches tenants with a filter made from up to three conditions and returns the raw response,
  ''' whose data includes the Balance, Addresses and StatementMethod fields.
  ''' </summary>
  Public Function GetTenantsForProperties(RestURL As String,
                                          APIToken As String,
                                          PropertyIDs As List(Of Properties),
                                          BalanceThreshold As Decimal,
                                          Optional ActiveOnly As Boolean = True) As PFDataResponse

    ' Returns the tenants with their balance, names, addresses and statement method.
    ' This lets us match a given transaction to a tenant associated with a property.
    '
    ' Pass an empty PropertyIDs list to return the tenants of all properties.

    Dim DA As New RentManagerAPIHelper
    Dim PFDataResponse As New PFDataResponse

    ' Return
    Dim DTReturn As New DataTable

    ' API URL
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse

    ' Build Filter
    Dim Filter As String = String.Empty
    ' When there are no properties, ActiveOnly is False and the threshold is 0 or less, Filter
    ' stays empty and no condition is sent.
    If PropertyIDs.Count > 0 Or ActiveOnly = True Or BalanceThreshold > 0 Then
      If PropertyIDs.Count > 0 Then
        ' Conditions end with ";" as they are added, and the TrimEnd below removes the last one.
        ' For example, two properties with ActiveOnly and a threshold of 50 give
        ' "PropertyID,in,(a,b);Status,in,(Current,Future);Balance,ge,50".
        Filter = "PropertyID,in,(" + Properties.ConvertPropertyListToString(PropertyIDs) + ");"
      End If
      If ActiveOnly Then
        ' Here the active set includes Future tenants as well as Current ones, unlike GetTenants.
        Filter += "Status,in,(Current,Future);"
      End If
      If BalanceThreshold > 0 Then
        ' InvariantCulture keeps "." as the decimal separator whatever the machine's culture is,
        ' so 12.5 is sent as 12.5.
        Filter += "Balance,ge," + BalanceThreshold.ToString(System.Globalization.CultureInfo.InvariantCulture) + ";"
      End If
      Filter = Filter.TrimEnd(CChar(";"))
    End If

    ' The search is posted as a JSON options body, not as a query string, so the filter built
    ' above goes in the body.
    StrURLAddOn = "/Tenants/Search"

    Const MyFields = "Balance,TenantID,PropertyID,Name,FirstName,LastName,Addresses(AddressTypeID,Street,City,State,PostalCode),StatementMethod"
    Dim JsonSerializerSettings As New RentManagerAPIHelper.GetOptionsModel With {
      .FilterExpression = Filter,
      .Embeds = "Addresses,Balance",
      .Fields = MyFields,
      .PageNumber = -1,
      .PageSize = -1
    }

    Dim StrJson As String = JsonConvert.SerializeObject(JsonSerializerSettings)

    RMRsp = DA.PostRentManagerData(RestURL, APIToken, StrURLAddOn, StrJson)
    PFDataResponse.ProcessRMAPIError(RMRsp, False)

    Return PFDataResponse
  End Function

  ''' <summary>
  ''' For example, tenants with IDs 3 and 7 give "3,7", and an empty sequence gives an empty string.
  ''' </summary>
  Public Shared Function ConvertTenantListToString(TenantList As IEnumerable(Of Tenants)) As String
    ' Given a list of Tenants, returns a string of Tenant IDs separated by commas; no appended comma at the end

    Dim StrReturn As String = String.Empty
    For Each t In TenantList
      StrReturn += t.TenantID.ToString + ","
    Next
    If StrReturn.Length > 0 Then StrReturn = StrReturn.TrimEnd(CChar(","))
    Return StrReturn
  End Function

  ''' <summary>
  ''' Looks up tenants by display ID. The filter returns an array, so the table can hold zero rows
  ''' or one row for each match.
  ''' </summary>
  Public Function GetTenantForTenantDisplayID(RestURL As String,
                                              APIToken As String,
                                              TenantDisplayID As Integer) As DataTable

    ' ***************************************
    ' Get a single tenant given its TenantDisplayID
    ' ***************************************

    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse
    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim StrResponseData As String
    Dim DTReturn As New DataTable

    StrURLAddOn = "/Tenants?filters=TenantDisplayID,eq," + TenantDisplayID.ToString + "&fields=FirstName,LastName,Name,TenantDisplayID,TenantID"
    RMRsp = DA.GetRentManagerData(RestURL, APIToken, StrURLAddOn)
    Rsp.ProcessRMAPIError(RMRsp, False)

    DTReturn.Columns.Add("TenantID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("TenantDisplayID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("Name", Type.GetType("System.String"))
    DTReturn.Columns.Add("FirstName", Type.GetType("System.String"))
    DTReturn.Columns.Add("LastName", Type.GetType("System.String"))

    If Rsp.ReturnCode = 0 And Not String.IsNullOrEmpty(RMRsp.ReturnData) Then
      StrResponseData = RMRsp.ReturnData
      Dim tasks As JArray = JArray.Parse(StrResponseData)

      For Each task As JObject In tasks
        Dim DR = DTReturn.NewRow
        DR("TenantID") = task("TenantID")
        DR("TenantDisplayID") = task("TenantDisplayID")
        DR("Name") = task("Name")
        DR("FirstName") = task("FirstName")
        DR("LastName") = task("LastName")

        DTReturn.Rows.Add(DR)
      Next
    End If

    Return DTReturn

  End Function

  ''' <summary>
  ''' Returns a typed response for all listed display IDs, found in a single search request.
  ''' </summary>
  Public Function GetTenantsForTenantDisplayIDs(RestURL As String,
                                                APIToken As String,
                                                TenantDisplayIDs As List(Of Integer)) As PFDataResponse(Of Tenants)
    ' Returns the list of tenants for the given TenantDisplayIDs.

    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String

    StrURLAddOn = "/Tenants/Search"

    Dim JsonSerializerSettings As New RentManagerAPIHelper.GetOptionsModel With {
      .FilterExpression = "TenantDisplayID,in,(" &
                          String.Join(",", TenantDisplayIDs.Select(Function(x) x.ToString()).ToArray()) & ")",
      .Fields = "FirstName,LastName,Name,TenantDisplayID,TenantID",
      .PageSize = -1,
      .PageNumber = -1,
      .Embeds = String.Empty
    }

    ' This overload takes the options object itself and returns a response already typed as
    ' Tenants.
    Return DA.PostRentManagerData(Of Tenants)(RestURL, APIToken, StrURLAddOn, JsonSerializerSettings)

  End Function

  ''' <summary>
  ''' Lists tenant address types sorted by their SortOrder value.
  ''' </summary>
  Public Function GetTenantAddressTypes(RestURL As String,
                                        APIToken As String) As DataTable

    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse
    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim StrResponseData As String
    Dim DTReturn As New DataTable

    StrURLAddOn = "/Tenants/AddressTypes"
    RMRsp = DA.GetRentManagerData(RestURL, APIToken, StrURLAddOn)
    Rsp.ProcessRMAPIError(RMRsp, False)

    DTReturn.Columns.Add("AddressTypeID", Type.GetType("System.Int32"))
    DTReturn.Columns.Add("Name", Type.GetType("System.String"))
    DTReturn.Columns.Add("Description", Type.GetType("System.String"))
    DTReturn.Columns.Add("SortOrder", Type.GetType("System.Int32"))

    If Rsp.ReturnCode = 0 And Not String.IsNullOrEmpty(RMRsp.ReturnData) Then
      StrResponseData = RMRsp.ReturnData
      Dim tasks As JArray = JArray.Parse(StrResponseData)

      For Each task As JObject In tasks
        Dim DR = DTReturn.NewRow
        DR("AddressTypeID") = task("AddressTypeID")
        DR("Name") = task("Name")
        DR("Description") = task("Description")
        DR("SortOrder") = task("SortOrder")

        DTReturn.Rows.Add(DR)
      Next
    End If

    Dim DV As DataView
    DV = New DataView(DTReturn)
    ' The rows are sorted locally by SortOrder, because the request sets no ordering option.
    DV.Sort = "SortOrder"

    Return DV.ToTable()

  End Function

  ''' <summary>
  ''' Gets user-defined values for the given tenants and fields. The request is sent only when both
  ''' lists hold items; otherwise the new, untouched PFDataResponse is returned.
  ''' </summary>
  Public Function GetUserDefinedValues(RestURL As String,
                                       APIToken As String,
                                       TenantIDs As List(Of Tenants),
                                       UserDefinedFieldIDs As List(Of UserDefinedFields)) As PFDataResponse

    ' Can filter on one or more TenantIDs
    ' Can filter on one or more UserDefinedFields

    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String
    Dim RMRsp As RMAPIResponse
    Dim Rsp As PFDataResponse = New PFDataResponse
    Dim DTReturn As New DataTable
    Dim Filter As String = String.Empty

    If TenantIDs.Count > 0 And UserDefinedFieldIDs.Count > 0 Then
      ' Both conditions are joined with ";" so a value must match one of the tenants and one of
      ' the fields.
      Filter = "Tenant.TenantID,in,(" + ConvertTenantListToString(TenantIDs) + ");" +
              "UserDefinedFieldID,in,(" + UserDefinedFields.ConvertUserDefinedFieldsListToString(UserDefinedFieldIDs) + ")"

      StrURLAddOn = "/Tenants/UserDefinedValues?filters=" + Filter
      RMRsp = DA.GetRentManagerData(RestURL, APIToken, StrURLAddOn)
      Rsp.ProcessRMAPIError(RMRsp, False)
    End If

    Return Rsp

  End Function

  Public Function GetUserDefinedFields(RestURL As String,
                                       APIToken As String) As DataTable

    ' Only user-defined fields whose ParentType is this value are requested, ordered by Name.
    Const parentType As Integer = 1 ' Tenant Parent Type
    Const Fields As String = "ComboList,DefaultValue,FieldType,IsRequired,Name,PrecisionValue,SortOrder,UserDefinedFieldID"
    Const Order As String = "Name"

    Dim DA As New RentManagerAPIHelper
    Dim StrURLAddOn As String = "/UserDefinedFields?filters=ParentType,eq," + Convert.ToInt32(parentType).ToString + "&orderingOptions=" + Order + "&fields=" + Fields

    Dim PFRspDataResponse As PFDataResponse(Of UserDefinedFieldModelForGetUserDefinedFields)
    PFRspDataResponse = DA.GetRentManagerData(Of UserDefinedFieldModelForGetUserDefinedFields)(RestURL, APIToken, StrURLAddOn)

    Dim U As New UserDefinedFields

    ' The typed ValueList is serialized back into ReturnDataAsJSON, so the response passed to
    ' CreateUserDefinedFieldDatatable carries both the list and its JSON text.
    PFRspDataResponse.ReturnDataAsJSON = JsonConvert.SerializeObject(PFRspDataResponse.ValueList)

    Return U.CreateUserDefinedFieldDatatable(PFRspDataResponse)

  End Function

End Class
