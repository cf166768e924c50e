' Builds one mailing report table by merging send-mail records read from the database with the job
' list fetched for the same creation date range. Each stored request/response pair becomes one
' entry per response value that has a mail response, and these entries are joined to jobs by job
' ID to give rows that carry request options and client columns. Jobs that no response refers to,
' but that have an invoice, are added as a second set of rows: their client and document class
' come from the client and document class tables, and any value the job cannot supply gets a
' placeholder. The combined list is converted to a DataTable and returned, while EachDay
' separately enumerates calendar dates.
Imports Newtonsoft.Json
Imports RenriBex.C2MJob
Imports System.Data

Public Class MailDataWarehouse
    ''' <summary>
    ''' Pairs one deserialized request with one of its response values, plus the client and source
    ''' columns of the database row they came from; it exists only to feed the job join in
    ''' GetMailDataWarehouse.
    ''' </summary>
    Private Class RequestAndResponseValueModel
        Public Property ClientID As Integer
        Public Property ClientName As String
        Public Property ClientCity As String
        Public Property ClientState As String
        ''' <summary>
        ''' The client columns are copied straight from the send-mail row, so each entry from the
        ''' same row carries identical client data.
        ''' </summary>
        Public Property ClientPostalCode As String
        Public Property LocationID As Integer
        Public Property ApplicationID As Integer
        Public Property ApplicationName As String
        Public Property SendMailSourceID As Integer
        Public Property SendMailSourceName As String
        Public Property UserName As String
        Public Property SendMailCreatedOn As Date
        ''' <summary>
        ''' One request object is deserialized per database row and shared by every entry built from
        ''' that row, because a single request can yield several response values.
        ''' </summary>
        Public Property Request As SendMail.SendMailRequestModel
        ''' <summary>
        ''' Only values whose MailResponse is set are stored here, so the join and the Revenue
        ''' calculation can read MailResponse directly.
        ''' </summary>
        Public Property Value As SendMail.SendMailResponseModel.SendMailResponseValueModel
    End Class
    ''' <summary>
    ''' One output row, filled either from a matched request/response and job or from a job alone;
    ''' the list of these is what becomes the returned table.
    ''' </summary>
    Public Class MailingDataWarehouseModel
        ''' <summary>
        ''' For matched rows this comes from the response's JobID, which the join guarantees equals
        ''' the job id; for job-only rows it is the job id itself.
        ''' </summary>
        Public Property C2MJobID As Integer
        Public Property C2MInvoiceNumber As String
        Public Property C2MJobStatus As String
        Public Property C2MJobDocumentID As Integer
        Public Property C2MJobAddressID As Integer
        Public Property C2MAddressMappingID As Integer
        Public Property C2MDocument As String
        Public Property C2MCost As Decimal
        Public Property C2MNoOfPieces As Integer
        ''' <summary>
        ''' Every ID field in this block is the request's value for matched rows and -1 for job-only
        ''' rows, whose name fields are instead taken from the job's own text or left empty.
        ''' </summary>
        Public Property C2MColorID As Integer
        Public Property C2MColorName As String
        Public Property C2MDocumentClassID As Integer
        Public Property C2MDocumentClassName As String
        Public Property C2MEnclosureID As Integer
        Public Property C2MEnclosureName As String
        Public Property C2MEnvelopeID As Integer
        Public Property C2MEnvelopeName As String
        Public Property C2MIncludeEnclosure As Boolean
        Public Property C2MLayoutID As Integer
        Public Property C2MLayoutName As String
        Public Property C2MLetterOption As String
        Public Property C2MLetterTemplateID As Integer
        Public Property C2MLetterTemplateName As String
        Public Property C2MMailClassID As Integer
        Public Property C2MMailClassName As String
        Public Property C2MPaperTypeID As Integer
        Public Property C2MPaperTypeName As String
        Public Property C2MPrintOptionID As Integer
        Public Property C2MPrintOptionName As String
        Public Property C2MProductionTimeID As Integer
        Public Property C2MProductionTimeName As String
        ''' <summary>
        ''' The tracking type and the four dates below always come from the job, whichever set the
        ''' row belongs to.
        ''' </summary>
        Public Property TrackingType As String
        Public Property SubmittedDate As Date
        Public Property DateUpdated As Date
        Public Property CompletedDate As Date
        Public Property MailingDate As Date
        Public Property AttachAffidavit As Boolean
        Public Property AttachLetter As Boolean
        Public Property IncludeConfirmationOfMailing As Boolean
        Public Property ChargeOwner As Boolean
        Public Property ChargeOwnerAmount As Decimal
        Public Property ChargeResident As Boolean
        Public Property ChargeResidentAmount As Decimal
        ''' <summary>
        ''' Job-only rows are always marked True; matched rows copy the response value's flag.
        ''' </summary>
        Public Property IsSuccess As Boolean
        ''' <summary>
        ''' Computed differently per set: unit cost × quantity from the response's invoice detail
        ''' for matched rows, and (cost + document class margin) × 1.011 rounded to two places for
        ''' job-only rows.
        ''' </summary>
        Public Property Revenue As Decimal
        ''' <summary>
        ''' Recipient fields come from the response's Recipient for matched rows and are parsed out
        ''' of the first tracking address for job-only rows.
        ''' </summary>
        Public Property RecipientFirstName As String
        Public Property RecipientLastName As String
        Public Property RecipientStreet As String
        Public Property RecipientCity As String
        Public Property RecipientState As String
        Public Property RecipientPostalCode As String
        Public Property ClientID As Integer
        Public Property ClientName As String
        Public Property ClientCity As String
        Public Property ClientState As String
        Public Property ClientPostalCode As String
        Public Property LocationID As Integer
        Public Property ApplicationID As Integer
        Public Property ApplicationName As String
        ''' <summary>
        ''' SendMailSourceID is -1, and the source name and user name are empty, for job-only rows.
        ''' </summary>
        Public Property SendMailSourceID As Integer
        Public Property SendMailSourceName As String
        Public Property UserName As String
        ''' <summary>
        ''' Job-only rows get SqlDateTime.MinValue here, since they have no stored send-mail record.
        ''' </summary>
        Public Property SendMailCreatedOn As Date
    End Class

    ''' <summary>
    ''' Returns the merged table for the filter's CreatedOn range; the REST address and auth string
    ''' are passed to the job fetch, and the database parameters serve the send-mail, client and
    ''' document class reads.
    ''' </summary>
    Public Function GetMailDataWarehouse(ByVal BridgeParms As DbBridgeConnectionParams, ByVal SendMailFilterParms As SendMail.GetSendMailFilterParms,
                                         C2MRestURL As String, AuthInfo As String) As DataTable
        Dim sendMailer As New SendMail
        ' Every row must supply the Request, Response, ClientID, CompanyName, City, StateCode,
        ' PostalCode, LocationID, ApplicationID, ApplicationName, SendMailSourceID,
        ' SendMailSourceName, UserName and CreatedOn columns, or indexing the row fails.
        Dim sendMailDT As DataTable = sendMailer.GetSendMails(BridgeParms, SendMailFilterParms)
        Dim c2mJobManager As New C2MJob.job
        ' Jobs are requested for the same start and end dates as the send-mail filter, so both
        ' sources cover the same range.
        Dim C2MResponse As PFDataResponse = c2mJobManager.GetJobsForDateRangeAsXML(C2MRestURL, AuthInfo, SendMailFilterParms.CreatedOnStartDate, SendMailFilterParms.CreatedOnEndDate, -1, 0, False)
        If C2MResponse.Click2MailStatus = C2MReturnValues.Success Then
            Dim xmlhelp As New XMLHelper
            ' The manager is replaced by the deserialized object, and its jobList is the list
            ' every later query reads.
            c2mJobManager = xmlhelp.Deserialize(Of C2MJob.job)(C2MResponse.ReturnDataAsXML)
        Else
            ' On any other status an empty list keeps the queries below valid, but since both
            ' result sets start from jobs, the returned table then has no rows.
            c2mJobManager.jobList = New List(Of job)
        End If
        ' Declared outside the loop and captured by the Select lambda, so the lambda sees
        ' whichever request the current iteration assigned.
        Dim ask As SendMail.SendMailRequestModel
        Dim smRequestAndResponseValue As New List(Of RequestAndResponseValueModel)
        For Each row As DataRow In sendMailDT.Rows
            ' The Request and Response columns hold JSON text that is deserialized into the
            ' SendMail request and response models.
            ask = JsonConvert.DeserializeObject(Of SendMail.SendMailRequestModel)(row("Request"))
            Dim asr As SendMail.SendMailResponseModel = JsonConvert.DeserializeObject(Of SendMail.SendMailResponseModel)(row("Response"))
            ' ToList forces the Select to run before the next iteration reassigns ask; left
            ' deferred, every entry would end up referencing the last row's request. Responses
            ' whose MailResponse is Nothing are skipped, and a row with no such values adds
            ' nothing.
            smRequestAndResponseValue.AddRange(asr.Value.Where(Function(x) x.MailResponse IsNot Nothing).Select(Function(smResponseValue) New RequestAndResponseValueModel With {
                                                                                                           .ClientID = row("ClientID"),
                                                                                                          .ClientName = row("CompanyName"),
                                                                                                          .ClientCity = row("City"),
                                                                                                          .ClientState = row("StateCode"),
                                                                                                          .ClientPostalCode = row("PostalCode"),
                                                                                                          .LocationID = row("LocationID"),
                                                                                                          .ApplicationID = row("ApplicationID"),
                                                                                                          .ApplicationName = row("ApplicationName"),
                                                                                                          .SendMailSourceID = row("SendMailSourceID"),
                                                                                                          .SendMailSourceName = row("SendMailSourceName"),
                                                                                                          .UserName = row("UserName"),
                                                                                                          .SendMailCreatedOn = row("CreatedOn"),
                                                                                                           .Request = ask,
                                                                                                           .Value = smResponseValue
                            }).ToList)
        Next
        ' Inner join: a response whose JobID matches no job gives no row, and a job matched by two
        ' responses gives two rows. Revenue example: unit cost 0.85 with quantity 3 gives 2.55.
        Dim mailingDataWarehouse = (From job In c2mJobManager.jobList
                                    Join smReqRsp In smRequestAndResponseValue On job.id Equals smReqRsp.Value.MailResponse.JobID
                                    Select New MailingDataWarehouseModel With {
        .C2MJobID = smReqRsp.Value.MailResponse.JobID,
        .C2MInvoiceNumber = job.invoice,
        .C2MJobStatus = job.jobStatus,
        .C2MJobDocumentID = job.jobDocumentId,
        .C2MJobAddressID = job.jobAddressId,
        .C2MAddressMappingID = job.addressMappingId,
        .C2MDocument = job.document,
        .C2MCost = job.cost,
        .C2MNoOfPieces = job.noOfPieces,
        .C2MColorID = smReqRsp.Request.color,
        .C2MColorName = smReqRsp.Request.colorText,
        .C2MDocumentClassID = smReqRsp.Request.documentClass,
        .C2MDocumentClassName = smReqRsp.Request.documentClassText,
        .C2MEnclosureID = smReqRsp.Request.enclosure,
        .C2MEnclosureName = smReqRsp.Request.enclosureText,
        .C2MEnvelopeID = smReqRsp.Request.envelope,
        .C2MEnvelopeName = smReqRsp.Request.envelopeText,
        .C2MIncludeEnclosure = smReqRsp.Request.includeEnclosure,
        .C2MLayoutID = smReqRsp.Request.layout,
        .C2MLayoutName = smReqRsp.Request.layoutText,
        .C2MLetterOption = smReqRsp.Request.letterOption,
        .C2MLetterTemplateID = smReqRsp.Request.letterTemplate,
        .C2MLetterTemplateName = smReqRsp.Request.letterTemplateText,
        .C2MMailClassID = smReqRsp.Request.mailClass,
        .C2MMailClassName = smReqRsp.Request.mailClassText,
        .C2MPaperTypeID = smReqRsp.Request.paperType,
        .C2MPaperTypeName = smReqRsp.Request.paperTypeText,
        .C2MPrintOptionID = smReqRsp.Request.printOption,
        .C2MPrintOptionName = smReqRsp.Request.printOptionText,
        .C2MProductionTimeID = smReqRsp.Request.productionTime,
        .C2MProductionTimeName = smReqRsp.Request.productionTimeText,
        .TrackingType = job.trackingType,
        .SubmittedDate = job.submittedDate,
        .DateUpdated = job.dateUpdated,
        .CompletedDate = job.completedDate,
        .MailingDate = job.mailingDate,
        .AttachAffidavit = smReqRsp.Request.attachAffidavit,
        .AttachLetter = smReqRsp.Request.attachLetter,
        .IncludeConfirmationOfMailing = smReqRsp.Request.includeConfirmationOfMailing,
        .ChargeOwner = smReqRsp.Request.chargeOwner,
        .ChargeOwnerAmount = smReqRsp.Request.chargeOwnerAmount,
        .ChargeResident = smReqRsp.Request.chargeResident,
        .ChargeResidentAmount = smReqRsp.Request.chargeResidentAmount,
        .IsSuccess = smReqRsp.Value.IsSuccess,
        .Revenue = smReqRsp.Value.MailResponse.AlvinexInvoiceDetail.UnitCost * smReqRsp.Value.MailResponse.AlvinexInvoiceDetail.Quantity,
        .RecipientFirstName = smReqRsp.Value.Recipient.FirstName,
        .RecipientLastName = smReqRsp.Value.Recipient.LastName,
        .RecipientStreet = smReqRsp.Value.Recipient.Street,
        .RecipientCity = smReqRsp.Value.Recipient.City,
        .RecipientState = smReqRsp.Value.Recipient.State,
        .RecipientPostalCode = smReqRsp.Value.Recipient.Zip,
        .ClientID = smReqRsp.ClientID,
        .ClientName = smReqRsp.ClientName,
        .ClientCity = smReqRsp.ClientCity,
        .ClientState = smReqRsp.ClientState,
        .ClientPostalCode = smReqRsp.ClientPostalCode,
        .LocationID = smReqRsp.LocationID,
        .ApplicationID = smReqRsp.ApplicationID,
        .ApplicationName = smReqRsp.ApplicationName,
        .SendMailSourceID = smReqRsp.SendMailSourceID,
        .SendMailSourceName = smReqRsp.SendMailSourceName,
        .UserName = smReqRsp.UserName,
        .SendMailCreatedOn = smReqRsp.SendMailCreatedOn
                                    }).ToList
        Dim cm As New Client
        ' The client table supplies the client columns for job-only rows and must contain an
        ' integer ClientID column plus CompanyName, City, StateCode and PostalCode.
        Dim clientDT As DataTable = cm.GetClients(BridgeParms, False)

        Dim dm As New C2MDocumentClass
        ' Document class rows are matched by their C2MDocumentClassName text and supply the
        ' AlvinexMargin decimal used for Revenue.
        Dim docClassDT As DataTable = dm.GetDocumentClasses(BridgeParms)
        ' Despite the name, this keeps jobs whose id matches no response JobID and whose invoice
        ' is not empty, i.e. the jobs the join above left out. The query is deferred until the
        ' ToList below, and Any scans every response for each job.
        Dim jobsWithSendMailData = From job In c2mJobManager.jobList
                                   Where Not smRequestAndResponseValue.Any(Function(x) x.Value.MailResponse.JobID = job.id) And job.invoice <> String.Empty
                                Select job

        ' The client ID is parsed from the job's document text: take the part before the first
        ' ";", then the part after the first "=", then the part before the first "_". For example
        ' "f=123_a.pdf;x" gives "f=123_a.pdf", then "123_a.pdf", then "123", so the ID is 123. A
        ' first part without "=" or a non-numeric prefix throws and fails the whole call, and jobs
        ' whose ID has no client row are dropped.
        Dim jobDataWithSendMailData = (From jb In jobsWithSendMailData
                                      Join cl In clientDT.AsEnumerable On (Convert.ToInt32(jb.document.Split(";")(0).Split("=")(1).Split("_")(0))) Equals cl.Field(Of Int32)("ClientID")
                                      Select jb, cl).ToList
        ' Jobs whose documentClass matches no class name are dropped, and a name appearing twice
        ' in the table would duplicate the job. Revenue example: cost 2.50 and margin 0.40 give
        ' 2.90 × 1.011 = 2.9319, rounded to 2.93.
        Dim jobDataSendMailWithDocumentClass = (From a In jobDataWithSendMailData
                                                Join dc In docClassDT.AsEnumerable On a.jb.documentClass Equals dc.Field(Of String)("C2MDocumentClassName")
                                                Select a.jb, a.cl, dc).ToList
        ' The recipient is read from the last five comma-separated fields of the first tracking
        ' address: name, street, city, state, postal code, counting back from the end. For
        ' "Acme,Jane Doe,1 Main St,Springfield,IL,62701" the name field is "Jane Doe", giving
        ' first name "Jane" and last name "Doe"; a name without a space gives an empty first name
        ' and the whole field as the last name. No tracking entries leaves all six fields empty,
        ' and fewer than five commas throws. ClientID repeats the document parse from the join.
        Dim jobDataWithSendMail As List(Of MailingDataWarehouseModel) = (From x In jobDataSendMailWithDocumentClass
                                                                         Select New MailingDataWarehouseModel With {
                                                                        .C2MJobID = x.jb.id,
                                                                        .C2MInvoiceNumber = x.jb.invoice,
                                                                        .C2MJobStatus = x.jb.jobStatus,
                                                                        .C2MJobDocumentID = x.jb.jobDocumentId,
                                                                        .C2MJobAddressID = x.jb.jobAddressId,
                                                                        .C2MAddressMappingID = x.jb.addressMappingId,
                                                                        .C2MDocument = x.jb.document,
                                                                        .C2MCost = x.jb.cost,
                                                                        .C2MNoOfPieces = x.jb.noOfPieces,
                                                                        .C2MColorID = -1,
                                                                        .C2MColorName = x.jb.color,
                                                                        .C2MDocumentClassID = -1,
                                                                        .C2MDocumentClassName = x.jb.documentClass,
                                                                        .C2MEnclosureID = -1,
                                                                        .C2MEnclosureName = String.Empty,
                                                                        .C2MEnvelopeID = -1,
                                                                        .C2MEnvelopeName = x.jb.envelope,
                                                                        .C2MIncludeEnclosure = False,
                                                                        .C2MLayoutID = -1,
                                                                        .C2MLayoutName = x.jb.layout,
                                                                        .C2MLetterOption = "rentManager",
                                                                        .C2MLetterTemplateID = -1,
                                                                        .C2MLetterTemplateName = String.Empty,
                                                                        .C2MMailClassID = -1,
                                                                        .C2MMailClassName = x.jb.mailClass,
                                                                        .C2MPaperTypeID = -1,
                                                                        .C2MPaperTypeName = x.jb.paperType,
                                                                        .C2MPrintOptionID = -1,
                                                                        .C2MPrintOptionName = x.jb.printOption,
                                                                        .C2MProductionTimeID = -1,
                                                                        .C2MProductionTimeName = x.jb.productionTime,
                                                                        .TrackingType = x.jb.trackingType,
                                                                        .SubmittedDate = x.jb.submittedDate,
                                                                        .DateUpdated = x.jb.dateUpdated,
                                                                        .CompletedDate = x.jb.completedDate,
                                                                        .MailingDate = x.jb.mailingDate,
                                                                        .AttachAffidavit = False,
                                                                        .AttachLetter = False,
                                                                        .IncludeConfirmationOfMailing = False,
                                                                        .ChargeOwner = False,
                                                                        .ChargeOwnerAmount = 0.00,
                                                                        .ChargeResident = False,
                                                                        .ChargeResidentAmount = 0.00,
                                                                        .IsSuccess = True,
                                                                        .Revenue = Math.Round(((x.jb.cost + x.dc.Field(Of Decimal)("AlvinexMargin")) * 1.011D), 2),
                                                                        .RecipientFirstName = If(x.jb.tracking.Count > 0, If(x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 4).Contains(" "), x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 4).Split()(0), String.Empty), String.Empty),
                                                                        .RecipientLastName = If(x.jb.tracking.Count > 0, If(x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 4).Contains(" "), x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 4).Split().Last(), x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 4)), String.Empty),
                                                                        .RecipientStreet = If(x.jb.tracking.Count > 0, x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 3), String.Empty),
                                                                        .RecipientCity = If(x.jb.tracking.Count > 0, x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 2), String.Empty),
                                                                        .RecipientState = If(x.jb.tracking.Count > 0, x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(",")) - 1), String.Empty),
                                                                        .RecipientPostalCode = If(x.jb.tracking.Count > 0, x.jb.tracking(0).address.Split(",")(UBound(x.jb.tracking(0).address.Split(","))), String.Empty),
                                                                        .ClientID = Convert.ToInt32(x.jb.document.Split(";")(0).Split("=")(1).Split("_")(0)),
                                                                        .ClientName = x.cl.Field(Of String)("CompanyName"),
                                                                        .ClientCity = x.cl.Field(Of String)("City"),
                                                                        .ClientState = x.cl.Field(Of String)("StateCode"),
                                                                        .ClientPostalCode = x.cl.Field(Of String)("PostalCode"),
                                                                        .LocationID = -1,
                                                                        .ApplicationID = -1,
                                                                        .ApplicationName = "IxbeTix",
                                                                        .SendMailSourceID = -1,
                                                                        .SendMailSourceName = String.Empty,
                                                                        .UserName = String.Empty,
                                                                        .SendMailCreatedOn = SqlTypes.SqlDateTime.MinValue
                                                                        }).ToList
        ' Matched rows come first in the list, followed by the job-only rows.
        mailingDataWarehouse.AddRange(jobDataWithSendMail)
        Dim hp As New DataStructureHelper
        ' The combined list is handed to the helper that builds the returned table from
        ' MailingDataWarehouseModel items.
        Dim mailingDataWarehouseDT As DataTable = hp.ListToDataTable(Of MailingDataWarehouseModel)(mailingDataWarehouse)
        Dim sqlhelp As New SQLServerHelper

        ' Comma-separated summary: the job fetch status, both range dates as yyyy-MM-dd, then the
        ' counts of jobs, response entries, combined rows, job-only rows and table rows.
        Dim outputResult As String = String.Format("{0},{1},{2},{3},{4},{5},{6},{7}", C2MResponse.Click2MailStatus, SendMailFilterParms.CreatedOnStartDate.ToString("yyyy-MM-dd"),
                                                   SendMailFilterParms.CreatedOnEndDate.ToString("yyyy-MM-dd"), c2mJobManager.jobList.Count.ToString,
                                                   smRequestAndResponseValue.Count.ToString, mailingDataWarehouse.Count.ToString,
                                                   jobDataWithSendMail.Count.ToString, mailingDataWarehouseDT.Rows.Count.ToString)
        Return mailingDataWarehouseDT
    End Function

    ''' <summary>
    ''' Yields every calendar date from From through Thru inclusive, ignoring the time of day; a
    ''' From at 23:00 and a Thru at 01:00 two days later yield three dates, and a Thru before From
    ''' yields none.
    ''' </summary>
    Public Iterator Function EachDay(ByVal [From] As DateTime, ByVal Thru As DateTime) As IEnumerable(Of DateTime)
        ' Starting from the date part means each yielded value is midnight, whatever time From
        ' carried.
        Dim day As DateTime = [From].Date
        ' Comparing with Thru.Date rather than Thru keeps the final day included even when Thru's
        ' time is earlier than midnight's successor.
        Do While day <= Thru.Date
            Yield day
            day = day.AddDays(1)
        Loop
    End Function

End Class
