''' <summary>
''' Represents an invoice record exchanged with the Rent Manager API and wraps the REST calls that
''' create, search, edit, delete and report on invoices. Each API method builds a request path,
''' serializes data with Newtonsoft.Json where needed, and hands it to a new RentManagerAPIHelper.
''' It returns a PFDataResponse whose ReturnCode callers check before reading the data. GetInvoices
''' turns an InvoiceFilterParameters into a semicolon-joined filter expression plus field and embed
''' lists for the search endpoint. EmailOpenInvoices chains these calls: it finds contacts flagged
''' for unpaid-invoice notices, fetches their accounts' open invoices through GetInvoices, reads
''' mailing logs through a database bridge, and sends one HTML email per account with report, CSV
''' and letter attachments.
''' </summary>
Public Class Invoice

    ''' <summary>
    ''' None (-1) is not offered by GetPaidStatuses. In GetInvoices, None and Both both add no
    ''' paid-status term, so only Paid and Open narrow the search, through IsFullyAllocated.
    ''' </summary>
    Public Enum InvoicePaidStatus
        None = -1
        Both = 0
        Paid = 1
        Open = 2
    End Enum

    ''' <summary>
    ''' Input to GetInvoices. Null or empty lists, and dates left at the default Date value, add no
    ''' filter term, so an instance with only AccountType set searches every invoice of that account
    ''' type. Each of the three Include flags adds one field group and one embed to the search
    ''' request.
    ''' </summary>
    Public Class InvoiceFilterParameters
        Public Property PropertyIDs As List(Of Properties)
        ''' <summary>
        ''' GetInvoices compares this against the default Date value, and only a different value
        ''' adds an InvoiceDate lower bound. The bound is sent as yyyy-MM-dd, so any time of day is
        ''' dropped.
        ''' </summary>
        Public Property FromDate As Date = Nothing
        Public Property ToDate As Date = Nothing
        ''' <summary>
        ''' GetInvoices accepts only Tenant, Prospect, Owner and Unassociated here; any other value
        ''' returns ParameterNotValid without calling the API.
        ''' </summary>
        Public Property AccountType As RentManagerAPIHelper.EntityType
        Public Property PaidStatus As InvoicePaidStatus 'Open, Both, Paid
        ''' <summary>
        ''' Sent as an AccountID term alongside the AccountType term, so returned invoices must
        ''' satisfy both.
        ''' </summary>
        Public Property AccountIDs As List(Of Integer)

        Public Property InvoiceIDs As List(Of Integer)
        Public Property CreateUserIDs As List(Of Integer)
        ''' <summary>
        ''' Filters through the nested InvoiceDetails.TransactionID field rather than a field of the
        ''' invoice itself.
        ''' </summary>
        Public Property InvoiceDetailTransactionIDs As List(Of Integer)
        Public Property IncludeInvoiceDetails As Boolean
        Public Property IncludeAccountInfo As Boolean
        Public Property IncludePropertyInfo As Boolean

    End Class

    ''' <summary>
    ''' Input to EmailOpenInvoices. AsOfDate becomes the inclusive InvoiceDate upper bound and also
    ''' appears in the email text and attachment names. A non-empty ToRecipients replaces the
    ''' addresses gathered from contacts. ContactPermissionsUDFID names the user-defined field whose
    ''' value must contain 'Receives Unpaid Invoices' for a contact to qualify.
    ''' </summary>
    Public Class EmailOpenInvoicesParms
        Public Property InvoiceIDs As List(Of Integer)
        Public Property AsOfDate As Date = Nothing 'defaults to Zero
        ''' <summary>
        ''' Used both as the contact parent type and as the invoice AccountType, so the values
        ''' GetInvoices accepts apply here too.
        ''' </summary>
        Public Property AccountType As RentManagerAPIHelper.EntityType 'Tenant, Owner, Prospect, Other, Unassociated
        Public Property ToRecipients As String
        Public Property CcRecipients As String
        Public Property BccRecipients As String
        Public Property ContactPermissionsUDFID As Integer

    End Class

#Region "Properties"
    Public Property InvoiceID As Integer
    Public Property PropertyID As Integer
    Public Property UnitID As Integer
    Public Property AccountID As Integer
    Public Property InvoiceDate As Date
    Public Property DueDate As Date
    Public Property Comment As String
    Public Property SubTotal As Decimal
    Public Property TotalAmount As Decimal
    Public Property BalanceDue As Decimal
    Public Property IsFullyAllocated As Boolean
    Public Property TermID As Integer
    ''' <summary>
    ''' Starts as an empty list, so enumerating it on a newly created Invoice yields nothing rather
    ''' than failing.
    ''' </summary>
    Public Property InvoiceDetails As New List(Of InvoiceDetail)
    ''' <summary>
    ''' GetInvoices requests only the one of Owner, Prospect and Tenant that matches the filter's
    ''' AccountType, and only when IncludeAccountInfo is set.
    ''' </summary>
    Public Property Owner As Owners
    Public Property Prospect As Prospects
    Public Property Tenant As Tenants
    Public Property CreateDate As Date
    Public Property UpdateDate As Date
    ''' <summary>
    ''' Included in GetInvoices' field list, so invoices read from a search carry it into the JSON
    ''' that EditInvoices posts.
    ''' </summary>
    Public Property ConcurrencyID As Integer
    Public Property MetaTag As String
#End Region

    ''' <summary>
    ''' Create a Invoice record in the Rent Manager with data.
    ''' </summary>
    ''' <param name="RestURL">The API URL for the Client.</param>
    ''' <param name="APIToken">The API Token for the Client.</param>
    Public Function Create(RestURL As String, APIToken As String) As PFDataResponse
        ' Serializes this whole instance, including nested InvoiceDetails and any account objects,
        ' and posts it to the invoices endpoint.
        Dim RMHelper As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim RMResponse As RMAPIResponse
        Dim RestAPIURL As String = "/Invoices/"
        Dim ValueData As String

        Dim jsSettings As New Newtonsoft.Json.JsonSerializerSettings()
        ' Local DateTime values are converted to UTC as they are written, so the API receives the
        ' same instant whatever the machine's time zone.
        jsSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Utc

        ValueData = Newtonsoft.Json.JsonConvert.SerializeObject(Me, jsSettings)

        RMResponse = RMHelper.PostRentManagerData(RestURL, APIToken, RestAPIURL, ValueData)
        ' Fills PFResponse from the raw API result; callers inspect its ReturnCode rather than
        ' catching errors here.
        PFResponse.ProcessRMAPIError(RMResponse, False)

        Return PFResponse

    End Function

    ''' <summary>
    ''' Create a bunch of Invoice records in the Rent Manager with data.
    ''' </summary>
    ''' <param name="RestURL">The API URL for the Client.</param>
    ''' <param name="APIToken">The API Token for the Client.</param>
    ''' <param name="Invoices">A list of Invoices and InvoiceDetails.</param>
    Public Function CreateInvoices(RestURL As String, APIToken As String, Invoices As List(Of Invoice), Optional ReturnInvoiceDetails As Boolean = False) As PFDataResponse
        Dim RentManagerAPI As New RentManagerAPIHelper
        Dim ReturnValue As New PFDataResponse
        ' With ReturnInvoiceDetails set the path becomes '/Invoices?embeds=InvoiceDetails', so the
        ' response includes the detail lines of the created invoices; otherwise the path is just
        ' '/Invoices'.
        Dim RestAPIMethod As String = "/Invoices" & If(ReturnInvoiceDetails, "?embeds=InvoiceDetails", String.Empty)
        Dim jsonAddInvoices As String
        Dim rmAddInvoicesResponse As RMAPIResponse
        Dim rmAPIJsonSettings As New Newtonsoft.Json.JsonSerializerSettings()
        rmAPIJsonSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Utc

        ' The whole list is serialized as one JSON array and sent in a single post, so every
        ' invoice goes out in one request.
        jsonAddInvoices = Newtonsoft.Json.JsonConvert.SerializeObject(Invoices, rmAPIJsonSettings)

        rmAddInvoicesResponse = RentManagerAPI.PostRentManagerData(RestURL, APIToken, RestAPIMethod, jsonAddInvoices)
        ReturnValue.ProcessRMAPIError(rmAddInvoicesResponse, False)

        Return ReturnValue

    End Function

    Public Function GetInvoiceTotalFromDetails(Invoice As Invoice) As Decimal
        Dim InvoiceDetail As InvoiceDetail
        Dim InvoiceDetailsTotal As Decimal = Nothing
        For Each InvoiceDetail In Invoice.InvoiceDetails
            InvoiceDetailsTotal += (InvoiceDetail.Quantity * InvoiceDetail.UnitCost)
        Next

        Return InvoiceDetailsTotal

    End Function

#Region "Invoice RestURL Commands"

    ''' <summary>
    ''' Delete a Invoice record from the Rent Manager.
    ''' </summary>
    ''' <param name="RestURL">The API URL for the Client.</param>
    ''' <param name="APIToken">The API Token for the Client.</param>
    ''' <param name="InvoiceID">Integer that represents the Invoice to delete.</param>
    Public Function DeleteInvoice(RestURL As String, APIToken As String, InvoiceID As Integer) As PFDataResponse
        '/Invoices/{id}
        Dim ReturnValue As New PFDataResponse
        Dim RentManagerAPI As New RentManagerAPIHelper
        ' The ID becomes the last path segment; InvoiceID 57 gives '/Invoices/57'.
        Dim RestAPIMethod As String = "/Invoices/" & InvoiceID.ToString
        Dim rmDeleteInvoiceResponse As RMAPIResponse
        rmDeleteInvoiceResponse = RentManagerAPI.DeleteRentManagerData(RestURL, APIToken, RestAPIMethod)
        ReturnValue.ProcessRMAPIError(rmDeleteInvoiceResponse, False)

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Gets Invoice Details.
    ''' </summary>
    ''' <param name="RestURL">The API URL for the Client.</param>
    ''' <param name="APIToken">The API Token for the Client.</param>
    ''' <param name="InvoiceID">Integer that represents the Invoice.</param>
    ''' <returns>PFDataResponse object containing the Invoice data.</returns>
    Public Function GetReport(RestURL As String, APIToken As String, InvoiceID As Integer) As PFDataResponse
        Dim RentManagerAPI As New RentManagerAPIHelper
        ' Runs a fixed report by number with the invoice ID as its parameter and asks for a PDF
        ' URL rather than the file itself.
        Dim RestAPIMethod As String = "/Reports/644/RunReport?parameters=InvoiceID," & InvoiceID.ToString & "&GetOptions=ReturnPDFUrl"
        Dim rmGetInvoicesResponse As RMAPIResponse
        Dim ReturnValue As New PFDataResponse

        rmGetInvoicesResponse = RentManagerAPI.GetRentManagerData(RestURL, APIToken, RestAPIMethod)
        ReturnValue.ProcessRMAPIError(rmGetInvoicesResponse, False)

        ' On success the JSON result is also exposed as ReturnDataAsString. On error that property
        ' is left as ProcessRMAPIError set it.
        If ReturnValue.ReturnCode = PFDataResponse.ReturnCodes.NoError Then
            ReturnValue.ReturnDataAsString = ReturnValue.ReturnDataAsJSON
        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Takes Invoice objects but reads only their InvoiceID. All IDs go into a single report run as
    ''' a parenthesized list, so one PDF URL covers every invoice; IDs 12 and 15 produce
    ''' 'parameters=InvoiceID,(12,15)'.
    ''' </summary>
    Public Function GetReports(RestURL As String, APIToken As String, InvoiceIDs As List(Of Invoice)) As PFDataResponse
        Dim RentManagerAPI As New RentManagerAPIHelper
        Dim RestAPIMethod As String
        Dim rmReportsResponse As RMAPIResponse
        Dim ReturnValue As New PFDataResponse
        Dim stringInvoiceIDs As String = String.Join(",", InvoiceIDs.Select(Function(x) x.InvoiceID.ToString).ToArray)
        RestAPIMethod = "/Reports/644/RunReport?parameters=InvoiceID,(" & stringInvoiceIDs & ")&GetOptions=ReturnPDFUrl"

        rmReportsResponse = RentManagerAPI.GetRentManagerData(RestURL, APIToken, RestAPIMethod)
        ReturnValue.ProcessRMAPIError(rmReportsResponse, False)

        ' EmailOpenInvoices strips double quotes from this string and uses the result as the
        ' download URL of its PDF attachment.
        If ReturnValue.ReturnCode = PFDataResponse.ReturnCodes.NoError Then
            ReturnValue.ReturnDataAsString = ReturnValue.ReturnDataAsJSON
        End If

        Return ReturnValue


    End Function

    ''' <summary>
    ''' Searches invoices by posting a query model to the search endpoint. The account type supplies
    ''' the AccountType value, the embed name and the account field group. Each other filter setting
    ''' adds one 'Field,op,value;' term.
    ''' </summary>
    Public Function GetInvoices(RestURL As String, APIToken As String, Filter As InvoiceFilterParameters) As PFDataResponse(Of Invoice)
        Dim ReportFilterExpression As String = String.Empty
        Dim queryEmbeds As String = String.Empty
        Dim queryAccountOrder As String
        Dim InvoiceReportFields As String
        Dim InvoiceReportEmbeds As String

        ' Each supported account type sets three values: the AccountType filter value, the embed
        ' used by IncludeAccountInfo, and the account sub-fields. Tenants are filtered as
        ' 'Customer' although their embed is 'Tenant'.
        Select Case Filter.AccountType
            Case RentManagerAPIHelper.EntityType.EntityTypeTenant
                ReportFilterExpression = "Customer"
                queryEmbeds = "Tenant"
                queryAccountOrder = "Tenant(TenantID,TenantDisplayID,Name,FirstName,LastName,Status)"
            Case RentManagerAPIHelper.EntityType.EntityTypeProspect
                ReportFilterExpression = "Prospect"
                queryEmbeds = "Prospect"
                queryAccountOrder = "Prospect(ProspectID,Name,FirstName,LastName)"
            Case RentManagerAPIHelper.EntityType.EntityTypeOwner
                ReportFilterExpression = "Owner"
                queryEmbeds = "Owner"
                queryAccountOrder = "Owner(OwnerID,Name)"
            ' Unassociated leaves all three values empty, so no AccountType term is added and
            ' IncludeAccountInfo contributes nothing.
            Case RentManagerAPIHelper.EntityType.Unassociated
                ReportFilterExpression = String.Empty
                queryEmbeds = String.Empty
                queryAccountOrder = String.Empty
            Case Else
                ' Any other type returns at once with ParameterNotValid, and no request is made.
                Return New PFDataResponse(Of Invoice) With {
                    .ReturnCode = PFDataResponse.ReturnCodes.ParameterNotValid,
                    .ErrorMessage = "Must use one of the following Account Types: Tenant, Prospect, Owner"
                }
        End Select

        ' Tenant gives 'AccountType,eq,Customer;', while Unassociated gives an empty term.
        Dim sqlFilterExpressionE As String = If(Filter.AccountType <> RentManagerAPIHelper.EntityType.Unassociated, "AccountType,eq," & ReportFilterExpression & ";", String.Empty)
        Dim sqlFilterExpressionStatus As String
        ' Paid and Open test IsFullyAllocated; Both, None and any other value add no term.
        Select Case Filter.PaidStatus
            Case InvoicePaidStatus.Both
                sqlFilterExpressionStatus = String.Empty
            Case InvoicePaidStatus.Paid
                sqlFilterExpressionStatus = "IsFullyAllocated,eq,true;"
            Case InvoicePaidStatus.Open
                sqlFilterExpressionStatus = "IsFullyAllocated,eq,false;"
            Case Else
                sqlFilterExpressionStatus = String.Empty
        End Select
        Dim sqlFilterExpressionProperty As String = String.Empty
        If Filter.PropertyIDs IsNot Nothing AndAlso Filter.PropertyIDs.Count > 0 Then
            ' Properties.ConvertPropertyListToString turns the property list into the text placed
            ' inside the 'in' list.
            sqlFilterExpressionProperty = "PropertyID,in,(" & Properties.ConvertPropertyListToString(Filter.PropertyIDs) & ");"
        End If

        Dim sqlFilterExpressionListAccountIDs As String = String.Empty
        If Filter.AccountIDs IsNot Nothing AndAlso Filter.AccountIDs.Count > 0 Then
            ' AccountIDs {5, 9} gives 'AccountID,in,(5,9);'. A null list and an empty list are
            ' skipped alike, so an empty list means no restriction rather than no results.
            sqlFilterExpressionListAccountIDs = "AccountID,in,(" & String.Join(",", Filter.AccountIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        Dim sqlFilterExpressionInvoiceIDs As String = String.Empty
        ' InvoiceIDs, CreateUserIDs and detail TransactionIDs follow the same pattern: a non-empty
        ' list becomes one 'in' term.
        If Filter.InvoiceIDs IsNot Nothing AndAlso Filter.InvoiceIDs.Count > 0 Then
            sqlFilterExpressionInvoiceIDs = "InvoiceID,in,(" & String.Join(",", Filter.InvoiceIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        Dim sqlFilterExpressionCreateUserIDs As String = String.Empty
        If Filter.CreateUserIDs IsNot Nothing AndAlso Filter.CreateUserIDs.Count > 0 Then
            sqlFilterExpressionCreateUserIDs = "CreateUserID,in,(" & String.Join(",", Filter.CreateUserIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        Dim sqlFilterExpressionInvoiceDetailExpenseIDs As String = String.Empty
        If Filter.InvoiceDetailTransactionIDs IsNot Nothing AndAlso Filter.InvoiceDetailTransactionIDs.Count > 0 Then
            sqlFilterExpressionInvoiceDetailExpenseIDs = "InvoiceDetails.TransactionID,in,(" & String.Join(",", Filter.InvoiceDetailTransactionIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        Dim sqlFilterExpressionInvoiceDateFrom As String = String.Empty
        ' A Date left at its default compares equal to Nothing, so no lower bound is added.
        If Filter.FromDate <> Nothing Then
            sqlFilterExpressionInvoiceDateFrom = "InvoiceDate,ge," & Filter.FromDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim sqlFilterExpressionInvoiceDateTo As String = String.Empty
        If Filter.ToDate <> Nothing Then
            ' The upper bound is inclusive ('le'); EmailOpenInvoices passes its AsOfDate here.
            sqlFilterExpressionInvoiceDateTo = "InvoiceDate,le," & Filter.ToDate.ToString("yyyy-MM-dd") & ";"
        End If

        ' Terms are joined in a fixed order and only the trailing semicolon is trimmed. Tenant
        ' plus Open plus AccountIDs {5, 9}, with no dates, yields
        ' 'AccountType,eq,Customer;IsFullyAllocated,eq,false;AccountID,in,(5,9)'. With no filters
        ' set the expression is empty.
        Dim sqlFilterExpression As String = (sqlFilterExpressionInvoiceDateFrom &
                                             sqlFilterExpressionInvoiceDateTo &
                                             sqlFilterExpressionE &
                                             sqlFilterExpressionProperty &
                                             sqlFilterExpressionStatus &
                                             sqlFilterExpressionListAccountIDs &
                                             sqlFilterExpressionInvoiceIDs &
                                             sqlFilterExpressionCreateUserIDs &
                                             sqlFilterExpressionInvoiceDetailExpenseIDs).TrimEnd(";"c)

        ' The base fields are always requested; each Include flag appends its group with a
        ' trailing comma that TrimEnd removes. With only IncludePropertyInfo set, the list ends in
        ' 'Comment,Property(PropertyID,Name,ShortName)'. For Unassociated with IncludeAccountInfo,
        ' the empty account group leaves two trailing commas, and TrimEnd removes both.
        InvoiceReportFields = ("AccountType,BalanceDue,ChargeAmount,DueDate,InvoiceDate,InvoiceID,IsFullyAllocated,PropertyID,AccountID,TotalAmount,SubTotal,ConcurrencyID,TermID,Comment," &
            If(Filter.IncludeInvoiceDetails, "InvoiceDetails(InvoiceDetailID,PropertyID,UnitID,InventoryItemID,Comment,UnitCost,Quantity,TotalPrice,ChargeTypeID,LineNumber,TransactionTypeID,TransactionID,AccountID),", String.Empty) &
            If(Filter.IncludePropertyInfo, "Property(PropertyID,Name,ShortName),", String.Empty) &
            If(Filter.IncludeAccountInfo, queryAccountOrder & ",", String.Empty)).TrimEnd(","c)

        ' Embeds mirror the Include flags so the sub-fields named above are actually returned;
        ' with every flag off the embed list is empty.
        InvoiceReportEmbeds = ((If(Filter.IncludeInvoiceDetails, "InvoiceDetails,", String.Empty) &
        If(Filter.IncludePropertyInfo, "Property,", String.Empty) &
        If(Filter.IncludeAccountInfo, queryEmbeds & ",", String.Empty))).TrimEnd(","c)

        Dim RestAPIMethod As String = "/Invoices/Search"
        Dim getOption As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = InvoiceReportEmbeds,
            .FilterExpression = sqlFilterExpression,
            .Fields = InvoiceReportFields,
            .PageNumber = -1,
            .PageSize = -1
        }

        Dim rmAPI As New RentManagerAPIHelper
        ' The typed post returns a PFDataResponse(Of Invoice), and EmailOpenInvoices reads the
        ' matching invoices from its ValueList.
        Dim ReturnValue = rmAPI.PostRentManagerData(Of Invoice)(RestURL,
                                                                       APIToken,
                                                                       RestAPIMethod,
                                                                       getOption)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Builds a two-column lookup table of paid-status choices, using the enum's integer value as
    ''' PaidStatusID. None is left out, so a choice from this table is always Both (0), Paid (1) or
    ''' Open (2).
    ''' </summary>
    Public Function GetPaidStatuses() As DataTable
        Dim PaidStatuses As New DataTable
        Dim dr As DataRow
        PaidStatuses.Columns.Add("PaidStatusID", Type.GetType("System.Int32"))
        PaidStatuses.Columns.Add("PaidStatusName", Type.GetType("System.String"))

        With PaidStatuses
            dr = .NewRow
            dr("PaidStatusID") = InvoicePaidStatus.Both
            dr("PaidStatusName") = "Both"
            PaidStatuses.Rows.Add(dr)
            dr = .NewRow
            dr("PaidStatusID") = InvoicePaidStatus.Paid
            dr("PaidStatusName") = "Paid"
            PaidStatuses.Rows.Add(dr)
            dr = .NewRow
            dr("PaidStatusID") = InvoicePaidStatus.Open
            dr("PaidStatusName") = "Open"
            PaidStatuses.Rows.Add(dr)

        End With
        Return PaidStatuses
    End Function

    ''' <summary>
    ''' Builds the account-type choices in the same shape. Only Tenant, Owner and Prospect are
    ''' listed; Unassociated, which GetInvoices also accepts, is not offered here.
    ''' </summary>
    Public Function GetAccountTypes() As DataTable
        Dim AccountTypes As New DataTable
        Dim dr As DataRow
        AccountTypes.Columns.Add("EntityTypeID", Type.GetType("System.Int32"))
        AccountTypes.Columns.Add("EntityTypeName", Type.GetType("System.String"))

        With AccountTypes
            dr = .NewRow
            dr("EntityTypeID") = RentManagerAPIHelper.EntityType.EntityTypeTenant
            dr("EntityTypeName") = "Tenant"
            AccountTypes.Rows.Add(dr)
            dr = .NewRow
            dr("EntityTypeID") = RentManagerAPIHelper.EntityType.EntityTypeOwner
            dr("EntityTypeName") = "Owner"
            AccountTypes.Rows.Add(dr)
            dr = .NewRow
            dr("EntityTypeID") = RentManagerAPIHelper.EntityType.EntityTypeProspect
            dr("EntityTypeName") = "Prospect"
            AccountTypes.Rows.Add(dr)

        End With
        Return AccountTypes
    End Function

    ''' <summary>
    ''' Edits Invoice data in the RM API.  Ideally this would send all the Invoice data.
    ''' </summary>
    ''' <param name="RestURL">The API URL for the Client.</param>
    ''' <param name="APIToken">The API Token for the Client.</param>
    ''' <param name="Invoices">Invoice objects containing the data to save.</param>
    ''' <param name="FieldsToSave">The fields to save.</param>
    Public Function EditInvoices(RestURL As String, APIToken As String, Invoices As List(Of Invoice), FieldsToSave As String) As PFDataResponse
        Dim ReturnValue As New PFDataResponse
        Dim RentManagerAPI As New RentManagerAPIHelper
        Dim rmEditInvoiceResponse As RMAPIResponse
        Dim jsonEditInvoice As String
        Dim RestAPIMethod As String
        Dim rmAPIJsonSettings As New Newtonsoft.Json.JsonSerializerSettings()
        rmAPIJsonSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Utc

        jsonEditInvoice = Newtonsoft.Json.JsonConvert.SerializeObject(Invoices, rmAPIJsonSettings)

        ' FieldsToSave is appended to the query as given, limiting which fields of the posted
        ' invoices are saved. Posting the list to the collection path sends every invoice in one
        ' request.
        RestAPIMethod = "/Invoices?fields=" & FieldsToSave

        rmEditInvoiceResponse = RentManagerAPI.PostRentManagerData(RestURL, APIToken, RestAPIMethod, jsonEditInvoice)
        ReturnValue.ProcessRMAPIError(rmEditInvoiceResponse, False)


        Return ReturnValue

    End Function

#End Region


    ''' <summary>
    ''' Unlike the other calls, this builds the full URL itself from RestURL and asks for the PDF
    ''' stream instead of a URL; the helper writes that stream to LocalFilePath. It uses the same
    ''' report number and parameter as GetReport.
    ''' </summary>
    Public Function SaveReportToLocalFile(RestURL As String, APIToken As String, InvoiceID As Integer, LocalFilePath As String) As PFDataResponse
        Dim RentManagerAPI As New RentManagerAPIHelper
        Dim Value As String = RestURL & "/Reports/644/RunReport?parameters=InvoiceID," & InvoiceID.ToString & "&GetOptions=ReturnPDFStream"

        Return (RentManagerAPI.CreateLocalFileFromRentManagerUrl(Value, LocalFilePath, APIToken, Nothing, Nothing))
    End Function

#Region "Helpers"

    ''' <summary>
    ''' Emails each qualifying account a summary of its open invoices. It returns one response per
    ''' account, either the send result or a negative code explaining the skip. A failed contact
    ''' lookup, a failed invoice search or an empty result before the loop instead returns a
    ''' one-item list. The order of steps matters: contacts decide the accounts, the accounts limit
    ''' the invoice search, and the invoice IDs select the mailing log rows used for the CSV.
    ''' </summary>
    Public Function EmailOpenInvoices(RestURL As String, APIToken As String, BridgeParms As DbBridgeConnectionParams, Parms As EmailOpenInvoicesParms) As List(Of PFDataResponse)
        Dim PFInvoiceData As New Invoice   'Go get PM Corp Invoices
        Dim PFContacts As New Contact
        Dim PFResponse As PFDataResponse(Of Contact)
        Dim JSONInvoicesResponse As PFDataResponse(Of Invoice)
        Dim ToEmailAddresses As String
        Dim ToFirstNames As String

        'Get Contacts that want to receive Open Invoice Reports

        PFResponse = PFContacts.GetContacts(RestURL, APIToken, New Contact.GetContactsFilterParms With {
            .IncludeUserDefinedValues = True,
            .UserDefinedFieldIDs = New List(Of Integer) From {Parms.ContactPermissionsUDFID},
            .ParentTypes = New List(Of RentManagerAPIHelper.EntityType) From {Parms.AccountType}
        })

        ' A failed lookup, or one with no value list, is passed back unchanged as the only item.
        If PFResponse.ValueList Is Nothing OrElse PFResponse.ReturnCode <> PFDataResponse.ReturnCodes.NoError Then
            Return New List(Of PFDataResponse) From {PFResponse}
        End If

        ' An empty contact list is reported as ParameterNotValid rather than as an empty result.
        If PFResponse.ValueList.Count = 0 Then
            Return New List(Of PFDataResponse) From {
                New PFDataResponse() With {
                    .ReturnCode = PFDataResponse.ReturnCodes.ParameterNotValid,
                    .ErrorMessage = "No Contacts were returned from GetContacts."
                }
            }
        End If

        ' An account qualifies when at least one of its contacts has a non-empty email and a value
        ' in the permission field containing 'Receives Unpaid Invoices'. This is a substring test,
        ' so any value that includes the phrase counts. Distinct collapses contacts of the same
        ' parent into one account ID, so each account gets at most one email.
        Dim Accounts As List(Of Integer) = (From n In PFResponse.ValueListOrEmpty
                                            Where n.UserDefinedValues.Where(Function(h) h.UserDefinedFieldID = Parms.ContactPermissionsUDFID And h.Value.Contains("Receives Unpaid Invoices")).Count > 0 And n.Email.Length > 0
                                            Select n.ParentID).Distinct.ToList

        ' Fetches open invoices dated up to AsOfDate for just these accounts, with detail lines
        ' for the CSV and the charge-type lookup. An empty Accounts list adds no AccountID term,
        ' but the per-account loop then runs zero times, so the method returns an empty list.
        JSONInvoicesResponse = PFInvoiceData.GetInvoices(RestURL, APIToken, New InvoiceFilterParameters With {
                                                                                       .ToDate = Parms.AsOfDate,
                                                                                       .AccountType = Parms.AccountType,
                                                                                       .AccountIDs = Accounts,
                                                                                       .PaidStatus = Invoice.InvoicePaidStatus.Open,
                                                                                       .IncludeInvoiceDetails = True
                                                                                    })
        If JSONInvoicesResponse.ValueList Is Nothing OrElse JSONInvoicesResponse.ReturnCode <> PFDataResponse.ReturnCodes.NoError Then
            Return New List(Of PFDataResponse) From {
                JSONInvoicesResponse
            }
        End If

        ' -1002 marks a successful search that found no open invoices.
        If JSONInvoicesResponse.ValueList.Count = 0 Then
            Return New List(Of PFDataResponse) From {
                New PFDataResponse() With {
                    .ReturnCode = -1002,
                    .ErrorMessage = "No Invoices were returned from GetInvoices."
                }
            }
        End If

        'Get Email Logging data

        Dim dtSendMailInvoiceDetails = (New SendMailInvoiceDetail).GetSendMailInvoiceDetails(BridgeParms, New SendMailInvoiceDetail.GetSendMailInvoiceDetailFilterParms With {
                                                                                                 .InvoiceIDs = JSONInvoicesResponse.ValueListOrEmpty.Select(Function(x) x.InvoiceID).ToList,
                                                                                                 .SendMailTransactionType = SendMailTransaction.SendMailTransactionType.RentManagerInvoiceAlvinexClient
                                                                                                 })
        ' Logging rows for this transaction type are looked up by the invoice IDs found above.
        ' Their distinct ID values then select the send-mail records whose stored request and
        ' response JSON feed the CSV.
        Dim SendMailGUIDs As List(Of Guid) = dtSendMailInvoiceDetails.AsEnumerable.Select(Function(x) x.Field(Of Guid)("ID")).Distinct.ToList
        Dim dtSendMailResponses = (New SendMail).GetSendMails(BridgeParms, New SendMail.GetSendMailFilterParms With {
                                                              .SendMailIDs = SendMailGUIDs
                                                              })

        ' The storage folder is a relative path ending in a backslash, so it resolves against the
        ' process's working directory and file names can be appended directly. It is created once
        ' and shared by every account in the loop.
        Dim FileStoragePath As String = CStr(26) & "\"

        If Not IO.Directory.Exists(FileStoragePath) Then
            IO.Directory.CreateDirectory(FileStoragePath)
        End If

        Dim PFResponses As New List(Of PFDataResponse)

        ' Each iteration handles one account and adds exactly one entry to PFResponses.
        For Each ParentID As Integer In Accounts

            ' Contacts are matched to the account by ParentID, invoices by AccountID.
            Dim FilteredContacts As List(Of Contact) = (From n In PFResponse.ValueListOrEmpty
                                                        Where n.ParentID = ParentID).ToList

            Dim FilteredInvoices As List(Of Invoice) = (From n In JSONInvoicesResponse.ValueListOrEmpty
                                                        Where n.AccountID = ParentID).ToList

            ' An account with qualifying contacts but no open invoices up to AsOfDate gets -1004
            ' and no email.
            If FilteredInvoices.Count <= 0 Then
                PFResponses.Add(New PFDataResponse With {
                    .ReturnCode = -1004,
                    .ErrorMessage = $"There are no open invoices for TenantID = {ParentID}"
                })
                Continue For
            End If

            ' Without explicit recipients, addresses and first names come from this account's
            ' contacts that pass the same permission and email test used to pick accounts. Two
            ' qualifying contacts give addresses joined by ';' and first names joined by ', '. A
            ' contact with two matching values in the field appears twice.
            If String.IsNullOrEmpty(Parms.ToRecipients) Then

                ToEmailAddresses = String.Join(";", FilteredContacts.SelectMany(Function(udf) udf.UserDefinedValues,
                                                                                Function(contact, contactudf) New With {.Contact = contact, .UDF = contactudf}).Where(Function(s) s.UDF.UserDefinedFieldID = Parms.ContactPermissionsUDFID And s.UDF.Value.Contains("Receives Unpaid Invoices") And s.Contact.Email.Length > 0).Select(Function(s) s.Contact.Email).ToArray)

                ToFirstNames = String.Join(", ", FilteredContacts.SelectMany(Function(udf) udf.UserDefinedValues,
                                                                             Function(contact, contactudf) New With {.Contact = contact, .UDF = contactudf}).Where(Function(s) s.UDF.UserDefinedFieldID = Parms.ContactPermissionsUDFID And s.UDF.Value.Contains("Receives Unpaid Invoices") And s.Contact.Email.Length > 0).Select(Function(s) s.Contact.FirstName).ToArray)

                ' If no contact of this account passes the test, -1003 is recorded and the account
                ' is skipped.
                If String.IsNullOrEmpty(ToEmailAddresses) Then
                    PFResponses.Add(New PFDataResponse With {
                        .ReturnCode = -1003,
                        .ErrorMessage = "There are no contact with email addresses AND with 'Receives Unpaid Invoices' permissions for TenantID=" & ParentID.ToString()
                    })
                    Continue For
                End If
            Else
                ' Explicit recipients replace the contact addresses for every account, and the
                ' greeting then starts with an empty name.
                ToEmailAddresses = Parms.ToRecipients
                ToFirstNames = String.Empty
            End If


            'Prepare Email Table
            Dim strHTMLBody As String
            Dim InvoicesCount As Integer = FilteredInvoices.Count


            ' AsOfDate is shown in the current culture's long date format, and 's' is added unless
            ' the count is 1. Two invoices with balances 120.50 and 79.50 read 'you have 2 open
            ' invoices for a total of 200.00'.
            strHTMLBody = String.Format("{0},<br><br>Through {1} you have {2} open invoice{3} 
                for a total of <strong>{4}</strong>.  All invoices are listed
                below and attached.  We have also attached a spreadsheet containing each mailing so you can perform further analysis and Payment Instructions. Thank you!<br><br>",
                ToFirstNames, Parms.AsOfDate.ToString("D"), InvoicesCount, If(InvoicesCount = 1, String.Empty, "s"), FilteredInvoices.Sum(Function(x) x.BalanceDue).ToString("N2")
                )
            ' Opens the invoice table. Rows are appended in the loop below, and the table is
            ' closed after the attachments are built.
            strHTMLBody &= "<table border='1' cellpadding='5' cellspacing='1'><tr style='background-color: #D3D3D3;'><th>Date</th><th>Invoice #</th><th>Comment</th><th>Orig Amount</th><th>Balance Due</th></tr>"

            Dim FilteredSortedInvoices As List(Of Invoice)
            If FilteredInvoices IsNot Nothing Then
                ' Rows and the report follow InvoiceDate, then InvoiceID, so same-day invoices
                ' keep a stable order.
                FilteredSortedInvoices = (From inv In FilteredInvoices
                                          Order By inv.InvoiceDate, inv.InvoiceID).ToList
            Else
                FilteredSortedInvoices = New List(Of Invoice)
            End If


            For Each Invoice As Invoice In FilteredSortedInvoices
                ' An invoice with no comment and exactly one detail line borrows the description
                ' of that line's charge type, fetched with one API call per such invoice. Only the
                ' in-memory Invoice changes; nothing is saved back.
                If Invoice.Comment.Length <= 0 And Invoice.InvoiceDetails.Count = 1 Then
                    Dim PFTableCT As New ChargeType
                    Dim dtCT As DataTable = PFTableCT.GetChargeType(RestURL, APIToken, Invoice.InvoiceDetails(0).ChargeTypeID)
                    If dtCT.Rows.Count = 1 Then
                        Invoice.Comment = dtCT(0)("Description")
                    End If
                End If
                ' Orig Amount shows TotalAmount and Balance Due shows BalanceDue, both to two
                ' decimals.
                strHTMLBody &= "<tr><td>" & Invoice.InvoiceDate.ToString("M/d/yyyy") & "</td><td>" & Invoice.InvoiceID & "</td><td>" & Invoice.Comment & "</td><td align='right'>" & Invoice.TotalAmount.ToString("N2") & "</td><td align='right'>" & Invoice.BalanceDue.ToString("N2") & "</td></tr>"

            Next

            ' The totals row sums the unsorted list, which matches the sorted rows above since the
            ' same invoices are summed.
            strHTMLBody &= "<tr style='background-color: #D3D3D3;'><td> </td><td> </td><td>TOTALS</td><td align='right'>" & FilteredInvoices.Sum(Function(x) x.TotalAmount).ToString("N2") & "</td><td align='right'>" & FilteredInvoices.Sum(Function(x) x.BalanceDue).ToString("N2") & "</td></tr>"

            Dim EmailAttachments As New List(Of Attachment)

            'Add in email with all invoices as pdf

            If FilteredSortedInvoices.Count > 0 Then
                ' One report run covers every invoice of this account. The result, stripped of
                ' double quotes, becomes the attachment's download URL, stored under a name built
                ' from AsOfDate. If the report call fails, the email goes out without this PDF.
                Dim FullInvoicesAsOfReportResponse As PFDataResponse = PFInvoiceData.GetReports(RestURL, APIToken, FilteredSortedInvoices)

                If FullInvoicesAsOfReportResponse.ReturnCode = PFDataResponse.ReturnCodes.NoError Then
                    Dim PMCorpFilteredInvoicesReportURL As String = Replace(FullInvoicesAsOfReportResponse.ReturnDataAsString, Chr(34), String.Empty)

                    Dim filename As String = "Open Invoices Through " & Parms.AsOfDate.ToString("yyyy-MM-dd") & ".pdf"
                    Dim fullPath As String = FileStoragePath & filename
                    EmailAttachments.Add(
                        New Attachment With {
                        .DownloadURL = PMCorpFilteredInvoicesReportURL,
                        .Path = fullPath,
                        .MetaTag = filename})

                End If

            End If

            'Iterate the InvoiceDetails in the DataTable (which have the Recipient Info)
            Dim SentMailings = (From drSendMail In dtSendMailResponses.AsEnumerable
                                Where drSendMail IsNot Nothing And
                                      Not String.IsNullOrEmpty(drSendMail.Field(Of String)("Request")) And
                                      Not String.IsNullOrEmpty(drSendMail.Field(Of String)("Response"))
                                Select New SendMail.SendMailRequestAndResponse With {
                                    .Request = Newtonsoft.Json.JsonConvert.DeserializeObject(Of SendMail.SendMailRequestModel)(CStr(drSendMail("Request"))),
                                    .Response = Newtonsoft.Json.JsonConvert.DeserializeObject(Of SendMail.SendMailResponseModel)(CStr(drSendMail("Response")))
                                }).ToList.
                                SelectMany(Function(v) v.Response.Value,
                                           Function(requestandresponse, responsevalue) New With {
                                               .RequestUserEmail = requestandresponse.Request.requestUserEmail,
                                               .IsSuccess = responsevalue.IsSuccess,
                                               .MailResponse = responsevalue.MailResponse,
                                               .Recipient = responsevalue.Recipient}).
                                Where(Function(w) w.MailResponse IsNot Nothing And w.IsSuccess).ToList

            ' Builds one CSV row per invoice detail line for each successful mailing that matches
            ' it. The mailings come from send-mail rows that hold both request and response JSON,
            ' flattened to one entry per response value and kept only when that value succeeded
            ' and has a mail response. Logging rows join those entries on C2MJobID equal to JobID
            ' and are then left-joined to detail lines by InvoiceDetailID. A line with no match
            ' still gives one row, with MailingID -1 and empty recipient fields.
            Dim CSVRecords As List(Of Charge.MailingCharges) = FilteredSortedInvoices.SelectMany(Function(id) id.InvoiceDetails,
                                                                                                 Function(inv, invdtl) New InvoiceDetail.InvoiceWithDetailsFlattenedModel With {.Invoice = inv, .InvoiceDetail = invdtl}).
                                                                Select(Function(id) New With {.id = id.InvoiceDetail, id.Invoice.InvoiceID, id.Invoice.InvoiceDate, id.Invoice.TotalAmount}).ToList.
                                                                GroupJoin(dtSendMailInvoiceDetails.AsEnumerable.Join(SentMailings,
                                                                                                                     Function(SMMailing) SMMailing.Field(Of Integer)("C2MJobID"),
                                                                                                                     Function(JSONMailing) JSONMailing.MailResponse.JobID,
                                                                                                                     Function(SMMailing, JSONMailing) New With {SMMailing, JSONMailing}),
                                                                          Function(RMInvoiceDetail) RMInvoiceDetail.id.InvoiceDetailID,
                                                                          Function(MailingInvoiceDetail) MailingInvoiceDetail.SMMailing.Field(Of Integer)("InvoiceDetailID"),
                                                                          Function(RMInvoiceDetail, a) New With {
                                                                                                    RMInvoiceDetail,
                                                                                                    .InvoiceDetailsGroup = a
                                                                                                    }).
                                                                SelectMany(Function(a) a.InvoiceDetailsGroup.DefaultIfEmpty,
                                                                           Function(a, idg) New Charge.MailingCharges With {
                                                                           .MailingID = If(idg IsNot Nothing, idg.JSONMailing.MailResponse.JobID, -1),
                                                                           .InvoiceID = a.RMInvoiceDetail.InvoiceID,
                                                                           .InvoiceDate = a.RMInvoiceDetail.InvoiceDate,
                                                                           .InvoiceTotalAmount = a.RMInvoiceDetail.TotalAmount,
                                                                           .InvoiceDetailAmount = a.RMInvoiceDetail.id.TotalPrice,
                                                                           .SenderEmail = If(idg IsNot Nothing, idg.JSONMailing.RequestUserEmail, String.Empty),
                                                                           .CostCode = If(idg IsNot Nothing, idg.JSONMailing.Recipient.CostCode, String.Empty),
                                                                           .Property = If(idg IsNot Nothing, idg.JSONMailing.Recipient.Property, String.Empty),
                                                                           .Unit = If(idg IsNot Nothing, idg.JSONMailing.Recipient.Unit, String.Empty),
                                                                           .FirstName = If(idg IsNot Nothing, idg.JSONMailing.Recipient.FirstName, String.Empty),
                                                                           .LastName = If(idg IsNot Nothing, idg.JSONMailing.Recipient.LastName, String.Empty),
                                                                           .Street = If(idg IsNot Nothing, idg.JSONMailing.Recipient.Street, String.Empty),
                                                                           .City = If(idg IsNot Nothing, idg.JSONMailing.Recipient.City, String.Empty),
                                                                           .State = If(idg IsNot Nothing, idg.JSONMailing.Recipient.State, String.Empty),
                                                                           .Zip = If(idg IsNot Nothing, idg.JSONMailing.Recipient.Zip, String.Empty),
                                                                           .Comment = a.RMInvoiceDetail.id.Comment}).ToList

            ' The CSV and the payment letter are added only when at least one row exists, which
            ' requires at least one detail line on the account's invoices.
            If CSVRecords.Count > 0 Then
                Dim sb As New Text.StringBuilder
                ' The header and every row use the same PropertyInfo array, so columns line up
                ' whatever order reflection returns. Commas and line breaks inside values become
                ' spaces, keeping each record on one line with the right column count. A null
                ' value becomes an empty field.
                Dim CSVProperties As Reflection.PropertyInfo() = GetType(Charge.MailingCharges).GetProperties()
                Dim csvHeaderLine As String = String.Join(",", CSVProperties.
                                                          Select(Function(prop) prop.Name))
                sb.AppendLine(csvHeaderLine)
                For Each CSVRecord In CSVRecords
                    Dim csvLine = String.Join(",", CSVProperties.
                                                   Select(Function(prop) prop.GetValue(CSVRecord, Nothing)?.ToString()?.Replace(",", " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbCrLf, " ")))
                    sb.AppendLine(csvLine)
                Next

                ' The name depends only on AsOfDate, so each account's CSV overwrites the previous
                ' account's file in the shared folder before it is attached.
                Dim filename As String = $"Open Invoices Detail {Parms.AsOfDate.ToString("yyyy-MM-dd")}.csv"
                Dim fullPath As String = FileStoragePath & filename
                IO.File.WriteAllText(fullPath, sb.ToString)
                EmailAttachments.Add(
                    New Attachment With {
                    .Path = fullPath,
                    .MetaTag = filename})

                'Add the Merged Letter with Payment Instructions
                Dim PFLetters As New Letters
                ' Merges a fixed letter number for this one account and requests a PDF URL, which
                ' is then downloaded into the storage folder.
                Dim ReportResponse As PFDataResponse = PFLetters.GetMergedLetter(RestURL, APIToken, New List(Of LetterRecipients) From {
                                                                      New LetterRecipients With {.LetterRecipientID = ParentID}
                                                                      }, 203, RentManagerAPIHelper.GetOptionsReturnType.ReturnTypePDFUrl)
                Dim InstructionsFilename As String = "Alvinex Payment Instructions.pdf"
                Dim fullPathinstructions As String = IO.Path.Combine(FileStoragePath, InstructionsFilename)
                ' Deletes the previous account's letter first, so a failed download leaves no file
                ' and the existence check below cannot attach a stale copy. File.Delete does
                ' nothing when the file is absent.
                IO.File.Delete(fullPathinstructions)
                If ReportResponse.ReturnCode = PFDataResponse.ReturnCodes.NoError Then
                    Dim MergedLetterURL As String = Replace(ReportResponse.ReturnDataAsString, Chr(34), String.Empty)
                    Dim FileHelper As New FileHelper
                    FileHelper.CreateLocalFileFromURL(MergedLetterURL, fullPathinstructions)
                End If

                ' Attached only when the download produced a file.
                If IO.File.Exists(fullPathinstructions) Then
                    EmailAttachments.Add(
                    New Attachment With {
                    .Path = fullPathinstructions,
                    .MetaTag = InstructionsFilename})
                End If
            End If

            ' Closes the table after the totals row and adds the closing text.
            strHTMLBody &= "</table><br>Please let us know if you have any questions.  Thank you for your business!<br></br>"

            'Send Email
            With New Emails
                .FromAddress = "accountsreceivable@alvinex.com"
                .FromName = "Alvinex"
                .DisplayName = "Alvinex"
                .IsHTML = True
                .Subject = "Open Invoices for Alvinex"
                ' Sender, display name and subject are fixed. Only the recipients, body and
                ' attachments vary per account. CC and BCC from Parms go on every account's email,
                ' including when ToRecipients is used.
                .ToAddresses = ToEmailAddresses

                .CC = Parms.CcRecipients
                .BCC = Parms.BccRecipients
                .EmailSentFolder = 1
                .BodyText = strHTMLBody & .Signature
                ' The send result, success or failure, becomes this account's entry in the
                ' returned list.
                Dim SendEmailResponse As PFDataResponse = .SendEmailWithAttachments(RestURL, APIToken, EmailAttachments)

                PFResponses.Add(SendEmailResponse)

            End With

        Next

        ' Holds one entry per qualifying account, in the order of Accounts.
        Return PFResponses

    End Function

#End Region
End Class
