' Reads, edits and creates payments through a REST API, and emails each payer an HTML summary of
' what a payment paid. GetPayments turns a PaymentFilterParameters object into a filter
' expression, a field list and an embed list, then posts them to the payment search endpoint.
' EditPayment and MakePayment serialize payments to JSON and post them, converting the helper's
' reply into a PFDataResponse. EmailPaymentSummary calls GetPayments, then for each payment looks
' up recipients, charges, invoices and send-mail records, builds an HTML table plus PDF and CSV
' attachments, and sends one email per payment. Every result or error is collected in one list.
Imports Newtonsoft.Json
Imports System.IO
Public Class Payment

    ''' <summary>
    ''' Drives the IsFullyAllocated filter term in GetPayments.
    ''' </summary>
    Public Enum AllocationStatus
        ''' <summary>
        ''' All is 0, the enum's default value, so a filter that never sets PaymentAllocationStatus
        ''' adds no allocation term.
        ''' </summary>
        All = 0
        FullyAllocatedOnly
        NotFullyAllocatedOnly
    End Enum

#Region "Filter Parameters"
    ''' <summary>
    ''' Each property feeds one part of the search request in GetPayments. List and date properties
    ''' left unset add no filter term. The Include flags widen the returned fields and embeds.
    ''' </summary>
    Public Class PaymentFilterParameters
        ''' <summary>
        ''' Becomes a "PaymentID,in,(...)" term. Nothing or an empty list adds no term.
        ''' </summary>
        Public Property PaymentIDs As List(Of Integer)
        ''' <summary>
        ''' Becomes an "AccountID,in,(...)" term, for example {5, 7} gives "AccountID,in,(5,7);".
        ''' </summary>
        Public Property AccountIDs As List(Of Integer)

        ''' <summary>
        ''' Nothing for a Date is its default value, and GetPayments tests for exactly that, so an
        ''' unset date adds no lower bound.
        ''' </summary>
        Public Property FromDate As Date = Nothing
        ''' <summary>
        ''' Same rule as FromDate, but it adds an inclusive upper bound on TransactionDate.
        ''' </summary>
        Public Property ToDate As Date = Nothing
        ''' <summary>
        ''' Must be tenant, prospect or owner. Any other value makes GetPayments return ReturnCode
        ''' -1001 without calling the API.
        ''' </summary>
        Public Property AccountType As RentManagerAPIHelper.EntityType
        Public Property PaymentAllocationStatus As Payment.AllocationStatus
        ''' <summary>
        ''' Nullable so that Nothing adds no ePay filter. True or False is written into the term as
        ''' the Boolean's text.
        ''' </summary>
        Public Property IsEpayTransaction As Boolean?

        ''' <summary>
        ''' Adds the Allocations embed and fields. IncludeAllocationChargeInfo also adds them even
        ''' when this flag is False.
        ''' </summary>
        Public Property IncludeAllocationInfo As Boolean
        Public Property IncludeAllocationChargeInfo As Boolean
        ''' <summary>
        ''' Adds the account's fields and embed. GetPayments sets it to True on the caller's own
        ''' object whenever IncludeAccountAddressInfo is True.
        ''' </summary>
        Public Property IncludeAccountInfo As Boolean
        ''' <summary>
        ''' Adds the account's Addresses embed and fields. It implies IncludeAccountInfo.
        ''' </summary>
        Public Property IncludeAccountAddressInfo As Boolean
        Public Property IncludeEpayTransactionInformationDetail As Boolean
        ''' <summary>
        ''' Requests the nested EpayTransactionInformation under EpayTransactionInformationDetail,
        ''' both as a field and as an embed.
        ''' </summary>
        Public Property IncludeEpayTransactionInformation As Boolean

    End Class

    ''' <summary>
    ''' Input for EmailPaymentSummary. The ID, date and account-type values are passed to
    ''' GetPayments, and the recipient values decide who gets each email.
    ''' </summary>
    Public Class EmailPaymentSummaryParms
        ''' <summary>
        ''' Passed unchanged to GetPayments. Nothing or empty means no payment-ID filter.
        ''' </summary>
        Public Property PaymentIDs As List(Of Integer)

        ''' <summary>
        ''' Passed as FromDate to GetPayments. The default Date value means no lower bound.
        ''' </summary>
        Public Property StartDate As Date = Nothing
        Public Property EndDate As Date = Nothing
        ''' <summary>
        ''' Used only for the payment search. Charge and invoice lookups later always use the tenant
        ''' account type.
        ''' </summary>
        Public Property AccountType As RentManagerAPIHelper.EntityType

        ''' <summary>
        ''' When set, this text is used as the To line for every payment, contact lookup is skipped,
        ''' and the greeting has no names.
        ''' </summary>
        Public Property ToRecipients As String
        ''' <summary>
        ''' Copied as-is to every email's CC line. It is not checked or split here.
        ''' </summary>
        Public Property CcRecipients As String
        Public Property BccRecipients As String
        Public Property ContactPermissionsUDFID As Integer 'Database specific UDF ID number. This is needed to determine who should get the Email
    End Class
#End Region

    ''' <summary>
    ''' Properties below map directly to the API's payment JSON, both on search results and when
    ''' serialized by EditPayment and MakePayment.
    ''' </summary>
    Public Property PaymentID As Integer
    Public Property AccountID As Integer
    ''' <summary>
    ''' Text form of the account type as returned by the API, unlike the enum in the filter. For
    ''' tenants the search filter uses "Customer".
    ''' </summary>
    Public Property AccountType As String
    Public Property UnitID As Integer
    Public Property PropertyID As Integer
    Public Property ChargeTypeID As Integer
    Public Property Amount As Decimal
    ''' <summary>
    ''' Part of the amount already applied to charges. IsFullyAllocated is the flag the
    ''' AllocationStatus filter tests.
    ''' </summary>
    Public Property AmountAllocated As Decimal
    Public Property IsFullyAllocated As Boolean
    Public Property Comment As String
    Public Property Reference As String
    ''' <summary>
    ''' Printed as a long date in the email greeting and as yyyy-MM-dd in attachment file names.
    ''' </summary>
    Public Property TransactionDate As DateTime
    Public Property PrepayPropertyID As Integer

    ''' <summary>
    ''' Only one of Owner, Prospect or Tenant is requested by GetPayments, matching the filter's
    ''' AccountType. It is filled only when IncludeAccountInfo is set.
    ''' </summary>
    Public Property Owner As Owners
    Public Property Prospect As Prospects
    Public Property Tenant As Tenants
    ''' <summary>
    ''' Created empty so code reading a payment without embedded allocations gets an empty list
    ''' instead of Nothing. EmailPaymentSummary reads the charge IDs from here.
    ''' </summary>
    Public Property Allocations As New List(Of Allocation)
    ''' <summary>
    ''' Filled only when an ePay include flag was set in the filter.
    ''' </summary>
    Public Property EpayTransactionInformationDetail As EpayTransactionInformationDetail

    ''' <summary>
    ''' Builds three strings from the filter: a semicolon-separated filter expression, a
    ''' comma-separated field list and a comma-separated embed list. It then posts them with paging
    ''' values to /Payments/Search and returns the helper's typed response. The account-type check
    ''' comes first so an unsupported type returns -1001 before anything is built.
    ''' </summary>
    Public Function GetPayments(RestURL As String, APIToken As String, Filter As PaymentFilterParameters) As PFDataResponse(Of Payment)

        'Change IncludeAccountInfo to True if IncludeAccountAddressInfo is true.
        If Filter.IncludeAccountAddressInfo = True Then

            ' Address fields sit under the account embed, so the account must be embedded too.
            ' This changes the caller's filter object.
            Filter.IncludeAccountInfo = True

        End If

        ' restAccountText is the value used in the AccountType filter. restAccountEmbed is the
        ' embed name used as a prefix for nested fields. They differ only for tenants.
        Dim restAccountText As String
        Dim restAccountEmbed As String
        Dim restAccountFields As String
        Select Case Filter.AccountType
            Case RentManagerAPIHelper.EntityType.EntityTypeTenant
                restAccountText = "Customer"
                restAccountEmbed = "Tenant" 'Account Embed is different than the AccountType for Tenant Accounts
                ' Each account field list ends with a comma so it can be joined into the overall
                ' field string.
                restAccountFields = restAccountEmbed & "(TenantID,TenantDisplayID,Name,FirstName,LastName,Status),"
            Case RentManagerAPIHelper.EntityType.EntityTypeProspect
                restAccountText = "Prospect"
                restAccountEmbed = restAccountText
                restAccountFields = restAccountEmbed & "(ProspectID,Name,FirstName,LastName),"
            Case RentManagerAPIHelper.EntityType.EntityTypeOwner
                restAccountText = "Owner"
                restAccountEmbed = restAccountText
                restAccountFields = restAccountEmbed & "(OwnerID,Name),"
            Case Else
                ' Returning here means nothing below runs with unset account strings.
                Return New PFDataResponse(Of Payment) With {.ReturnCode = -1001, .ErrorMessage = "Must use one of the following Account Types: Tenant, Prospect, Owner"}
        End Select

        Dim restAccountAddressEmbed As String
        ' For example, a tenant with address info gives "Tenant.Addresses". Embedding that path
        ' also brings in its parent. Without address info this is just "Tenant".
        restAccountAddressEmbed = restAccountEmbed & If(Filter.IncludeAccountAddressInfo = True, ".Addresses", String.Empty)

        Dim restAccountAddressFields As String
        ' Every address field is a dotted path under the account embed, for example
        ' "Tenant.Addresses.City,". An empty string is used when addresses are not requested.
        restAccountAddressFields = If(Filter.IncludeAccountAddressInfo = True, restAccountEmbed & ".Addresses.AddressID," _
                                                                                    & restAccountEmbed & ".Addresses.AddressTypeID," _
                                                                                    & restAccountEmbed & ".Addresses.Address," _
                                                                                    & restAccountEmbed & ".Addresses.Street," _
                                                                                    & restAccountEmbed & ".Addresses.City," _
                                                                                    & restAccountEmbed & ".Addresses.State," _
                                                                                    & restAccountEmbed & ".Addresses.PostalCode," _
                                                                                    & restAccountEmbed & ".Addresses.IsPrimary," _
                                                                                    & restAccountEmbed & ".Addresses.IsBilling," _
                                                                                    , String.Empty)

        ' Terms use the form field,operator,value and end in ";". For a tenant this gives
        ' "AccountType,eq,Customer;".
        Dim restAccountType As String = If(Filter.AccountType <> RentManagerAPIHelper.EntityType.Unassociated, "AccountType,eq," & restAccountText & ";", String.Empty)

        Dim restFullyAllocatedFilter As String
        ' Case Else keeps an out-of-range enum value from leaving the variable unset; it behaves
        ' like All.
        Select Case Filter.PaymentAllocationStatus
            Case Payment.AllocationStatus.All
                restFullyAllocatedFilter = String.Empty

            Case Payment.AllocationStatus.FullyAllocatedOnly
                restFullyAllocatedFilter = "IsFullyAllocated,eq,true;"

            Case Payment.AllocationStatus.NotFullyAllocatedOnly
                restFullyAllocatedFilter = "IsFullyAllocated,eq,false;"

            Case Else
                restFullyAllocatedFilter = String.Empty

        End Select

        Dim restAccountIDWhere As String = String.Empty
        If Filter.AccountIDs IsNot Nothing AndAlso Filter.AccountIDs.Count > 0 Then
            ' Each ID is converted to text and joined with commas inside parentheses, giving the
            ' list form the "in" operator takes.
            restAccountIDWhere = "AccountID,in,(" & String.Join(",", Filter.AccountIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        Dim restPaymentIDs As String = String.Empty

        If Filter.PaymentIDs IsNot Nothing AndAlso Filter.PaymentIDs.Count > 0 Then
            restPaymentIDs = "PaymentID,in,(" & String.Join(",", Filter.PaymentIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        Dim restFromDate As String = String.Empty
        ' Comparing a Date to Nothing compares it to the default Date, so only a date that was
        ' actually set makes a term.
        If Filter.FromDate <> Nothing Then
            ' yyyy-MM-dd drops the time part. "ge" makes the start day inclusive.
            restFromDate = "TransactionDate,ge," & Filter.FromDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim restToDate As String = String.Empty
        If Filter.ToDate <> Nothing Then
            ' "le" against a date with no time part. Any time portion stored on TransactionDate is
            ' left to the API's comparison.
            restToDate = "TransactionDate,le," & Filter.ToDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim restEpaySetting As String = String.Empty
        If Not IsNothing(Filter.IsEpayTransaction) Then
            ' The ePay term is written with the "hv" operator and "True" or "False" from the
            ' nullable Boolean's ToString.
            restEpaySetting = "EpayTransactionInformationDetail,hv," & Filter.IsEpayTransaction.ToString & ";"
        End If

        'Build WhereString and trim the final ";".
        Dim restWhere As String = (restFromDate & restToDate & restAccountType & restFullyAllocatedFilter & restAccountIDWhere & restEpaySetting & restPaymentIDs).TrimEnd(";")

        'Build Fields String and trim the final ",".
        Dim restFields As String = (("AccountType," _
                                    & "Amount," _
                                    & "TransactionDate," _
                                    & "PaymentID," _
                                    & "IsFullyAllocated," _
                                    & "AccountID," _
                                    & "ReceiptID," _
                                    & "AmountAllocated," _
                                    & "Reference," _
                                    & "Comment,") _
                                    & If(Filter.IncludeAllocationInfo = True Or Filter.IncludeAllocationChargeInfo = True, "Allocations(AllocationID,ChargeID,PaymentID,PropertyID,Amount,CreditID,DebitID,AllocationType),", String.Empty) _
                                    & If(Filter.IncludeAllocationChargeInfo = True, "Allocations.Charge.ChargeID," _
                                                                            & "Allocations.Charge.ChargeTypeID," _
                                                                            & "Allocations.Charge.AccountID," _
                                                                            & "Allocations.Charge.AccountType," _
                                                                            & "Allocations.Charge.Amount," _
                                                                            & "Allocations.Charge.AmountAllocated," _
                                                                            & "Allocations.Charge.IsFullyAllocated," _
                                                                            & "Allocations.Charge.TransactionDate," _
                                                                            & "Allocations.Charge.PropertyID,", String.Empty) _
                                    & If(Filter.IncludeAccountInfo = True, restAccountFields & ",", String.Empty) _
                                    & If(Filter.IncludeEpayTransactionInformationDetail = True, "EpayTransactionInformationDetail,", String.Empty) _
                                    & If(Filter.IncludeEpayTransactionInformation = True, "EpayTransactionInformationDetail.EpayTransactionInformation,", String.Empty) _
                                    & If(Filter.IncludeAccountAddressInfo = True, restAccountAddressFields & ",", String.Empty)).TrimEnd(",")

        'Build Embed String and trim the final ",". Making this dependent on the Flags as opposed to > 0.
        Dim restEmbedIncludeLocationFields As String = ((If(Filter.IncludeAllocationInfo = True Or Filter.IncludeAllocationChargeInfo = True, "Allocations,", String.Empty)) _
                                    & If(Filter.IncludeAllocationChargeInfo = True, "Allocations.Charge,", String.Empty) _
                                    & If(Filter.IncludeEpayTransactionInformationDetail = True, "EpayTransactionInformationDetail,", String.Empty) _
                                    & If(Filter.IncludeEpayTransactionInformation = True, "EpayTransactionInformationDetail.EpayTransactionInformation,", String.Empty) _
                                    & If(Filter.IncludeAccountInfo = True, restAccountAddressEmbed & ",", String.Empty)).TrimEnd(",")

        ' At this point restWhere is the joined terms with the last ";" trimmed. For example,
        ' tenant plus FullyAllocatedOnly and nothing else gives
        ' "AccountType,eq,Customer;IsFullyAllocated,eq,true". Fields and embeds follow the same
        ' pattern with "," trimmed.
        Dim restURI As String = "/Payments/Search"

        ' Search options are posted as a request body instead of query parameters, so long ID
        ' lists do not lengthen the URL.
        Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = restEmbedIncludeLocationFields,
            .FilterExpression = restWhere,
            .Fields = restFields,
            .PageNumber = -1,
            .PageSize = -1
        }

        Dim objRMAPIHelper As New RentManagerAPIHelper
        ' The result comes straight from the helper. Success, error codes and ValueList are all
        ' set there.
        Return objRMAPIHelper.PostRentManagerData(Of Payment)(RestURL, APIToken, restURI, GetOptions)

    End Function

    ''' <summary>
    ''' Serializes this whole Payment object and posts it to /Payments. The fields query value lists
    ''' the fields the caller wants saved, so other serialized properties are sent along but are
    ''' selected by FieldsToSave. Only the status goes back; no payment list is loaded.
    ''' </summary>
    Public Function EditPayment(RestURL As String, APIToken As String, FieldsToSave As String) As PFDataResponse

        'This Function does not load a list of Payments
        Dim returnedPayment As New PFDataResponse

        'Load REST API Reponse with transaction response from Save
        Dim objRMAPIHelper As New RentManagerAPIHelper
        Dim resultsFromApiModel As RMAPIResponse

        Dim strPayment As String
        Dim restEndpoint As String
        'Insert Serialize Options: .NET class is a Datetime (gets serialized)Attribute
        Dim serializeOptions As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        }

        'Serialize this Payment into a JSON string.
        strPayment = JsonConvert.SerializeObject(Me, serializeOptions)
        ' FieldsToSave is added to the URL as given, without encoding. Callers pass a
        ' comma-separated field list.
        restEndpoint = "/Payments?fields=" & FieldsToSave

        'Call REST API EDIT End Point...
        resultsFromApiModel = objRMAPIHelper.PostRentManagerData(RestURL, APIToken, restEndpoint, strPayment)

        'Convert Response Object to the PFDataResponse Object.
        returnedPayment.ProcessRMAPIError(resultsFromApiModel, False)

        ' ReturnCode and ErrorMessage come from ProcessRMAPIError. ValueList is not filled.
        Return returnedPayment

    End Function


    'MAKE PAYMENT ENDPOINT
    Public Function MakePayment(RestURL As String, APIToken As String, Payments As List(Of Payment)) As PFDataResponse

        Dim objRMAPIHelper As New RentManagerAPIHelper
        Dim returnedPayment As New PFDataResponse

        Dim strURI As String = "/Payments/MakePayments"
        Dim strPA As String
        Dim resultsFromApiModel As RMAPIResponse

        'Insert Serialize Options: .NET class is a Datetime (gets serialized)Attribute
        Dim serializeOptions As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        }
        ' Unspecified time-zone handling makes Json.NET write DateTime values without converting
        ' them or adding an offset, so transaction dates stay as entered.
        strPA = JsonConvert.SerializeObject(Payments, serializeOptions)

        'Call REST API Now
        resultsFromApiModel = objRMAPIHelper.PostRentManagerData(RestURL, APIToken, strURI, strPA)

        'Convert Response Object to the PFDataResponse Object.
        returnedPayment.ProcessRMAPIError(resultsFromApiModel, False)

        Return returnedPayment

    End Function

    ''' <summary>
    ''' Returns one PFDataResponse per payment that got past the account check. Each is either the
    ''' email send result or the error that stopped that payment. One payment's failure moves on to
    ''' the next payment instead of ending the run. Only when the payment search itself fails, or
    ''' returns nothing, is a single-item list returned.
    ''' </summary>
    Public Function EmailPaymentSummary(RestURL As String, APIToken As String, BridgeParms As DbBridgeConnectionParams, Parms As EmailPaymentSummaryParms) As List(Of PFDataResponse)

        ' IncludeAllocationInfo is required because the charge IDs for each payment come from its
        ' allocations. Account info is not requested.
        Dim Payments = (New Payment).GetPayments(RestURL, APIToken, New PaymentFilterParameters With {.PaymentIDs = Parms.PaymentIDs, .FromDate = Parms.StartDate, .ToDate = Parms.EndDate, .AccountType = Parms.AccountType, .IncludeAllocationInfo = True})

        ' A failed search is passed straight back as the only list item, so the caller sees the
        ' original error code.
        If Payments.ValueList Is Nothing OrElse Payments.ReturnCode <> 0 Then
            Return New List(Of PFDataResponse) From {Payments}
        End If

        If Payments.ValueList.Count = 0 Then
            ' -1001 is used here for an empty result, the same code GetPayments uses for a bad
            ' account type.
            Return New List(Of PFDataResponse) From {New PFDataResponse With {.ReturnCode = -1001, .ErrorMessage = "No Payments were returned from GetPayments."}}
        End If

        Dim ListOfPaymentsPosted As New List(Of PFDataResponse)

        For Each CurrentPayment In Payments.ValueList

            ' Only payments whose AccountID is one of the four values tested here go on. Every
            ' other payment is skipped without adding anything to the result list.
            If Not CurrentPayment.AccountID = 9240 And Not CurrentPayment.AccountID = 9517 And Not CurrentPayment.AccountID = 8670 And Not CurrentPayment.AccountID = 9755 Then
                Continue For
            End If

            ' These three totals reset for each payment. TempChargeAmountPosted sums original
            ' invoice and charge amounts, TempInvoiceChargeAmount sums the amounts this payment
            ' paid, and TempInvoiceAmount holds the current row's paid amount.
            Dim TempChargeAmountPosted As Decimal = 0
            Dim TempInvoiceAmount As Decimal = 0
            Dim TempInvoiceChargeAmount As Decimal = 0

            Dim VarToEmails As String
            Dim FirstNamesList As String
            Dim ChargeIDs As List(Of Integer)
            Dim ListOfCharges As PFDataResponse(Of Charge)
            Dim pInvoice As Invoice
            Dim CDs As PFDataResponse(Of Invoice)
            Dim BodyText As String
            Dim sbInvoiceChargeComment As String
            Dim ListOfNonInvoicedChargeIDs As List(Of Integer)
            Dim Attachments As List(Of Attachment)
            Dim TempPath As String
            Dim pSendMailInvoiceDetail As SendMailInvoiceDetail
            Dim SendMailIDs As List(Of Guid)
            Dim LinkJSONtoSendMails As List(Of Charge.MailingCharges)
            Dim NonMailingChargesDetails As List(Of Charge.MailingCharges)
            Dim EmailResponse As PFDataResponse

#Region "Create Any Recipients"

            ' Recipients come either from the caller for all payments, or from the account's
            ' contacts for each payment.
            If String.IsNullOrEmpty(Parms.ToRecipients) Then

                Dim pContact As New Contact
                ' Contacts are fetched with their user-defined values, because the permission
                ' check reads one of them.
                Dim Contacts As PFDataResponse(Of Contact) = pContact.GetContacts(RestURL, APIToken, New Contact.GetContactsFilterParms With {.IncludeUserDefinedValues = True, .ParentIDs = New List(Of Integer) From {CurrentPayment.AccountID}})

                ' The contacts error is recorded and this payment is skipped. Processing goes on
                ' with the next payment.
                If Contacts.ReturnCode <> 0 Then
                    'Error on getting the contacts for the account, skipping this account.
                    ListOfPaymentsPosted.Add(Contacts)
                    Continue For
                End If

                ' -1002 marks an account with no contacts at all. -1003 below marks contacts that
                ' exist but none qualify.
                If Contacts.ValueList Is Nothing OrElse Contacts.ValueList.Count <= 0 Then
                    ListOfPaymentsPosted.Add(New PFDataResponse With {.ReturnCode = -1002, .ErrorMessage = "No contacts for AccountID=" & CurrentPayment.AccountID.ToString})
                    Continue For
                End If

                'Only contacts with an email address AND with permissions to Receive Payment Summary are listed in the TO field.
                VarToEmails = String.Join(";", Contacts.ValueList.SelectMany(Function(udf) udf.UserDefinedValues,
                                                                                 Function(EachContact, contactudf) New With {Key .Contact = EachContact, Key .UDF = contactudf}).Where(Function(w) w.UDF.UserDefinedFieldID = Parms.ContactPermissionsUDFID AndAlso w.UDF.Value IsNot Nothing AndAlso w.UDF.Value.Contains("Receives Payment Summary") AndAlso Not String.IsNullOrEmpty(w.Contact.Email)).Select(Function(s) s.Contact.Email).ToArray)

                'Force a delimeter of a comma within the names text.
                FirstNamesList = String.Join(", ", Contacts.ValueList.SelectMany(Function(udf) udf.UserDefinedValues,
                                                                                 Function(EachContact, contactudf) New With {Key .Contact = EachContact, Key .UDF = contactudf}).Where(Function(w) w.UDF.UserDefinedFieldID = Parms.ContactPermissionsUDFID AndAlso w.UDF.Value IsNot Nothing AndAlso w.UDF.Value.Contains("Receives Payment Summary") AndAlso Not String.IsNullOrEmpty(w.Contact.Email)).Select(Function(s) s.Contact.FirstName).ToArray)

                ' A contact qualifies when the user-defined value whose ID equals
                ' ContactPermissionsUDFID contains "Receives Payment Summary" and the contact has
                ' an email. Emails are joined with ";" and first names with ", ". A contact with
                ' two matching values appears twice.
                If String.IsNullOrEmpty(VarToEmails) Then
                    ListOfPaymentsPosted.Add(New PFDataResponse With {.ReturnCode = -1003, .ErrorMessage = "There are no contact with email addresses AND with 'Receives Payment Summary' permissions for AccountID=" & CurrentPayment.AccountID.ToString})
                    Continue For
                End If

            Else

                VarToEmails = Parms.ToRecipients
                ' No first names means the String.Format greeting below drops both the names and
                ' the line break after them.
                FirstNamesList = String.Empty

            End If

#End Region

            'Use the Charges allocated to this Payment to get the Charges and the Invoices they are in.
            ChargeIDs = CurrentPayment.Allocations.Select(Function(x) x.ChargeID).ToList

            Dim pCharge As New Charge
            ' Charge details including charge type are fetched so invoice rows can fall back to a
            ' charge's comment or type description.
            ListOfCharges = pCharge.GetCharges(RestURL, APIToken, New Charge.ChargeFilterParameters With {.ChargeIDs = ChargeIDs,
                                                                                                            .IncludeChargeTypeInfo = True,
                                                                                                            .AccountType = RentManagerAPIHelper.EntityType.EntityTypeTenant})

            pInvoice = New Invoice
            ' Invoices are found by the charge IDs in their details. InvoiceDetailsForPayment then
            ' flattens every invoice into (invoice, detail) pairs and inner-joins on
            ' TransactionID, so it keeps only details for this payment's charges, each tagged with
            ' its invoice ID, date and total.
            CDs = pInvoice.GetInvoices(RestURL, APIToken, New Invoice.InvoiceFilterParameters With {.AccountType = RentManagerAPIHelper.EntityType.EntityTypeTenant,
                                               .InvoiceDetailTransactionIDs = ChargeIDs,
                                               .IncludeInvoiceDetails = True}) 'Has to be InvoiceDetails with an "s" to capture all

            'Invoice Details of the Invoices that hold a Charge of this Payment.
            Dim InvoiceDetailsForPayment = CDs.ValueListOrEmpty.SelectMany(Function(id) id.InvoiceDetails,
                                                                           Function(inv, invdtl) New InvoiceDetail.InvoiceWithDetailsFlattenedModel With {.Invoice = inv, .InvoiceDetail = invdtl}).Join(ChargeIDs,
                                                                           Function(id) id.InvoiceDetail.TransactionID,
                                                                           Function(ch) ch,
                                                                           Function(id, ch) New With {Key .id = id.InvoiceDetail, Key .InvoiceID = id.Invoice.InvoiceID, Key .InvoiceDate = id.Invoice.InvoiceDate, Key .TotalAmount = id.Invoice.TotalAmount}).ToList

#Region "Build Email Body"
            'Create the Email Body of the email to the Tenants
            BodyText = String.Format(vbCrLf &
                "                {0}{1}" & vbCrLf &
                "                On {2} we debited your account <strong>$" & vbCrLf &
                "                {3:N2}</strong> for the following invoices and charges. We have also attached" & vbCrLf &
                "                a PDF copy of all the invoices and a spreadsheet with the breakdown of all the charges.<br><br>" & vbCrLf &
                "                <table border='1' cellpadding='5' cellspacing='1'>" & vbCrLf &
                "                <tr style='background-color: #D3D3D3;'>" & vbCrLf &
                "                <th>Date</th>" & vbCrLf &
                "                <th>Invoice #</th>" & vbCrLf &
                "                <th>Comment</th>" & vbCrLf &
                "                <th>Orig Amount</th>" & vbCrLf &
                "                <th>Paid Amount</th>" & vbCrLf &
                "                </tr>", FirstNamesList, If(FirstNamesList.Length > 0, ",<br><br>", String.Empty), CurrentPayment.TransactionDate.ToString("D"), CurrentPayment.Amount)

            ' Body header placeholders: {0} first names, {1} a comma and breaks only when names
            ' exist, {2} the transaction date as a long date in the current culture, {3:N2} the
            ' payment amount. Invoice rows are then added sorted by date, then ID, so the table
            ' order is stable.
            Dim ListOfInvoices As List(Of Invoice) = CDs.ValueListOrEmpty.OrderBy(Function(x) x.InvoiceDate).ThenBy(Function(y) y.InvoiceID).ToList

            sbInvoiceChargeComment = String.Empty

            'One line for each Invoice paid by this Payment.
            For Each EachInvoice In ListOfInvoices

                ' An invoice with no comment and exactly one detail borrows text from that
                ' detail's charge: its comment, else its charge type description. Otherwise the
                ' invoice comment is used, even if empty.
                If String.IsNullOrEmpty(EachInvoice.Comment) And EachInvoice.InvoiceDetails.Count = 1 Then
                    Dim InvoiceCharge As Charge = ListOfCharges.ValueListOrEmpty.Where(Function(x) x.ChargeID = EachInvoice.InvoiceDetails.First.TransactionID).First
                    sbInvoiceChargeComment = If(Not String.IsNullOrEmpty(InvoiceCharge.Comment), InvoiceCharge.Comment, If(Not String.IsNullOrEmpty(InvoiceCharge.ChargeType.Description), InvoiceCharge.ChargeType.Description, String.Empty))
                Else
                    sbInvoiceChargeComment = EachInvoice.Comment
                End If

                ' The original-amount column uses the full invoice total, even when this payment
                ' paid only part of it.
                TempChargeAmountPosted += EachInvoice.TotalAmount 'Accumulate final totals of original amounts
                ' Paid amount is the sum of this invoice's details that belong to this payment's
                ' charges. For example, a 100.00 invoice with matching details of 60.00 and 15.00
                ' shows 100.00 original and 75.00 paid.
                TempInvoiceAmount = InvoiceDetailsForPayment.Where(Function(w) w.InvoiceID = EachInvoice.InvoiceID).Sum(Function(x) x.id.TotalPrice)
                TempInvoiceChargeAmount += TempInvoiceAmount 'Powers final total Paid Amount

                ' Invoice date uses M/d/yyyy and amounts use N2, so each row is formatted the same
                ' way in every email.
                BodyText &= "<tr><td>" & EachInvoice.InvoiceDate.ToString("M/d/yyyy") _
                            & "</td><td>" & EachInvoice.InvoiceID _
                            & "</td><td>" & sbInvoiceChargeComment _
                            & "</td><td align='right'>" & EachInvoice.TotalAmount.ToString("N2") _
                            & "</td><td align='right'>" & TempInvoiceAmount.ToString("N2") _
                            & "</td></tr>"

            Next

            'Charges of this Payment that are not in any Invoice.
            ListOfNonInvoicedChargeIDs = ChargeIDs.Where(Function(chgID) Not ListOfInvoices.SelectMany(Function(id) id.InvoiceDetails,
                                                                                                       Function(inv, invdtl) New InvoiceDetail.InvoiceWithDetailsFlattenedModel With {.Invoice = inv, .InvoiceDetail = invdtl}).Select(Function(s) s.InvoiceDetail.TransactionID).Any(Function(b) b = chgID)).ToList

            ' ListOfNonInvoicedChargeIDs holds allocated charge IDs that match no detail's
            ' TransactionID in any fetched invoice. Those charges get their own rows with a blank
            ' invoice number.
            If ListOfNonInvoicedChargeIDs.Count > 0 Then

                ' The charges are fetched again with allocations, because the paid amount for a
                ' charge outside any invoice comes from its allocation to this payment.
                Dim NonInvoicedCharges As PFDataResponse(Of Charge) = (New Charge).GetCharges(RestURL, APIToken, New Charge.ChargeFilterParameters With {.ChargeIDs = ListOfNonInvoicedChargeIDs,
                                           .IncludeChargeTypeInfo = True,
                                           .IncludeAllocations = True,
                                           .AccountType = RentManagerAPIHelper.EntityType.EntityTypeTenant})

                For Each EachCharge In NonInvoicedCharges.ValueListOrEmpty

                    TempChargeAmountPosted += EachCharge.Amount 'Accumulate final totals of original amounts
                    ' Of the allocations on this charge, the first one whose PaymentID is the
                    ' current payment supplies the paid amount.
                    TempInvoiceAmount = EachCharge.Allocations.Where(Function(x) x.PaymentID = CurrentPayment.PaymentID).First.Amount
                    TempInvoiceChargeAmount += TempInvoiceAmount 'Powers final total Paid Amount

                    BodyText &= "<tr><td>" & EachCharge.TransactionDate.ToString("M/d/yyyy") _
                                & "</td><td> </td><td>" & EachCharge.ChargeType.Description _
                                & "</td><td align='right'>" & EachCharge.Amount.ToString("N2") _
                                & "</td><td align='right'>" & TempInvoiceAmount.ToString("N2") _
                                & "</td></tr>"

                Next

            End If

            ' The totals row sums both invoice rows and non-invoiced charge rows, so its two
            ' figures cover every row above it.
            BodyText &= "<tr style='background-color: #D3D3D3;'><td> </td><td> </td><td>TOTALS</td><td align='right'>" & TempChargeAmountPosted.ToString("N2") _
                        & "</td><td align='right'>" & TempInvoiceChargeAmount.ToString("N2") _
                        & "</td></tr>"

#End Region

            Attachments = New List(Of Attachment)

            ' Attachment files are written under the user's roaming application-data folder. The
            ' trailing backslash lets file names be appended directly.
            TempPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\"

            ' CreateDirectory is skipped when the folder exists. It would also succeed if the
            ' folder appeared between the check and the call.
            If Not Directory.Exists(TempPath) Then
                Directory.CreateDirectory(TempPath)
            End If

            'Attach a PDF copy of the Invoices.
            If ListOfInvoices.Count > 0 Then

                ' The PDF is requested only when at least one invoice exists. A failed report
                ' request leaves out the PDF but still sends the email.
                Dim taskLink As PFDataResponse = pInvoice.GetReports(RestURL, APIToken, ListOfInvoices)
                If taskLink.ReturnCode = 0 Then
                    ' Quote characters are removed from the returned link, whose text comes back
                    ' wrapped in JSON quotes.
                    Dim CDLink As String = Replace(taskLink.ReturnDataAsString, """", "")
                    Dim CDFileName As String = "Alvinex Invoices Paid On " & CurrentPayment.TransactionDate.ToString("yyyy-MM-dd") & ".pdf"
                    Dim CDSuccess As String = TempPath & CDFileName

                    ' The PDF attachment carries the download link and a local target path named
                    ' by the payment's transaction date, not file contents.
                    Attachments.Add(New Attachment() With {.DownloadURL = CDLink, .Path = CDSuccess, .MetaTag = CDFileName})
                End If
            End If

            'Get the SendMail Invoice Details of the Invoices.
            pSendMailInvoiceDetail = New SendMailInvoiceDetail
            Dim SMInvoiceDetailFiltersParm As New SendMailInvoiceDetail.GetSendMailInvoiceDetailFilterParms
            ' Send-mail detail rows are read from the bridge database for the listed invoices,
            ' limited to one send-mail transaction type.
            SMInvoiceDetailFiltersParm.InvoiceIDs = ListOfInvoices.Select(Function(x) x.InvoiceID).ToList
            SMInvoiceDetailFiltersParm.SendMailTransactionType = SendMailTransaction.SendMailTransactionType.RentManagerInvoiceAlvinexClient
            Dim SMInvoiceDetails As DataTable = pSendMailInvoiceDetail.GetSendMailInvoiceDetails(BridgeParms, SMInvoiceDetailFiltersParm)

            ' Several detail rows can share one send-mail ID, so IDs are made distinct before the
            ' send-mail records are loaded.
            SendMailIDs = SMInvoiceDetails.AsEnumerable.Select(Function(x) x.Field(Of Guid)("ID")).Distinct.ToList

            ' Only records with both a Request and a Response text are kept. Each pair is
            ' deserialized from JSON into request and response models.
            Dim ListOfSendMailRequestsAndReponses = (New SendMail).GetSendMails(BridgeParms, New SendMail.GetSendMailFilterParms With {.SendMailIDs = SendMailIDs}).AsEnumerable.Where(Function(drSendMail) drSendMail IsNot Nothing And Not String.IsNullOrEmpty(drSendMail.Field(Of String)("Request")) And Not String.IsNullOrEmpty(drSendMail.Field(Of String)("Response"))).Select(Function(drSendMail) New SendMail.SendMailRequestAndResponse With {
                .Request = JsonConvert.DeserializeObject(Of SendMail.SendMailRequestModel)(CStr(drSendMail("Request"))),
                .Response = JsonConvert.DeserializeObject(Of SendMail.SendMailResponseModel)(CStr(drSendMail("Response")))}).ToList()

            ' Each response can list several recipients. They are flattened, and only entries
            ' marked successful with a MailResponse are kept, carrying the requesting user's email
            ' along.
            Dim ListOfSendMailAndResponse = ListOfSendMailRequestsAndReponses.SelectMany(Function(v) v.Response.Value, Function(requestandresponse, responsevalue) New With {Key .RequestUserEmail = requestandresponse.Request.requestUserEmail, Key .IsSuccess = responsevalue.IsSuccess, Key .MailResponse = responsevalue.MailResponse, Key .Recipient = responsevalue.Recipient}).Where(Function(w) w.MailResponse IsNot Nothing And w.IsSuccess).ToList

            ' Successful mail entries are matched to detail rows by job ID. LinkJSONtoSendMails
            ' then joins those to this payment's invoice details by InvoiceDetailID, giving one
            ' CSV row per mailing per paid detail with recipient address fields.
            Dim JsonCombinedWithSendMailTable = From JSONMailing In ListOfSendMailAndResponse
                                                Join SMMailing In SMInvoiceDetails.AsEnumerable
                                                On JSONMailing.MailResponse.JobID Equals SMMailing.Field(Of Integer)("C2MJobID")

            'Mailing Charges
            LinkJSONtoSendMails = (From SMMailing In JsonCombinedWithSendMailTable
                                   Join RMInvoiceDetail In InvoiceDetailsForPayment On SMMailing.SMMailing.Field(Of Integer)("InvoiceDetailID") Equals RMInvoiceDetail.id.InvoiceDetailID
                                   Select New Charge.MailingCharges With {.MailingID = SMMailing.SMMailing.Field(Of Integer)("C2MJobID"),
                                                                          .InvoiceID = RMInvoiceDetail.InvoiceID,
                                                                          .InvoiceDate = RMInvoiceDetail.InvoiceDate,
                                                                          .InvoiceTotalAmount = RMInvoiceDetail.TotalAmount,
                                                                          .InvoiceDetailAmount = RMInvoiceDetail.id.TotalPrice,
                                                                          .SenderEmail = SMMailing.JSONMailing.RequestUserEmail,
                                                                          .CostCode = SMMailing.JSONMailing.Recipient.CostCode,
                                                                          .Property = SMMailing.JSONMailing.Recipient.Property,
                                                                          .Unit = SMMailing.JSONMailing.Recipient.Unit,
                                                                          .FirstName = SMMailing.JSONMailing.Recipient.FirstName,
                                                                          .LastName = SMMailing.JSONMailing.Recipient.LastName,
                                                                          .Street = SMMailing.JSONMailing.Recipient.Street,
                                                                          .City = SMMailing.JSONMailing.Recipient.City,
                                                                          .State = SMMailing.JSONMailing.Recipient.State,
                                                                          .Zip = SMMailing.JSONMailing.Recipient.Zip,
                                                                          .Comment = RMInvoiceDetail.id.Comment
                                                                          }).ToList()

            'Start Code to handle Non Mailing Charges
            Dim ListOfNonMailingCharges As List(Of Charge) = ListOfCharges.ValueListOrEmpty.Where(Function(chg) Not (From RMInvoiceDetail In InvoiceDetailsForPayment
                                                                                                                  Join SMMailing In SMInvoiceDetails.AsEnumerable
                                                                                                                  On RMInvoiceDetail.id.InvoiceDetailID Equals SMMailing.Field(Of Integer)("InvoiceDetailID")).Any(Function(invdetail) invdetail.RMInvoiceDetail.id.TransactionID = chg.ChargeID)).ToList

            ' A charge counts as non-mailing when none of this payment's invoice details for it
            ' has a send-mail row. The left group join gives one row per matching invoice detail,
            ' or one row with fallbacks when there is none: InvoiceID -1, the charge date, and
            ' AmountAllocated for both amounts.
            NonMailingChargesDetails = (From NonMailingCharge In ListOfNonMailingCharges
                                        Group Join InvList In InvoiceDetailsForPayment On NonMailingCharge.ChargeID Equals InvList.id.TransactionID Into NonInvoiceGroup = Group
                                        From InvList In NonInvoiceGroup.DefaultIfEmpty
                                        Select New Charge.MailingCharges With {.MailingID = -1, 'We are setting this to -1 as a quick way to know when we are working with a Charge vs some other Transaction Type.
                                        .InvoiceID = If(InvList IsNot Nothing, InvList.InvoiceID, -1), 'These should always have an invoice.  Adding default vales in case we need them.
                                        .InvoiceDate = If(InvList IsNot Nothing, InvList.InvoiceDate, NonMailingCharge.TransactionDate), 'Add the date the invoice was cut if it's available.  If the charge was not in an invoice, we use the charge date
                                        .InvoiceTotalAmount = If(InvList IsNot Nothing, InvList.TotalAmount, NonMailingCharge.AmountAllocated), 'These should always have an invoice.  Adding default vales in case we need them.
                                        .InvoiceDetailAmount = If(InvList IsNot Nothing, InvList.id.TotalPrice, NonMailingCharge.AmountAllocated), 'These should always have an invoice.  Adding default vales in case we need them.
                                        .SenderEmail = String.Empty,
                                        .CostCode = String.Empty,
                                        .Property = String.Empty,
                                        .Unit = String.Empty,
                                        .FirstName = String.Empty,
                                        .LastName = String.Empty,
                                        .Street = String.Empty,
                                        .City = String.Empty,
                                        .State = String.Empty,
                                        .Zip = String.Empty,
                                        .Comment = If(Not String.IsNullOrEmpty(NonMailingCharge.Comment), NonMailingCharge.Comment, If(Not String.IsNullOrEmpty(NonMailingCharge.ChargeType.Description), NonMailingCharge.ChargeType.Description, String.Empty))
                                        }).ToList()
            'End Code to handle Non Mailing Charges

            LinkJSONtoSendMails.AddRange(NonMailingChargesDetails)

            'Attach a CSV file with the details of all the charges.
            If LinkJSONtoSendMails.Count > 0 Then
                ' CSV text is built in memory and written in one call, so the file is either fully
                ' written or not written.
                Dim filewriting As New System.Text.StringBuilder

                ' Columns come from reflection over MailingCharges, so adding a property there
                ' adds a CSV column. Header and rows use the same array, so they stay in the same
                ' order.
                Dim MailingPropertyNames As System.Reflection.PropertyInfo() = GetType(Charge.MailingCharges).GetProperties()

                Dim MailingPropertyNamesString As String = String.Join(",", MailingPropertyNames.Select(Function(prop) prop.Name))
                filewriting.AppendLine(MailingPropertyNamesString)

                For Each Mailing As Charge.MailingCharges In LinkJSONtoSendMails
                    Dim MailingPropertyValueString As String = String.Join(",", MailingPropertyNames.Select(Function(prop)
                                                                                                                 Dim PropertyValue As String = prop.GetValue(Mailing, Nothing)?.ToString()
                                                                                                                 If PropertyValue IsNot Nothing Then
                                                                                                                     ' Commas and line breaks become spaces so a value
                                                                                                                     ' cannot split a column or a record. Nothing stays
                                                                                                                     ' Nothing, which String.Join writes as an empty
                                                                                                                     ' field.
                                                                                                                     PropertyValue = PropertyValue.Replace(",", " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbCrLf, " ")
                                                                                                                 End If
                                                                                                                 Return PropertyValue
                                                                                                             End Function))
                    filewriting.AppendLine(MailingPropertyValueString)
                Next

                Dim FileStreamWriterName As String = String.Format("Invoice and Charge Details Paid on {0}.csv", CurrentPayment.TransactionDate.ToString("yyyy-MM-dd"))
                ' WriteAllText replaces any existing file, so two payments with the same
                ' transaction date in one run write to the same path.
                IO.File.WriteAllText(TempPath & FileStreamWriterName, filewriting.ToString)
                Attachments.Add(New Attachment() With {.Path = TempPath & FileStreamWriterName, .MetaTag = FileStreamWriterName})

            End If

            ' The table is closed only here, after all rows, so the HTML stays well formed.
            BodyText &= "</table><br></br>Please let us know if you have any questions.  Thank you for your business!<br></br>"

            ' One HTML email per payment goes out from a fixed sender, with To from the recipient
            ' step and CC and BCC from the parameters.
            Dim EpayEmail As New Emails
            With EpayEmail
                .FromAddress = "accountsreceivable@alvinex.example"
                .FromName = "Alvinex"
                .DisplayName = "Alvinex"
                .IsHTML = True
                .Subject = "Your Payment to Alvinex"
                .ToAddresses = VarToEmails
                .CC = Parms.CcRecipients
                .BCC = Parms.BccRecipients
                .EmailSentFolder = 1
                ' The Emails object's Signature is appended after the closing text. It is read
                ' inside the With block before sending.
                .BodyText = BodyText & .Signature
                ' Both attachments go with the call. An empty attachment list still sends the
                ' email.
                EmailResponse = .SendEmailWithAttachments(RestURL, APIToken, Attachments)
                ListOfPaymentsPosted.Add(EmailResponse)
            End With

        Next

        ' Entries appear in payment order. Payments skipped by the account check have no entry.
        Return ListOfPaymentsPosted

    End Function

End Class
