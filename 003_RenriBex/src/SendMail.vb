' Reads, summarizes and updates stored mail-send batches, and defines the JSON-mapped request and
' response shapes kept with each batch. Each data operation has two public overloads, one taking a
' connection string and one taking bridge parameters, and each passes Nothing for the other
' argument to a private version that builds SQL text and hands both to DataProvider. GetSendMails
' feeds EmailSendMailBillingSummary, which deserializes each batch's stored Request and Response
' JSON into SendMailRequestModel and SendMailResponseModel to build an HTML billing email.
' ResetSendMail, TerminateSendMail and SetSendMailComplete only rewrite CompletedOn, Spooling or
' Response on one SendMail row.
Imports System.Text
Imports Newtonsoft.Json

Public Class SendMail
    ''' <summary>
    ''' Appended to the SendMail, SendMailTransaction and SendMailTransactionInvoice names in
    ''' GetSendMailsMissingAlvinexInvoice only. Client and Company are never suffixed.
    ''' </summary>
    Public Const BackupTableSuffix As String = ""

    ''' <summary>
    ''' All is only a filter value meaning no IsSuccess condition; Success and Failure are turned
    ''' into the bit value 1 or 0 by Convert.ToInt32 when GetSendMails builds its WHERE clause.
    ''' </summary>
    Public Enum SendMailResult
        All = -1
        Success = 1
        Failure = 0
    End Enum

#Region "Classes"
    ''' <summary>
    ''' Each default below is a sentinel that GetSendMails checks to leave its condition out, so a
    ''' new instance with nothing set selects every SendMail row.
    ''' </summary>
    Public Class GetSendMailFilterParms
        ''' <summary>
        ''' Used only when it holds at least one ID; Nothing and an empty list both skip the ID
        ''' filter.
        ''' </summary>
        Public Property SendMailIDs As List(Of Guid)
        Public Property ClientID As Integer = -1
        Public Property ApplicationID As Integer = -1
        ''' <summary>
        ''' The start date is compared inclusively and the end date is moved forward one day and
        ''' compared exclusively, so both whole days are covered.
        ''' </summary>
        Public Property CreatedOnStartDate As Date = Date.MinValue
        Public Property CreatedOnEndDate As Date = Date.MaxValue
        ''' <summary>
        ''' Hours added to the stored CreatedOn before the date comparisons; for example -5 compares
        ''' CreatedOn five hours earlier against the requested day boundaries.
        ''' </summary>
        Public Property TimeZoneOffset As Integer = 0
        Public Property Result As SendMailResult = SendMailResult.All
    End Class

    ''' <summary>
    ''' Input to EmailSendMailBillingSummary; the three recipient strings are passed unchanged to
    ''' the Emails object.
    ''' </summary>
    Public Class EmailSendMailBillingSummaryParms
        Public Property SendMailIDs As List(Of Guid)
        Public Property ClientID As Integer
        Public Property StartDate As Date = Date.MinValue
        ''' <summary>
        ''' Left at Date.MinValue it is earlier than any real StartDate, so the summary covers the
        ''' StartDate day alone.
        ''' </summary>
        Public Property EndDate As Date = Date.MinValue
        Public Property ToRecipients As String
        Public Property CcRecipients As String
        Public Property BccRecipients As String
    End Class

    ''' <summary>
    ''' Shape of the JSON kept in the SendMail Response column; Value holds one entry per recipient,
    ''' and the billing summary reads only the entries whose IsSuccess is true.
    ''' </summary>
    Public Class SendMailResponseModel
        Public Property Value As List(Of SendMailResponseValueModel)
        Public Property IsSuccess As Boolean
        Public Property Message As String

        ''' <summary>
        ''' Only the set Bill and Invoice properties of an entry produce rows in the billing table;
        ''' an entry can appear in more than one of its three row kinds.
        ''' </summary>
        Public Class SendMailResponseValueModel
            Public Property IsSuccess As Boolean
            Public Property APIResponse As String
            Public Property ItemMessage As String
            Public Property ConclusionMessage As String
            Public Property MailResponse As Mail.MailResponse
            Public Property Recipient As MailRecipient
            Public Property OwnerInvoice As Invoice
            Public Property OwnerBill As Bill
            Public Property AlvinexInvoice As Invoice
            Public Property AlvinexBill As Bill
        End Class
    End Class

    ''' <summary>
    ''' One addressee of a mailing, serialized with the request; Street can be stored directly or
    ''' built from the three street lines.
    ''' </summary>
    Public Class MailRecipient
        Public Property OwnerID As Integer
        Public Property Owner As String
        Public Property PropertyID As Integer
        Public Property [Property] As String
        Public Property UnitID As Integer
        Public Property Unit As String
        Private streetValue As String
        ''' <summary>
        ''' When no Street value was set, the getter joins Street1 to Street3 with a space before
        ''' each non-empty later line; Street1 "A", Street2 empty and Street3 "C" give "A C". A
        ''' non-empty set value always wins.
        ''' </summary>
        Public Property Street As String
            Get
                Dim ReturnValue As String = If(String.IsNullOrEmpty(streetValue),
                    Me.Street1 & If(String.IsNullOrEmpty(Me.Street2), "", " ") &
                    Me.Street2 & If(String.IsNullOrEmpty(Me.Street3), "", " ") & Me.Street3,
                    streetValue)
                Return ReturnValue
            End Get
            Set(value As String)
                streetValue = value
            End Set
        End Property
        ''' <summary>
        ''' With Json.NET these three lines are left out of serialized output when null, while
        ''' Street is always written because it has a getter.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Street1 As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Street2 As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Street3 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property RecipientID As String
        Public Property ExternalRecipientID As String
        Public Property CostCode As String
    End Class

    ''' <summary>
    ''' Shape of the JSON kept in the SendMail Request column; the billing summary reads only
    ''' letterTemplateText from it.
    ''' </summary>
    Public Class SendMailRequestModel
        Public Property recipients As List(Of MailRecipient)
        Public Property letterOption As String
        Public Property letterTemplate As Integer
        Public Property letterTemplateText As String
        Public Property letterParts As List(Of LetterPart)
        Public Property chargeOwner As Boolean
        Public Property chargeOwnerIsAutomatic As Boolean
        Public Property chargeOwnerMethod As String
        Public Property chargeOwnerAmount As Decimal
        Public Property chargeOwnerCostAmountMarkup As Decimal
        Public Property chargeOwnerCostPercentMarkup As Decimal
        Public Property chargeResident As Boolean
        Public Property chargeResidentAmount As Decimal
        Public Property attachAffidavit As Boolean
        Public Property attachLetter As Boolean
        Public Property documentClass As Integer
        Public Property documentClassText As String
        Public Property layout As Integer
        Public Property layoutText As String
        Public Property productionTime As Integer
        Public Property productionTimeText As String
        Public Property envelope As Integer
        Public Property envelopeText As String
        Public Property color As Integer
        Public Property colorText As String
        Public Property paperType As Integer
        Public Property paperTypeText As String
        Public Property printOption As Integer
        Public Property printOptionText As String
        Public Property mailClass As Integer
        Public Property mailClassText As String
        Public Property paymentTypeName As String
        Public Property includeEnclosure As Boolean
        Public Property enclosure As Integer
        Public Property enclosureText As String
        Public Property includeConfirmationOfMailing As Boolean
        Public Property historyCategoryID As Integer
        Public Property requestUserEmail As String
    End Class

    ''' <summary>
    ''' One section of a letter; startDate and endDate are plain Date values, and no code here
    ''' checks that one is earlier than the other.
    ''' </summary>
    Public Class LetterPart
        Public Property type As String
        Public Property letterTemplate As Integer
        Public Property letterTemplateText As String
        Public Property fixedFieldFileID As String
        Public Property startDate As Date
        Public Property endDate As Date
        Public Property comment As String
        Public Property showUnpostedPerDayLateFeesToDay As Boolean
        Public Property showDailyInterestLoans As Boolean
        Public Property showMeterReadingsAndUsage As Boolean
        Public Property showCalculationDetailsMUPlus As Boolean
    End Class

    ''' <summary>
    ''' Pairs a recipient with a letter template name and an error text for a mailing that did not
    ''' go out.
    ''' </summary>
    Public Class FailedMailingsModel
        Public Property Recipient As MailRecipient
        Public Property LetterTemplate As String
        Public Property ErrorMessage As String
    End Class

    ''' <summary>
    ''' Holds a deserialized request together with its response so that both can be passed around as
    ''' one object.
    ''' </summary>
    Public Class SendMailRequestAndResponse
        Public Property Request As SendMailRequestModel
        Public Property Response As SendMailResponseModel
    End Class
#End Region

    ''' <summary>
    ''' Connection-string entry point; the private overload receives Nothing for the bridge
    ''' parameters.
    ''' </summary>
    Public Function GetSendMails(ByVal ConnectionString As String, ByVal FilterParms As GetSendMailFilterParms) As DataTable
        Return GetSendMails(ConnectionString, Nothing, FilterParms)
    End Function

    ''' <summary>
    ''' Bridge entry point; the private overload receives Nothing for the connection string.
    ''' </summary>
    Public Function GetSendMails(ByVal BridgeParams As DbBridgeConnectionParams, ByVal FilterParms As GetSendMailFilterParms) As DataTable
        Return GetSendMails(Nothing, BridgeParams, FilterParms)
    End Function

    ''' <summary>
    ''' Selects SendMail rows matching the filter together with user, client, company, application,
    ''' source and state data, plus revenue, in creation order.
    ''' </summary>
    Private Function GetSendMails(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal FilterParms As GetSendMailFilterParms) As DataTable
        Dim DataProvider As New RenriBex.DataProvider
        Dim SQLFilter As String
        ' Result Success becomes " And M.IsSuccess = 1" and Failure becomes "= 0"; All adds
        ' nothing.
        Dim SQLResult As String = If(FilterParms.Result = SendMailResult.All, String.Empty,
            " And M.IsSuccess = " & Convert.ToInt32(FilterParms.Result).ToString)
        ' The first statement stores the matching IDs in a table variable in CreatedOn order, so
        ' its identity Ordering keeps that order for the final select. Revenue starts at 0 and is
        ' then replaced by the sum of invoice TotalAmount over each send's transactions of type 3,
        ' so sends without such invoices keep 0. Inner joins drop any send that lacks a matching
        ' user, client, company, application, source or state row. Cost and Profit come back as
        ' constant 0.0, and MailingFailedCount comes back as NULL.
        SQLFilter = $"
            Declare @SendMailIDs Table (Ordering int identity primary key, SendMailID uniqueidentifier, Revenue Decimal(9, 2), index IX_SendMailIDs_SendMailID (SendMailID));

            Insert Into @SendMailIDs (SendMailID, Revenue)
            Select ID, 0
            from SendMail M
            Where 1 = 1" &
        If(FilterParms.SendMailIDs?.Count > 0, $" and M.ID in ('{String.Join("','", FilterParms.SendMailIDs.Select(Function(x) x.ToString).ToArray)}')", String.Empty) &
        If(FilterParms.ApplicationID <> -1, " And M.ApplicationID = " & FilterParms.ApplicationID.ToString & " ", String.Empty) &
        If(FilterParms.ClientID <> -1, " And M.ClientID = " & FilterParms.ClientID.ToString & " ", String.Empty) &
        SQLResult &
        If(FilterParms.CreatedOnStartDate <> CDate(Date.MinValue), " And DateAdd(hh, " & FilterParms.TimeZoneOffset & ", M.CreatedOn) >= '" & FilterParms.CreatedOnStartDate.ToString("yyyy-MM-dd") & "' ", String.Empty) &
        If(FilterParms.CreatedOnEndDate <> CDate(Date.MaxValue), " and DateAdd(hh, " & FilterParms.TimeZoneOffset & ", M.CreatedOn) < '" & DateAdd(DateInterval.Day, 1, FilterParms.CreatedOnEndDate).ToString("yyyy-MM-dd") & "' ", String.Empty) &
        $"Order By M.CreatedOn;

            Update SMs
            Set Revenue = R.Revenue
            From @SendMailIDs SMs
	            inner join (
		            Select T.SendMailID, sum(I.TotalAmount) as Revenue
		            From @SendMailIDs iSMs
			            inner join SendMailTransaction T on iSMs.SendMailID = T.SendMailID
			            inner Join SendMailTransactionInvoice I on T.ID = I.SendMailTransactionID
		            where T.SendMailTransactionTypeID = 3
		            Group By T.SendMailID
	            ) R on SMs.SendMailID = R.SendMailID;

            select CY.CompanyName, M.ApplicationID, CY.City, CY.StateID, S.StateCode,
	            CY.PostalCode, M.SendMailSourceID, M.IsSuccess, U.UserName, M.CreatedOn,
	            M.Spooling, M.CompletedOn, M.Request, M.Response, M.MailingCount,
	            M.MailingSuccessCount, NULL as MailingFailedCount, M.OtherIssueCount,
	            0.0 as Cost, 0.0 as Profit, A.Name as ApplicationName, MS.Name as SendMailSourceName,
	            M.ClientID, M.LocationID, M.ID as SendMailID, C.RentManagerRestURL,
	            SMs.Revenue
            from SendMail M
	            inner join @SendMailIDs SMs on M.ID = SMs.SendMailID
	            inner join security.AspNetUsers U on M.UserID = U.ID
	            inner join Client C on M.ClientID = C.ClientID
	            inner join Company CY On C.CompanyID = CY.CompanyID
	            inner join Application A on M.ApplicationID = A.ID
	            inner join SendMailSource MS on M.SendMailSourceID = MS.ID
	            inner join State S on CY.StateID = S.StateID
            --order by CreatedOn
            order by SMs.Ordering
            "

        ' DataProvider receives both connection arguments, one of which is Nothing, and decides
        ' how to connect.
        GetSendMails = DataProvider.GetDataTable(ConnectionString, BridgeParams, SQLFilter)
        ' MailingFailedCount is computed here rather than in SQL; for example MailingCount 10 and
        ' MailingSuccessCount 7 give 3.
        If GetSendMails Is Nothing = False Then
            For Each row As DataRow In GetSendMails.Rows
                row("MailingFailedCount") = row("MailingCount") - row("MailingSuccessCount")
            Next
        Else
            ' A Nothing result is replaced by an empty table with no columns, so callers can
            ' enumerate rows without a null check.
            GetSendMails = New DataTable
        End If
    End Function

    Public Function GetSendMailsMissingAlvinexInvoice(ByVal ConnectionString As String) As DataTable
        Return GetSendMailsMissingAlvinexInvoice(ConnectionString, Nothing)
    End Function

    Public Function GetSendMailsMissingAlvinexInvoice(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetSendMailsMissingAlvinexInvoice(Nothing, BridgeParams)
    End Function

    ''' <summary>
    ''' Lists work still needing an invoice: sends with at least one successful mailing that have no
    ''' type-3 transaction, and type-3 transactions that have no invoice row.
    ''' </summary>
    Private Function GetSendMailsMissingAlvinexInvoice(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim DataProvider As New RenriBex.DataProvider
        Dim SQLFilter As String

        ' In the first branch the transaction columns are NULL placeholders so that both UNION ALL
        ' branches line up column by column, and column names come from the first branch. "order
        ' by 9" sorts on the ninth column, SendMail CreatedOn, in both branches, so adding or
        ' moving an earlier column changes the sort.
        SQLFilter = $"
            select SM.ID as SendMailID, NULL as SendMailTransactionID, SM.UserID, SM.ClientID, CO.CompanyName, SM.LocationID, SM.ApplicationID, SM.SendMailSourceID, SM.CreatedOn, SM.CompletedOn, SM.Request, SM.Response, SM.IsSuccess, SM.MailingCount, SM.MailingSuccessCount, SM.OtherIssueCount,
	            NULL as SendMailTransactionTypeID, NULL As SendMailTransactionCreatedOn, NULL As IsCanceled, NULL As CanceledOn, NULL as CanceledByUserID
            From SendMail{BackupTableSuffix} SM
	            inner Join Client CL on SM.ClientID = CL.ClientID
                inner Join Company CO on CL.CompanyID = CO.CompanyID
            where Not exists(
                select 1
	            From SendMailTransaction{BackupTableSuffix} SMT
	            Where SMT.SendMailTransactionTypeID = 3
	            And SM.ID = SMT.SendMailID)
            And SM.MailingSuccessCount > 0 
            union all
            Select SM.ID As SendMailID, SMT.ID As SendMailTransactionID, SM.UserID, SM.ClientID, CO.CompanyName, SM.LocationID, SM.ApplicationID, SM.SendMailSourceID, SM.CreatedOn, SM.CompletedOn, SM.Request, SM.Response, SM.IsSuccess, SM.MailingCount, SM.MailingSuccessCount, SM.OtherIssueCount,
                SMT.SendMailTransactionTypeID, SMT.CreatedOn, SMT.IsCanceled, SMT.CanceledOn, SMT.CanceledByUserID
            From SendMail{BackupTableSuffix} SM
	            inner Join SendMailTransaction{BackupTableSuffix} SMT on SM.ID = SMT.SendMailID
                inner Join Client CL on SM.ClientID = CL.ClientID
                inner Join Company CO on CL.CompanyID = CO.CompanyID
            where SMT.SendMailTransactionTypeID = 3 
            And Not exists (
	            Select 1
                From SendMailTransactionInvoice{BackupTableSuffix} SMTI 
	            Where SMT.ID = SMTI.SendMailTransactionID)
            order by 9
            "

        GetSendMailsMissingAlvinexInvoice = DataProvider.GetDataTable(ConnectionString, BridgeParams, SQLFilter)
    End Function

    Public Function GetSendMailForRentManagerInvoiceID(ByVal ConnectionString As String, ByVal RentManagerInvoiceID As Integer, ClientID As Integer) As DataTable
        Return GetSendMailForRentManagerInvoiceID(ConnectionString, Nothing, RentManagerInvoiceID, ClientID)
    End Function

    Public Function GetSendMailForRentManagerInvoiceID(ByVal BridgeParams As DbBridgeConnectionParams, ByVal RentManagerInvoiceID As Integer, ClientID As Integer) As DataTable
        Return GetSendMailForRentManagerInvoiceID(Nothing, BridgeParams, RentManagerInvoiceID, ClientID)
    End Function

    ''' <summary>
    ''' Finds the send whose type-3 transaction carries the given InvoiceID, limited to one client;
    ''' more than one invoice row with that ID for the client returns several rows.
    ''' </summary>
    Private Function GetSendMailForRentManagerInvoiceID(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal RentManagerInvoiceID As Integer, ClientID As Integer) As DataTable
        Dim DataProvider As New RenriBex.DataProvider
        Dim SQLFilter As String

        ' Both integers are placed straight into the SQL text; SM.* returns every SendMail column
        ' plus the transaction type.
        SQLFilter = $"
            select SM.*, SMT.SendMailTransactionTypeID
            from SendMailTransactionInvoice SMTI 
            inner join SendMailTransaction SMT on SMT.ID = SMTI.SendMailTransactionID
            inner join SendMail SM on SM.ID = SMT.SendMailID
            where SMTI.InvoiceID = {RentManagerInvoiceID}
            and SM.ClientID = {ClientID}            
            and SMT.SendMailTransactionTypeID = 3
            "

        GetSendMailForRentManagerInvoiceID = DataProvider.GetDataTable(ConnectionString, BridgeParams, SQLFilter)
    End Function

    ''' <summary>
    ''' Builds and sends one HTML email covering a client's batches with successful mailings in the
    ''' date range, and returns the number of batches; when there are none it returns 0 and sends
    ''' nothing.
    ''' </summary>
    Public Function EmailSendMailBillingSummary(ByVal RestURL As String, ByVal APIToken As String, ByVal BridgeParms As DbBridgeConnectionParams, ByVal Parms As EmailSendMailBillingSummaryParms) As Integer
        Dim Body As New StringBuilder
        Dim EasternTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time")
        ' A range of zero or negative length, which includes the default EndDate of Date.MinValue,
        ' prints StartDate alone; otherwise "start - end" is printed.
        Dim DateRange As String = If((Parms.EndDate - Parms.StartDate).TotalDays <= 0, Parms.StartDate.ToString("M/d/yyyy"), $"{Parms.StartDate.ToString("M/d/yyyy")} - {Parms.EndDate.ToString("M/d/yyyy")}")
        Dim TotalAlvinexBill As Decimal = 0
        Dim TotalReimbursementBill As Decimal = 0

        Body.AppendLine($"<h2 align='center'>LanviVia Billing Summary for {DateRange}</h2>")
        ' EndDate is raised to StartDate when earlier, and batches with no successful mailing are
        ' skipped. The result is a deferred query, so each Count call walks the rows again.
        Dim MailBatches = GetSendMails(BridgeParms, New GetSendMailFilterParms With {.ClientID = Parms.ClientID, .CreatedOnStartDate = Parms.StartDate, .CreatedOnEndDate = If(Parms.EndDate < Parms.StartDate, Parms.StartDate, Parms.EndDate)}).AsEnumerable.Where(Function(x) x.Field(Of Integer)("MailingSuccessCount") > 0)
        If MailBatches.Count <= 0 Then
            Return MailBatches.Count
        End If
        For Each MailBatch As DataRow In MailBatches
            Dim Request = MailBatch("Request")
            Dim Response = MailBatch("Response")
            ' Both JSON columns are assumed to hold text; the models map the JSON keys, which
            ' Json.NET matches case-insensitively.
            Dim SendMailRequest As SendMailRequestModel = JsonConvert.DeserializeObject(Of SendMailRequestModel)(CStr(Request))
            Dim SendMailResponse As SendMailResponseModel = JsonConvert.DeserializeObject(Of SendMailResponseModel)(CStr(Response))
            ' CreatedOn is stored as UTC and shown in Eastern time. The "Username" lookup finds
            ' the UserName column because DataRow column names match case-insensitively.
            Body.AppendLine($"
                <p>
                Document Name: {SendMailRequest.letterTemplateText}<br>
                Submitted By: {MailBatch("Username")} on {TimeZoneInfo.ConvertTimeFromUtc(MailBatch("CreatedOn"), EasternTimeZone)} (Eastern Time)<br>
                Mailed: {MailBatch("MailingSuccessCount")}</p>")
            Body.AppendLine("
                <table border ='1' cellpadding='5' cellspacing='1'>
                    <tr style='background-color: #D3D3D3;'>
                        <th>Invoice #</th>
                        <th>Alvinex Bill</th>
                        <th>Reimb Invoice</th>
                        <th>Reimb Bill</th>
                    </tr>")
            Dim BillBatchTotal As Decimal = 0
            ' Each batch table lists three row kinds, one amount column each: AlvinexBill,
            ' OwnerInvoice and OwnerBill. Only values whose IsSuccess is true add rows or
            ' amounts.
            For Each ResponseValue In SendMailResponse.Value.Where(Function(x) x.AlvinexBill IsNot Nothing)
                If ResponseValue.IsSuccess Then
                    ' An Alvinex bill's amount is the sum of its detail Amount values, and it adds
                    ' to the batch's first total column.
                    Dim Amount = ResponseValue.AlvinexBill.BillDetails.Sum(Function(x) x.Amount)
                    Body.AppendLine($"
                        <tr>
                            <td>{ResponseValue.AlvinexBill.Reference}</td>
                            <td align='right'>{Amount.ToString("N2")}</td>
                            <td align='right'>{"&nbsp"}</td>
                            <td align='right'>{"&nbsp"}</td>
                        </tr>")
                    BillBatchTotal += Amount
                End If
            Next
            ' Only the bill and reimbursement totals roll up into the grand summary;
            ' InvoiceBatchTotal appears only on each batch's TOTALS row.
            TotalAlvinexBill += BillBatchTotal
            Dim InvoiceBatchTotal As Decimal = 0
            For Each ResponseValue In SendMailResponse.Value.Where(Function(x) x.OwnerInvoice IsNot Nothing)
                If ResponseValue.IsSuccess Then
                    ' An invoice amount is the sum of UnitCost times Quantity; details of 2.50 × 4
                    ' and 1.00 × 3 give 13.00.
                    Dim Amount As Decimal = ResponseValue.OwnerInvoice.InvoiceDetails.Sum(Function(x) x.UnitCost * x.Quantity)
                    Body.AppendLine($"
                        <tr>
                            <td>{ResponseValue.OwnerInvoice.InvoiceID.ToString}</td>
                            <td align='right'>{"&nbsp"}</td>
                            <td align='right'>{Amount.ToString("N2")}</td>
                            <td align='right'>{"&nbsp"}</td>
                        </tr>")
                    InvoiceBatchTotal += Amount
                End If
            Next
            Dim ReimbursementBillBatchTotal As Decimal = 0
            For Each ResponseValue In SendMailResponse.Value.Where(Function(x) x.OwnerBill IsNot Nothing)
                If ResponseValue.IsSuccess Then
                    ' Reimbursement bill amounts are summed like the Alvinex bill above but fill
                    ' the fourth column.
                    Dim Amount = ResponseValue.OwnerBill.BillDetails.Sum(Function(x) x.Amount)
                    Body.AppendLine($"
                        <tr>
                            <td>{ResponseValue.OwnerBill.Reference}</td>
                            <td align='right'>{"&nbsp"}</td>
                            <td align='right'>{"&nbsp"}</td>
                            <td align='right'>{Amount.ToString("N2")}</td>
                        </tr>")
                    ReimbursementBillBatchTotal += Amount
                End If
            Next
            TotalReimbursementBill += ReimbursementBillBatchTotal
            ' The TOTALS row repeats the three per-batch sums, formatted with two decimals.
            Body.AppendLine($"
                        <tr style='background-color: #D3D3D3; font-weight: bold'>
                            <td>TOTALS</td>
                            <td align='right'>{BillBatchTotal.ToString("N2")}</td>
                            <td align='right'>{InvoiceBatchTotal.ToString("N2")}</td>
                            <td align='right'>{ReimbursementBillBatchTotal.ToString("N2")}</td>
                        </tr>")
            Body.AppendLine("</table><br><hr><br>")
        Next
        ' Batches submitted counts only the batches that passed the successful-mailing filter
        ' above.
        Body.AppendLine($"
            <h3>Summary for {DateRange}:</h3>
            Batches submitted: {MailBatches.Count.ToString("N0")}<br>
            Total billed to you: {TotalAlvinexBill.ToString("N2")}<br>
            Total reimbursement bills: {TotalReimbursementBill.ToString("N2")}<br><br>
            Thank you for your continued trust in LanviVia!<br><br>
            ")

        ' Sender, subject and recipients are set first; the signature is appended to the body
        ' before the finished text is assigned and sent.
        Dim emails As New Emails
        emails.FromAddress = "support@mailservice.example"
        emails.FromName = "Alvinex"
        emails.IsHTML = True
        emails.Subject = $"LanviVia Billing Summary for {DateRange}"
        emails.ToAddresses = Parms.ToRecipients
        emails.CC = Parms.CcRecipients
        emails.BCC = Parms.BccRecipients

        Body.AppendLine(emails.Signature)
        Dim BodyText As String = Body.ToString
        emails.BodyText = BodyText
        ' The send runs against the given REST URL and token.
        emails.SendEmail(RestURL, APIToken)

        Return MailBatches.Count
    End Function

    Public Function ResetSendMail(ByVal ConnectionString As String, ByVal SendMailID As Guid) As Integer
        Return ResetSendMail(ConnectionString, Nothing, SendMailID)
    End Function

    Public Function ResetSendMail(ByVal BridgeParams As DbBridgeConnectionParams, ByVal SendMailID As Guid) As Integer
        Return ResetSendMail(Nothing, BridgeParams, SendMailID)
    End Function

    ''' <summary>
    ''' Reopens a send by clearing CompletedOn and setting Spooling to three hours before the
    ''' current UTC time; Request and Response are left as stored.
    ''' </summary>
    Private Function ResetSendMail(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal SendMailID As Guid) As Integer
        Dim DataProvider As New RenriBex.DataProvider
        Dim SQL As String

        SQL = $"
            Update SendMail
            set
	        CompletedOn = NULL,
	        Spooling = DateAdd(Hour, -3, GETUTCDATE())
                where
                ID = '{SendMailID.ToString}'
        "

        ' Returns whatever ExecuteSQLStatement reports for the update.
        ResetSendMail = DataProvider.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
    End Function

    Public Function TerminateSendMail(ByVal ConnectionString As String, ByVal SendMailID As Guid) As Integer
        Return TerminateSendMail(ConnectionString, Nothing, SendMailID)
    End Function

    Public Function TerminateSendMail(ByVal BridgeParams As DbBridgeConnectionParams, ByVal SendMailID As Guid) As Integer
        Return TerminateSendMail(Nothing, BridgeParams, SendMailID)
    End Function

    ''' <summary>
    ''' Closes a send by stamping CompletedOn with the current UTC time and replacing Response with
    ''' a fixed cancellation result. IsSuccess, Spooling and the mailing counts are left unchanged.
    ''' </summary>
    Private Function TerminateSendMail(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal SendMailID As Guid) As Integer
        Dim DataProvider As New RenriBex.DataProvider
        Dim SQL As String
        ' This JSON matches SendMailResponseModel with one failed entry whose Bill, Invoice and
        ' Recipient fields are null. It is placed inside single quotes in the SQL, so any edit to
        ' it must not add an apostrophe.
        Dim Response As String = "{""value"":[{""isSuccess"":false,""apiResponse"":""Failure"",""itemMessage"":""Cancelled by LanviVia Administrator"",""conclusionMessage"":""Successfully cancelled."",""mailResponse"":null,""ownerInvoice"":null,""ownerBill"":null,""alvinexInvoice"":null,""alvinexBill"":null,""recipient"":null}],""isSuccess"":false,""message"":""Cancelled by LanviVia Administrator.""}"

        SQL = $"
            update SendMail
            Set CompletedOn = GETUTCDATE(),
            Response = '{Response}'
            where ID  = '{SendMailID.ToString}'
        "

        TerminateSendMail = DataProvider.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
    End Function

    Public Function SetSendMailComplete(ByVal ConnectionString As String, ByVal SendMailID As Guid) As Integer
        Return SetSendMailComplete(ConnectionString, Nothing, SendMailID)
    End Function

    Public Function SetSendMailComplete(ByVal BridgeParams As DbBridgeConnectionParams, ByVal SendMailID As Guid) As Integer
        Return SetSendMailComplete(Nothing, BridgeParams, SendMailID)
    End Function

    ''' <summary>
    ''' Only CompletedOn is set, to the current UTC time; Response, Spooling and IsSuccess keep
    ''' their stored values.
    ''' </summary>
    Private Function SetSendMailComplete(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal SendMailID As Guid) As Integer
        Dim DataProvider As New RenriBex.DataProvider
        Dim SQL As String

        SQL = $"
            Update SendMail
            set
	        CompletedOn = GETUTCDATE()
            where ID = '{SendMailID.ToString}'
        "

        SetSendMailComplete = DataProvider.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
    End Function

End Class
