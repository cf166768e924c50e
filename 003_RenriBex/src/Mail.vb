' Sends letters through a print-and-mail provider's REST API and produces the pricing, accounting
' and proof-of-mailing records around each send. SendMail and SendMailAsync merge a letter
' template for one recipient and download the PDF into the storage directory. They then create a
' document, an address list and a job at the provider and submit the job, returning at the first
' failed step with a MailResponse status. After a successful submit they price the piece as
' provider cost plus the document class margin, times PaymentProcessingFee, and return matching
' bill and invoice detail lines; ChargeClient creates invoice and bill headers on Bill and Invoice
' objects the caller supplies. GetMailingCostEstimate and GetJobCost price a mailing before and
' after submission, the two Generate methods write affidavit and confirmation PDFs with iText, and
' GetJobAndInvoiceSummaryByClient compares provider jobs with invoices and credits per client.
Imports System.Text
Imports System.IO
Imports System.Xml
Imports iText.IO.Image
Imports iText.Kernel.Colors
Imports iText.Kernel.Font
Imports iText.Kernel.Pdf
Imports iText.Layout
Imports iText.Layout.Element
Imports iText.Layout.Properties
Imports Newtonsoft.Json

''' <summary>
''' Holds no instance fields, only constants and nested result classes; each method creates its own
''' helper objects, so one instance carries nothing from one call to the next.
''' </summary>
Public Class Mail

    ''' <summary>
    ''' Runs the whole send for one recipient as a chain of steps, each checked before the next
    ''' starts: client lookup, letter merge, PDF download, provider document, address list, job,
    ''' submit. The first failing step sets its status and ErrorMessage and returns at once, so
    ''' anything earlier steps created at the provider stays there. Cost, JobID and the bill and
    ''' invoice details are filled only when the submit succeeds.
    ''' </summary>
    Public Overloads Function SendMail(ByVal RentManagerRestURL As String, ByVal APIToken As String, ByVal BridgeParams As DbBridgeConnectionParams,
                                       ByVal RentManagerLetterID As Integer, ByVal RentManagerLetterName As String, ByVal Recipient As LetterRecipients,
                                       ByVal AuthInfo As String, ByVal C2MProjectID As Integer, ByVal C2MRestURL As String,
                                       ByVal DocumentClass As String, ByVal Layout As String, ByVal ProductionTime As String, ByVal Envelope As String, ByVal Color As String, ByVal PaperType As String,
                                       ByVal PrintOption As String, ByVal MailClass As String, ByVal PaymentType As String,
                                       ByVal ClientID As Integer, ByVal ClientUniqueID As String,
                                       ByVal AlvinexBillVendorID As Integer,
                                       ByVal AlvinexBillGLAccountID As Integer,
                                       ByVal AlvinexBillPropertyID As Integer,
                                       ByVal AlvinexBillUnitID As Integer,
                                       ByVal AlvinexInvoiceChargeTypeID As Integer,
                                       ByVal AlvinexInvoicePropertyID As Integer,
                                       ByVal FileStorageDirectoryPath As String) As MailResponse
        Dim MailResp As New MailResponse
        Dim xmlHelper As New XMLHelper()
        Dim client As New Client
        Dim dtClient As DataTable = client.GetClient(BridgeParams, ClientID)
        ' Exactly one client row is required because its company name and address become the job's
        ' return address; zero or several rows end the call before any external request is made.
        If dtClient.Rows.Count <> 1 Then
            MailResp.Status = MailResponse.MailResponseStatus.GetClientFailed
            MailResp.ErrorMessage = "Could not get client information for return address."
            Return MailResp
        End If
        ' Generate Letter Here
        Dim RecipientName As String = Recipient.FirstName & " " & Recipient.LastName
        ' Gen document name
        Dim letterName As String = "Project=" & ClientUniqueID & ";Document=" & RentManagerLetterName & ";Recipient=" & RecipientName
        Dim letterList As New List(Of LetterRecipients) From {
            Recipient
        }
        Dim letters As New Letters
        ' Merges the template for a one-item list holding only this recipient and asks for a PDF
        ' URL rather than a stream, because the next steps download the letter to disk.
        Dim respLetter As PFDataResponse = letters.GetMergedLetter(RentManagerRestURL, APIToken, letterList, RentManagerLetterID, RentManagerAPIHelper.GetOptionsReturnType.ReturnTypePDFUrl)

        letterList = Nothing

        ' The merge and the download count only ReturnCode 0 as success; the provider steps below
        ' check Click2MailStatus instead.
        If respLetter.ReturnCode <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.GenerateLetterFailed
            MailResp.ErrorMessage = respLetter.ErrorMessage
            Return MailResp
        End If
        'create file from letter
        Dim LetterFileName As String = Replace(respLetter.ReturnDataAsString, Chr(34), "")
        If Not IO.Directory.Exists(FileStorageDirectoryPath) Then
            IO.Directory.CreateDirectory(FileStorageDirectoryPath)
        End If
        ' letterName has the form Project=<ClientUniqueID>;Document=<letter name>;Recipient=<first
        ' last> and names the local file, the provider document and the address list.
        ' GenerateConfirmationOfMailing reads the Document value back out of the address-list name
        ' with ';' and '=' as separators, so this layout has to stay as it is. ToLocalFileName
        ' only swaps characters the file system rejects.
        Dim LocalFileName As String = ToLocalFileName(letterName & ".pdf")  'Use file name structure from current LanviVia
        Dim LocalFileFullPath As String = IO.Path.Combine(FileStorageDirectoryPath, LocalFileName)
        Dim fileHelper As New FileHelper
        ' Downloads from LetterFileName, which is the merge result with every double-quote
        ' character removed, so a value returned as a quoted string becomes a bare URL. Two sends
        ' of the same letter to the same recipient name under the same ClientUniqueID map to the
        ' same local path.
        Dim respCreateLocalFile As PFDataResponse = fileHelper.CreateLocalFileFromURL(LetterFileName, LocalFileFullPath)
        If respCreateLocalFile.ReturnCode <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateLocalFileFailed
            MailResp.ErrorMessage = respCreateLocalFile.ErrorMessage
            Return MailResp
        End If


        Dim c2mDoc As New C2MDocument.document
        ' Uploads the local PDF as a provider document named letterName; success is
        ' Click2MailStatus 0, and respDocument.Click2MailID later identifies the document in
        ' CreateJob.
        Dim respDocument As PFDataResponse = c2mDoc.CreateDocument(C2MRestURL, AuthInfo, letterName, DocumentClass, "pdf", LocalFileFullPath)
        If respDocument.Click2MailStatus <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateDocumentFailed
            MailResp.ErrorMessage = respDocument.ErrorMessage
            Return MailResp
        End If

        Dim c2mAddressList As New C2MAddressList.addressList
        ' Builds an address list named letterName from the recipient's fields, passing
        ' String.Empty for the two arguments that sit between Street and City.
        Dim respAddressList As PFDataResponse = c2mAddressList.CreateAddressList(C2MRestURL, AuthInfo, letterName, Recipient.FirstName, Recipient.LastName, Recipient.Street, String.Empty, String.Empty, Recipient.City, Recipient.State, Recipient.ZIP)
        ' The other provider steps need status 0, but this step succeeds only on Click2MailStatus
        ' 3; any other value, 0 included, is reported as CreateAddressListFailed.
        If respAddressList.Click2MailStatus <> 3 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateAddressListFailed
            MailResp.ErrorMessage = respAddressList.ErrorMessage
            Return MailResp
        End If
        ' Deserialize Address List to get the Click2MailID
        Dim addrList As C2MAddressList.addressList = xmlHelper.Deserialize(Of C2MAddressList.addressList)(respAddressList.ReturnDataAsXML)
        ' AddressListID is stored before the job is created, so a response that fails at CreateJob
        ' or SubmitJob still carries it; the job itself receives respAddressList.Click2MailID from
        ' the same response.
        MailResp.AddressListID = addrList.id

        Dim c2mJob As New C2MJob.job
        ' Creates the job from the document and address-list ids, the print options passed in and
        ' the client row as return address; a DBNull Street2 becomes an empty string, while the
        ' other client columns are passed as they are.
        Dim respJob As PFDataResponse = c2mJob.CreateJob(C2MRestURL, AuthInfo, DocumentClass, Layout, ProductionTime, Envelope, Color, PaperType, PrintOption, MailClass, respDocument.Click2MailID, respAddressList.Click2MailID, C2MProjectID, dtClient(0)("CompanyName"), String.Empty, dtClient(0)("Street1"), If(Not IsDBNull(dtClient(0)("Street2")), dtClient(0)("Street2"), String.Empty), dtClient(0)("City"), dtClient(0)("StateCode"), dtClient(0)("PostalCode"), ClientID)
        If respJob.Click2MailStatus <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateJobFailed
            MailResp.ErrorMessage = respJob.ErrorMessage
            Return MailResp
        End If
        ' Submit Job
        Dim c2mSubmitJob As New C2MJob.job
        ' Submits using the job id from CreateJob; status 0 is success, and anything else becomes
        ' SubmitJobFailed with no cost, JobID or bill data filled in.
        Dim respSubmit As PFDataResponse = c2mSubmitJob.SubmitJob(C2MRestURL, AuthInfo, respJob.Click2MailID, PaymentType)
        ' Process return
        If respSubmit.Click2MailStatus = 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.Success
            MailResp.ErrorMessage = respSubmit.ErrorMessage
            ' The submit response is parsed back into a job to read the final cost and id.
            Dim job As C2MJob.job = xmlHelper.Deserialize(Of C2MJob.job)(respSubmit.ReturnDataAsXML)
            MailResp.ProviderCost = job.cost
            MailResp.JobID = job.id
            ' Get production details for GL costing
            Dim c2mDocumentClass As New C2MDocumentClass
            ' The margin is looked up by document class name; if the name matches zero or several
            ' rows, AlvinexCost falls back to 0 and the total below is the provider cost plus the
            ' fee alone.
            Dim rmDocumentClass As DataTable = c2mDocumentClass.GetDocumentClassFromName(BridgeParams, DocumentClass)
            If rmDocumentClass.Rows.Count = 1 Then
                MailResp.AlvinexCost = rmDocumentClass(0)("AlvinexMargin")
            Else
                MailResp.AlvinexCost = 0
            End If
            ' Total is (provider cost + margin) × PaymentProcessingFee, rounded to cents with
            ' Decimal's default round-half-to-even rule. Example: 1.50 + 0.25 = 1.75, × 1.011 =
            ' 1.76925, which rounds to 1.77.
            Dim alvinexTotalCost As Decimal = Math.Round((MailResp.ProviderCost + MailResp.AlvinexCost) * PaymentProcessingFee, 2)

            ' Both detail lines get this same text, in the form "Mailing: Last, First - letter -
            ' class".
            Dim Comment As String = "Mailing: " & Recipient.LastName & ", " & Recipient.FirstName & " - " & RentManagerLetterName & " - " & DocumentClass
            ' The bill detail charges alvinexTotalCost to the vendor, GL account, property and
            ' unit passed in; BillDetailID and BillID are -1, the same value ChargeClient puts on
            ' invoice and bill headers before their Create calls.
            MailResp.AlvinexBillDetail = New BillDetail()
            With MailResp.AlvinexBillDetail
                .AccountID = AlvinexBillVendorID
                .Amount = alvinexTotalCost
                .BillDetailID = -1
                .BillID = -1
                .Comment = Comment
                .GLAccountID = AlvinexBillGLAccountID
                .PropertyID = AlvinexBillPropertyID
                .UnitID = AlvinexBillUnitID
                .Is1099 = False
            End With

            Dim Today As Date = DateTime.Now
            ' The invoice detail bills the client account for one unit at the same
            ' alvinexTotalCost, so for one mailing the bill amount and the invoice line total are
            ' equal.
            MailResp.AlvinexInvoiceDetail = New InvoiceDetail()
            With MailResp.AlvinexInvoiceDetail
                .InvoiceID = -1
                .InvoiceDetailID = -1
                .AccountID = ClientID
                .ChargeTypeID = AlvinexInvoiceChargeTypeID
                .Comment = Comment
                .InventoryItemID = -1
                .PropertyID = AlvinexInvoicePropertyID
                .Quantity = 1
                .UnitCost = alvinexTotalCost
            End With
        Else
            MailResp.Status = MailResponse.MailResponseStatus.SubmitJobFailed
            MailResp.ErrorMessage = respSubmit.ErrorMessage
        End If
        Return MailResp
    End Function

    ''' <summary>
    ''' Same steps, checks and results as SendMail, except that the provider calls for document,
    ''' address list, job and submit are awaited. The client lookup, letter merge, file download and
    ''' document-class lookup still run synchronously, and any change to the steps has to be made in
    ''' both methods to keep their results the same.
    ''' </summary>
    Public Async Function SendMailAsync(ByVal RentManagerRestURL As String, ByVal APIToken As String, ByVal BridgeParams As DbBridgeConnectionParams,
                                        ByVal RentManagerLetterID As Integer, ByVal RentManagerLetterName As String, ByVal Recipient As LetterRecipients,
                                        ByVal AuthInfo As String, ByVal C2MProjectID As Integer, ByVal C2MRestURL As String,
                                        ByVal DocumentClass As String, ByVal Layout As String, ByVal ProductionTime As String, ByVal Envelope As String, ByVal Color As String, ByVal PaperType As String,
                                        ByVal PrintOption As String, ByVal MailClass As String, ByVal PaymentType As String,
                                        ByVal ClientID As Integer, ByVal ClientUniqueID As String,
                                        ByVal AlvinexBillVendorID As Integer,
                                        ByVal AlvinexBillGLAccountID As Integer,
                                        ByVal AlvinexBillPropertyID As Integer,
                                        ByVal AlvinexBillUnitID As Integer,
                                        ByVal AlvinexInvoiceChargeTypeID As Integer,
                                        ByVal AlvinexInvoicePropertyID As Integer,
                                        ByVal FileStorageDirectoryPath As String) As Task(Of MailResponse)
        Dim MailResp As New MailResponse
        Dim xmlHelper As New XMLHelper()
        Dim client As New Client
        Dim dtClient As DataTable = client.GetClient(BridgeParams, ClientID)
        If dtClient.Rows.Count <> 1 Then
            MailResp.Status = MailResponse.MailResponseStatus.GetClientFailed
            MailResp.ErrorMessage = "Could not get client information for return address."
            Return MailResp
        End If
        ' Generate Letter Here
        Dim RecipientName As String = Recipient.FirstName & " " & Recipient.LastName
        ' Gen document name
        Dim letterName As String = "Project=" & ClientUniqueID & ";Document=" & RentManagerLetterName & ";Recipient=" & RecipientName
        Dim letterList As New List(Of LetterRecipients) From {
            Recipient
        }
        Dim letters As New Letters
        Dim respLetter As PFDataResponse = letters.GetMergedLetter(RentManagerRestURL, APIToken, letterList, RentManagerLetterID, RentManagerAPIHelper.GetOptionsReturnType.ReturnTypePDFUrl)

        letterList = Nothing

        If respLetter.ReturnCode <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.GenerateLetterFailed
            MailResp.ErrorMessage = respLetter.ErrorMessage
            Return MailResp
        End If
        'create file from letter
        Dim LetterFileName As String = Replace(respLetter.ReturnDataAsString, Chr(34), "")
        If Not IO.Directory.Exists(FileStorageDirectoryPath) Then
            IO.Directory.CreateDirectory(FileStorageDirectoryPath)
        End If
        Dim LocalFileName As String = ToLocalFileName(letterName & ".pdf")  'Use file name structure from current LanviVia
        Dim LocalFileFullPath As String = IO.Path.Combine(FileStorageDirectoryPath, LocalFileName)
        Dim fileHelper As New FileHelper
        Dim respCreateLocalFile As PFDataResponse = fileHelper.CreateLocalFileFromURL(LetterFileName, LocalFileFullPath)
        If respCreateLocalFile.ReturnCode <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateLocalFileFailed
            MailResp.ErrorMessage = respCreateLocalFile.ErrorMessage
            Return MailResp
        End If


        Dim c2mDoc As New C2MDocument.document
        Dim respDocument As PFDataResponse = Await c2mDoc.CreateDocumentAsync(C2MRestURL, AuthInfo, letterName, DocumentClass, "pdf", LocalFileFullPath)
        If respDocument.Click2MailStatus <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateDocumentFailed
            MailResp.ErrorMessage = respDocument.ErrorMessage
            Return MailResp
        End If

        Dim c2mAddressList As New C2MAddressList.addressList
        Dim respAddressList As PFDataResponse = Await c2mAddressList.CreateAddressListAsync(C2MRestURL, AuthInfo, letterName, Recipient.FirstName, Recipient.LastName, Recipient.Street, String.Empty, String.Empty, Recipient.City, Recipient.State, Recipient.ZIP)
        If respAddressList.Click2MailStatus <> 3 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateAddressListFailed
            MailResp.ErrorMessage = respAddressList.ErrorMessage
            Return MailResp
        End If
        ' Deserialize Address List to get the Click2MailID
        Dim addrList As C2MAddressList.addressList = xmlHelper.Deserialize(Of C2MAddressList.addressList)(respAddressList.ReturnDataAsXML)
        MailResp.AddressListID = addrList.id

        Dim c2mJob As New C2MJob.job
        Dim respJob As PFDataResponse = Await c2mJob.CreateJobAsync(C2MRestURL, AuthInfo, DocumentClass, Layout, ProductionTime, Envelope, Color, PaperType, PrintOption, MailClass, respDocument.Click2MailID, respAddressList.Click2MailID, C2MProjectID, dtClient(0)("CompanyName"), String.Empty, dtClient(0)("Street1"), If(Not IsDBNull(dtClient(0)("Street2")), dtClient(0)("Street2"), String.Empty), dtClient(0)("City"), dtClient(0)("StateCode"), dtClient(0)("PostalCode"), ClientID)
        If respJob.Click2MailStatus <> 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.CreateJobFailed
            MailResp.ErrorMessage = respJob.ErrorMessage
            Return MailResp
        End If
        ' Submit Job
        Dim c2mSubmitJob As New C2MJob.job
        Dim respSubmit As PFDataResponse = Await c2mSubmitJob.SubmitJobAsync(C2MRestURL, AuthInfo, respJob.Click2MailID, PaymentType)
        ' Process return
        If respSubmit.Click2MailStatus = 0 Then
            MailResp.Status = MailResponse.MailResponseStatus.Success
            MailResp.ErrorMessage = respSubmit.ErrorMessage
            Dim job As C2MJob.job = xmlHelper.Deserialize(Of C2MJob.job)(respSubmit.ReturnDataAsXML)
            MailResp.ProviderCost = job.cost
            MailResp.JobID = job.id
            ' Get production details for GL costing
            Dim c2mDocumentClass As New C2MDocumentClass
            Dim rmDocumentClass As DataTable = c2mDocumentClass.GetDocumentClassFromName(BridgeParams, DocumentClass)
            If rmDocumentClass.Rows.Count = 1 Then
                MailResp.AlvinexCost = rmDocumentClass(0)("AlvinexMargin")
            Else
                MailResp.AlvinexCost = 0
            End If
            Dim alvinexTotalCost As Decimal = Math.Round((MailResp.ProviderCost + MailResp.AlvinexCost) * PaymentProcessingFee, 2)

            Dim Comment As String = "Mailing: " & Recipient.LastName & ", " & Recipient.FirstName & " - " & RentManagerLetterName & " - " & DocumentClass
            MailResp.AlvinexBillDetail = New BillDetail()
            With MailResp.AlvinexBillDetail
                .AccountID = AlvinexBillVendorID
                .Amount = alvinexTotalCost
                .BillDetailID = -1
                .BillID = -1
                .Comment = Comment
                .GLAccountID = AlvinexBillGLAccountID
                .PropertyID = AlvinexBillPropertyID
                .UnitID = AlvinexBillUnitID
                .Is1099 = False
            End With

            Dim Today As Date = DateTime.Now
            MailResp.AlvinexInvoiceDetail = New InvoiceDetail()
            With MailResp.AlvinexInvoiceDetail
                .InvoiceID = -1
                .InvoiceDetailID = -1
                .AccountID = ClientID
                .ChargeTypeID = AlvinexInvoiceChargeTypeID
                .Comment = Comment
                .InventoryItemID = -1
                .PropertyID = AlvinexInvoicePropertyID
                .Quantity = 1
                .UnitCost = alvinexTotalCost
            End With
        Else
            MailResp.Status = MailResponse.MailResponseStatus.SubmitJobFailed
            MailResp.ErrorMessage = respSubmit.ErrorMessage
        End If
        Return MailResp
    End Function

    ''' <summary>
    ''' Estimates the price of sending one letter to every recipient in RecipientList. It merges the
    ''' letter for the first recipient only, counts the PDF's pages and asks the provider for a
    ''' quote using that page count and the recipient count, then adds the document class margin
    ''' looked up by ID. ReturnCode names the step that stopped it: -4 no recipients, -1 merge, -2
    ''' quote, -3 document class, 0 success.
    ''' </summary>
    Public Function GetMailingCostEstimate(ByVal BridgeParams As DbBridgeConnectionParams, ByVal RentManagerRestURL As String, ByVal APIToken As String, ByVal C2MRestURL As String, ByVal C2MUserID As String, ByVal C2MPassword As String, ByVal RentManagerLetterID As Integer, ByVal RecipientList As List(Of LetterRecipients), ByVal DocumentClassID As Integer, ByVal DocumentClass As String, ByVal Layout As String, ByVal ProductionTime As String, ByVal Envelope As String, ByVal Color As String, ByVal PaperType As String, ByVal PrintOption As String, ByVal MailClass As String, ByVal PaymentType As String) As MailCostModel
        Dim c2mJob As New C2MJob.job
        Dim respCost As PFDataResponse
        Dim letters As New Letters
        Dim mailCostModel As New MailCostModel
        Dim recipientCount As Integer = RecipientList.Count
        ' This early return leaves recipientCount at 1 or more, which the division in
        ' PerRecipientCost below relies on.
        If recipientCount <= 0 Then
            mailCostModel.ReturnCode = -4
            mailCostModel.ErrorMessage = "Must have at least one recipient for the mailing."
            Return mailCostModel
        End If
        ' The first recipient's page count is used for the whole mailing, so every recipient is
        ' priced as if their letter had that many pages.
        Dim letterList As New List(Of LetterRecipients) From {
            RecipientList(0)
        }
        ' Asks for the merged PDF as a stream this time, because only the page count is needed and
        ' nothing is written to disk.
        Dim respLetter As PFDataResponse = letters.GetMergedLetter(RentManagerRestURL, APIToken, letterList, RentManagerLetterID, RentManagerAPIHelper.GetOptionsReturnType.ReturnTypePDFStream)
        If respLetter.ReturnCode <> 0 Then
            mailCostModel.ReturnCode = -1
            mailCostModel.ErrorMessage = respLetter.ErrorMessage
            Return mailCostModel
        End If
        Dim pdfStream As New System.IO.MemoryStream
        Dim sw As New System.IO.StreamWriter(pdfStream)
        sw.Write(respLetter.ReturnDataAsString)
        sw.Flush()
        ' Rewinds the stream after writing so PdfReader starts at the first byte instead of at the
        ' end.
        pdfStream.Position = 0

        Using pdfReader As New PdfReader(pdfStream)
            Dim pdfDoc As New PdfDocument(pdfReader)
            ' DocumentPageCount is an Integer, so the page-count string is converted back on
            ' assignment before it goes into the quote request.
            mailCostModel.DocumentPageCount = pdfDoc.GetNumberOfPages.ToString
        End Using
        ' The provider credentials are sent as Base64 of "user:password", the Basic authentication
        ' form, with the text encoded as UTF-8.
        Dim base64AuthInfo As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(C2MUserID & ":" & C2MPassword))
        ' Sends the Base64 credentials built just above rather than a ready-made AuthInfo string
        ' like the other provider calls in this class.
        respCost = c2mJob.GetCostEstimate(C2MRestURL, base64AuthInfo, DocumentClass, Layout, ProductionTime, Envelope, Color, PaperType, PrintOption, MailClass, recipientCount, 0, 0, mailCostModel.DocumentPageCount, PaymentType)
        If respCost.Click2MailStatus <> 0 Then
            mailCostModel.ReturnCode = -2
            mailCostModel.ErrorMessage = respCost.ErrorMessage
            Return mailCostModel
        End If
        Dim xmlCost As New XmlDocument
        xmlCost.LoadXml(respCost.ReturnDataAsXML)
        ' Adds four amounts read by position: in the second top-level node, the last child of each
        ' of its children at indexes 2, 3, 4 and 5. The formulas below treat the sum as the cost
        ' of the whole mailing; if the quote XML gains, loses or reorders nodes, these indexes
        ' read other values or throw.
        Dim c2mPerPieceCost As Decimal = Convert.ToDecimal(xmlCost.ChildNodes.Item(1).ChildNodes.Item(2).LastChild.InnerXml) + Convert.ToDecimal(xmlCost.ChildNodes.Item(1).ChildNodes.Item(3).LastChild.InnerXml) + Convert.ToDecimal(xmlCost.ChildNodes.Item(1).ChildNodes.Item(4).LastChild.InnerXml) + Convert.ToDecimal(xmlCost.ChildNodes.Item(1).ChildNodes.Item(5).LastChild.InnerXml)
        Dim c2mDocumentClass As New C2MDocumentClass
        ' Looks the class up by DocumentClassID, while SendMail and GetJobCost look it up by name;
        ' the margin from that row is added once per recipient.
        Dim dt As DataTable = c2mDocumentClass.GetDocumentClass(BridgeParams, DocumentClassID)
        If dt.Rows.Count <> 1 Then
            mailCostModel.ReturnCode = -3
            mailCostModel.ErrorMessage = "Could not get Document Class."
            Return mailCostModel
        End If
        Dim alvinexMargin = dt(0)("AlvinexMargin")
        ' Total = (quote rounded to cents + recipients × margin) × PaymentProcessingFee, rounded
        ' to cents. Example: quote 12.00, 10 recipients, margin 0.10: (12.00 + 1.00) × 1.011 =
        ' 13.143, which gives 13.14.
        mailCostModel.TotalCost = Math.Round((Math.Round(c2mPerPieceCost, 2) + (recipientCount * alvinexMargin)) * PaymentProcessingFee, 2)
        ' Per recipient = (quote rounded, divided by the count and rounded again, + margin) × fee,
        ' rounded. Same example: 12.00 / 10 = 1.20, + 0.10 = 1.30, × 1.011 = 1.3143, which gives
        ' 1.31. Because each step rounds on its own, ten times this figure (13.10) can differ from
        ' TotalCost (13.14).
        mailCostModel.PerRecipientCost = Math.Round((Math.Round(Math.Round(c2mPerPieceCost, 2) / recipientCount, 2) + alvinexMargin) * PaymentProcessingFee, 2)
        mailCostModel.ReturnCode = 0
        mailCostModel.ErrorMessage = String.Empty
        Return mailCostModel
    End Function

    ''' <summary>
    ''' This function generates the charges for the input bill.  The charges are set up so that the amount charged to the bill charges exactly matches the amount
    ''' charged to the client.  The ChargeClient function is typically called once a vendor service payment is received, since that payment will likely cover multiple jobs.
    ''' </summary>
    ''' <param name="ClientRentManagerAccountID"></param>
    ''' <param name="RentManagerRestURL"></param>
    ''' <param name="APIToken"></param>
    ''' <param name="AlvinexVendorID"></param>
    ''' <param name="AccountType"></param>
    ''' <param name="DocumentClass"></param>
    ''' <param name="Layout"></param>
    ''' <param name="ProductionTime"></param>
    ''' <param name="Envelope"></param>
    ''' <param name="Color"></param>
    ''' <param name="PaperType"></param>
    ''' <param name="PrintOption"></param>
    ''' <param name="MailClass"></param>
    ''' <param name="BillPayMethod"></param>
    ''' <param name="DefaultBankOption"></param>
    ''' <param name="TermID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ChargeClient(ByVal ClientRentManagerAccountID As Integer, ByVal RentManagerRestURL As String, ByVal APIToken As String, ByRef AlvinexBill As Bill, ByRef AlvinexInvoice As Invoice, ByVal AlvinexVendorID As Integer, ByVal AccountType As String, ByVal DocumentClass As String, ByVal Layout As String, ByVal ProductionTime As String, ByVal Envelope As String, ByVal Color As String, ByVal PaperType As String, ByVal PrintOption As String, ByVal MailClass As String, ByVal BillPayMethod As String, ByVal DefaultBankOption As String, ByVal TermID As Integer, ByVal AlvinexRentManagerRestURL As String, ByVal uam As RentManagerUserAuthorizationModel, ByVal AlvinexPropertyID As Integer) As List(Of PFDataResponse)
        ' On a normal return Responses holds two entries in fixed order: the invoice result first
        ' and the bill result second, each added whatever its ReturnCode.
        Dim Responses As New List(Of PFDataResponse)
        Dim Today As Date = DateTime.Now

        ' The invoice header is passed ByRef and filled in place, so the caller's Invoice object
        ' changes; its details are not touched here.
        AlvinexInvoice.InvoiceID = -1
        AlvinexInvoice.AccountID = ClientRentManagerAccountID
        AlvinexInvoice.PropertyID = AlvinexPropertyID
        AlvinexInvoice.InvoiceDate = DateTime.Today
        AlvinexInvoice.DueDate = DateTime.Today
        AlvinexInvoice.TermID = -1
        ' AlvinexBill.BillDetails must already be filled, because its count sets the wording.
        ' Example: 3 details give "3 Mailings: " followed by the eight print options, and 1 gives
        ' "1 Mailing: ". A Nothing list throws here, before anything is created.
        AlvinexInvoice.Comment = AlvinexBill.BillDetails.Count.ToString() & " Mailing" & If(AlvinexBill.BillDetails.Count = 1, String.Empty, "s") & ": " & DocumentClass & ", " & Layout & ", " & ProductionTime & ", " & Envelope & ", " & Color & ", " & PaperType & ", " & PrintOption & ", " & MailClass
        Dim security As New Security
        ' The invoice goes to the Alvinex Rent Manager URL with a token from a user sign-in. The
        ' bill uses RentManagerRestURL and APIToken instead.
        Dim SecurityToke As String = security.AuthenticateRentManagerUser(AlvinexRentManagerRestURL, uam.LocationID, uam.UserName, uam.Password)
        Dim respInvoice As PFDataResponse = AlvinexInvoice.Create(AlvinexRentManagerRestURL, SecurityToke)
        Responses.Add(respInvoice)
        Dim AlvinexInvoiceID As Integer
        ' If invoice creation fails, AlvinexInvoiceID stays 0 and the bill is still created with
        ' Reference "0". The first response in the list tells the caller which case occurred.
        If respInvoice.ReturnCode = 0 Then
            ' The new invoice id is taken from the first element of the JSON list returned by
            ' Create; an empty list would throw at this point.
            Dim ListofInvoices As List(Of Invoice) = JsonConvert.DeserializeObject(Of List(Of Invoice))(respInvoice.ReturnDataAsJSON)
            AlvinexInvoiceID = ListofInvoices(0).InvoiceID
        End If

        ' The bill header is also ByRef; it gets the vendor, the invoice's comment, and today's
        ' date as its due, post and transaction dates.
        AlvinexBill.AccountID = AlvinexVendorID
        AlvinexBill.AccountType = AccountType
        AlvinexBill.Comment = AlvinexInvoice.Comment
        AlvinexBill.DefaultBankOption = DefaultBankOption
        AlvinexBill.DueDate = DateTime.Today
        AlvinexBill.PostDate = DateTime.Today
        AlvinexBill.TransactionDate = DateTime.Today
        AlvinexBill.ID = -1
        AlvinexBill.PayMethod = BillPayMethod
        ' The bill's Reference holds the invoice id as text; for example, invoice 5012 gives
        ' Reference "5012".
        AlvinexBill.Reference = AlvinexInvoiceID.ToString
        AlvinexBill.TermID = TermID
        Dim respBill As PFDataResponse = AlvinexBill.Create(RentManagerRestURL, APIToken, True)
        Responses.Add(respBill)
        Return Responses
    End Function

    ''' <summary>
    ''' Maps each status to display text. GetJobFailed and GetClientFailed have no Case, so they
    ''' return "Unknown Mail Response Status", like any unlisted value.
    ''' </summary>
    Public Function ConvertMailResponseStatusToString(ByVal Response As MailResponse.MailResponseStatus) As String
        Select Case Response
            Case MailResponse.MailResponseStatus.Success
                Return "Success"
            Case MailResponse.MailResponseStatus.SubmitJobFailed
                Return "Submit Job Failed"
            Case MailResponse.MailResponseStatus.CreateJobFailed
                Return "Create Job Failed"
            Case MailResponse.MailResponseStatus.CreateAddressListFailed
                Return "Create Address List Failed"
            Case MailResponse.MailResponseStatus.CreateDocumentFailed
                Return "Create Document Failed"
            Case MailResponse.MailResponseStatus.CreateLocalFileFailed
                Return "Create Local File Failed"
            Case MailResponse.MailResponseStatus.GenerateLetterFailed
                Return "Generate Letter Failed"
            Case Else
                Return "Unknown Mail Response Status"
        End Select
    End Function

    ''' <summary>
    ''' Result of SendMail and SendMailAsync. Every return path sets Status and ErrorMessage;
    ''' AddressListID is set once the address list exists, and the costs, JobID and both detail
    ''' objects are set only after a successful submit.
    ''' </summary>
    Public Class MailResponse
        ''' <summary>
        ''' The members after Success take the implicit values 1 to 8 in declaration order, so
        ''' inserting or reordering members changes the numbers of every member after the change.
        ''' </summary>
        Public Enum MailResponseStatus
            Success = 0
            SubmitJobFailed
            CreateJobFailed
            CreateAddressListFailed
            GetJobFailed
            CreateDocumentFailed
            CreateLocalFileFailed
            GenerateLetterFailed
            GetClientFailed
        End Enum

        Public Property Status As MailResponseStatus
        Public Property ErrorMessage As String
        Public Property ProviderCost As Decimal
        ''' <summary>
        ''' The document class margin for one mailing, or 0 when the class lookup does not find
        ''' exactly one row; it is added before the fee is applied.
        ''' </summary>
        Public Property AlvinexCost As Decimal
        Public Property JobID As Integer
        Public Property AddressListID As Integer

        Public Property AlvinexBillDetail As BillDetail
        Public Property AlvinexInvoiceDetail As InvoiceDetail
    End Class

    ''' <summary>
    ''' Class to store the results of the GetMailingCostEstimate function.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MailCostModel
        ''' <summary>
        ''' 0 means success; GetMailingCostEstimate uses negative values to name the failing step,
        ''' while GetJobCost copies the provider's ReturnCode or uses -1.
        ''' </summary>
        Public Property ReturnCode As Integer
        Public Property ErrorMessage As String
        ''' <summary>
        ''' Set only by GetMailingCostEstimate; GetJobCost fills TotalCost alone and leaves
        ''' PerRecipientCost and this at 0.
        ''' </summary>
        Public Property DocumentPageCount As Integer
        Public Property PerRecipientCost As Decimal
        Public Property TotalCost As Decimal
    End Class

    ''' <summary>
    ''' Prefixes for generated PDF file names; AffidavitFileNamePrefix begins the file name built in
    ''' GenerateMailProcessedAffidavit.
    ''' </summary>
    Public Const ConfirmationOfMailingFileNamePrefix = "COM"
    Public Const AffidavitFileNamePrefix = "Affidavit"

    ''' <summary>
    ''' Writes a one-page PDF affidavit for one mailed piece into FileStorageDirectoryPath and
    ''' returns its full path. Only the client's company name is looked up; every mailing and
    ''' address value comes from the parameters, so nothing is fetched from the provider.
    ''' </summary>
    Public Function GenerateMailProcessedAffidavit(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal C2MDocumentName As String, ByVal C2MDocumentClass As String, ByVal C2MMailClass As String, ByVal JobName As String, ByVal MailToName As String, ByVal MailToAddress As String, ByVal MailToCity As String, ByVal MailToState As String, ByVal MailToZIP As String, ByVal SubmittedDateTime As DateTime, ByVal MailingDate As Date, ByVal FileStorageDirectoryPath As String) As String
        'Generating PDF affidavit
        If Not IO.Directory.Exists(FileStorageDirectoryPath) Then
            IO.Directory.CreateDirectory(FileStorageDirectoryPath)
        End If
        ' Joins the prefix, document name, recipient name and submission time to the second, then
        ' cleans the result with ToLocalFileName. Example: "Doc 1/2" mailed to "A B" gives
        ' "Affidavit-Doc 1_2-A B-<yyyyMMddHHmmss>.pdf".
        Dim pdfFileName As String = ToLocalFileName(AffidavitFileNamePrefix & "-" & C2MDocumentName & "-" & MailToName & "-" & SubmittedDateTime.ToString("yyyyMMddHHmmss") & ".pdf")
        Dim pdfFullPath As String = IO.Path.Combine(FileStorageDirectoryPath, pdfFileName)
        Dim clientName As String
        Dim client As New Client
        Dim clientRecords As DataTable = client.GetClient(BridgeParams, ClientID)
        ' Unlike SendMail, a missing or duplicated client row does not stop the document; the
        ' attestation sentence is written with an empty company name.
        If clientRecords.Rows.Count = 1 Then
            clientName = clientRecords(0)("CompanyName")
        Else
            clientName = String.Empty
        End If

        ' The writer opens the output file at once; document.Close at the end closes the
        ' PdfDocument and writer and completes the file, so it must run before the path is
        ' returned.
        Dim objPDFDocument As New PdfWriter(pdfFullPath)
        Dim pdfDoc As New PdfDocument(objPDFDocument)
        'Opens a new page in the PDF file
        pdfDoc.AddNewPage()

        Dim document As New Document(pdfDoc)


        'Adds logo
        Using logoStream As Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("RenriBex.Alvinex_Logo.jpg"), ms As New IO.MemoryStream
            ' The logo comes from an embedded resource named by the root namespace and the file
            ' name; if the name does not match, GetManifestResourceStream returns Nothing and
            ' CopyTo throws before the file is complete.
            logoStream.CopyTo(ms)
            Dim img As ImageData = ImageDataFactory.Create(ms.ToArray())
            Dim logo As New iText.Layout.Element.Image(img)
            logo.SetBackgroundColor(ColorConstants.BLACK)
            logo.SetWidth(100)
            logo.SetHorizontalAlignment(HorizontalAlignment.LEFT)
            document.Add(logo)
        End Using
        ' Add return address
        Dim p As New Paragraph("100 Sample Street" & Environment.NewLine & "Anytown, ST 00000" & Environment.NewLine & Environment.NewLine)
        document.Add(p)

        ' Add the current date
        p = New Paragraph(Date.Today.ToString("MMMM d, yyyy") & Environment.NewLine & Environment.NewLine & Environment.NewLine & Environment.NewLine)
        ' The date line uses today's date, not SubmittedDateTime or MailingDate, with the month
        ' name taken from the current culture.
        document.Add(p)

        'Add "To Whom It May Concern:"
        p = New Paragraph("To Whom It May Concern:" & Environment.NewLine & Environment.NewLine)
        document.Add(p)

        'Add "this affidavit..."
        p = New Paragraph("By this affidavit, we attest that our customer, " & clientName & ", did enter and mail through PropertyFuze a mailing of the following description and detail:" & Environment.NewLine & Environment.NewLine)
        document.Add(p)


        ' Two columns, 125 and 400 points wide, shared by both tables in the affidavit.
        Dim columnsWidth As Single() = {125, 400}

        Dim table As New Table(columnsWidth)

        Dim itextHelper As New ITextHelper

        ' Each AddCellToTable call fills the next cell from left to right, so calls come in
        ' label/value pairs; an odd number of calls would shift every later pair across the
        ' columns.
        itextHelper.AddCellToTable(table, "Document:", -1)
        itextHelper.AddCellToTable(table, C2MDocumentName, -1)
        itextHelper.AddCellToTable(table, "Mailing Type:", -1)
        itextHelper.AddCellToTable(table, C2MDocumentClass, -1)
        itextHelper.AddCellToTable(table, "Mail Class:", -1)
        itextHelper.AddCellToTable(table, C2MMailClass, -1)

        itextHelper.AddCellToTable(table, "Job #:", -1)
        itextHelper.AddCellToTable(table, JobName, -1)
        itextHelper.AddCellToTable(table, "Submitted:", -1)
        ' SubmittedDateTime uses the current culture's default format, while MailingDate is fixed
        ' to M/d/yyyy.
        itextHelper.AddCellToTable(table, SubmittedDateTime.ToString, -1)
        itextHelper.AddCellToTable(table, "Mailing Date:", -1)
        itextHelper.AddCellToTable(table, MailingDate.ToString("M/d/yyyy"), -1)
        document.Add(table)

        p = New Paragraph(Environment.NewLine & "The above document was mailed to the following address: " & Environment.NewLine & Environment.NewLine)
        document.Add(p)

        table = New Table(columnsWidth)
        itextHelper.AddCellToTable(table, "Name:", -1)
        itextHelper.AddCellToTable(table, MailToName, -1)
        itextHelper.AddCellToTable(table, "Address:", -1)
        itextHelper.AddCellToTable(table, MailToAddress & Environment.NewLine & MailToCity & ", " & MailToState & " " & MailToZIP, -1)
        document.Add(table)

        p = New Paragraph(Environment.NewLine & "Alvinex automatically generates this affidavit so notarization is not available.")
        document.Add(p)
        document.Close()
        Return pdfFullPath
    End Function

    ' This function creates a Confirmation of Mailing in PDF format for the input job.
    ' It returns the full path of the file created.
    Public Function GenerateConfirmationOfMailing(ByVal RestURL As String, ByVal AuthInfo As String, ByVal JobID As Integer, ByVal FileStorageDirectoryPath As String) As String
        ' Builds the confirmation from provider data alone, and each lookup feeds the next. The
        ' job record's addressList name finds the address list, the first list found gives the id
        ' whose addresses are read, and the job's tracking events fill the last table.
        Dim track As New C2MJob.tracking
        ' Asks for the job's tracking rows with the "IMB" type; their dateTime, status and
        ' statusLocation columns fill the table at the end of the document.
        Dim dtTracking As DataTable = track.GetTrackingForJob(RestURL, AuthInfo, JobID, "IMB", True)
        Dim job As New C2MJob.job
        Dim respJobInfo As PFDataResponse = job.GetJobInfo(RestURL, AuthInfo, JobID)
        Dim XMLHelper As New XMLHelper
        Dim jobInfo As C2MJob.job = XMLHelper.Deserialize(Of C2MJob.job)(respJobInfo.ReturnDataAsXML)
        Dim addressList As New C2MAddressList.addressList
        ' Finds address lists by the job's addressList name and keeps the first list returned.
        Dim listsFromGetListFromName As AddressListForGetAddressListFromName.addressLists = XMLHelper.Deserialize(Of AddressListForGetAddressListFromName.addressLists)(addressList.GetAddressListFromName(RestURL, AuthInfo, jobInfo.addressList, 2, 0).ReturnDataAsXML)
        ' Reads the addresses of that list; only addressListForID.address is used for the
        ' recipient section.
        Dim addressListForID As C2MAddressForGetAddressList.addresses = XMLHelper.Deserialize(Of C2MAddressForGetAddressList.addresses)(addressList.GetAddressList(RestURL, AuthInfo, listsFromGetListFromName.lists(0).id, String.Empty).ReturnDataAsXML)
        ' Create PDF Here
        If Not IO.Directory.Exists(FileStorageDirectoryPath) Then
            IO.Directory.CreateDirectory(FileStorageDirectoryPath)
        End If
        ' The name depends only on JobID, so repeating the call for one job writes to the same
        ' path again.
        Dim pdfFileName As String = "Affidavit-" & JobID.ToString() & ".pdf"
        Dim pdfFullPath As String = IO.Path.Combine(FileStorageDirectoryPath, pdfFileName)
        Dim pdfWriter As New PdfWriter(pdfFullPath)
        Dim pdfDoc As New PdfDocument(pdfWriter)
        'Opens a new page in the PDF file
        pdfDoc.AddNewPage()

        Dim document As New Document(pdfDoc)

        'Adds logo
        Using logoStream As Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("RenriBex.Alvinex_LanviVia_Logo_RGB_medres.png"), ms As New IO.MemoryStream
            ' Uses a different embedded logo from the affidavit, drawn on white; the same rule on
            ' resource names applies.
            logoStream.CopyTo(ms)
            Dim img As ImageData = ImageDataFactory.Create(ms.ToArray())
            Dim logo As New iText.Layout.Element.Image(img)
            logo.SetBackgroundColor(ColorConstants.WHITE)
            logo.SetWidth(100)
            logo.SetHorizontalAlignment(HorizontalAlignment.LEFT)
            document.Add(logo)
        End Using


        ' Add Confirmation of Mailing to header
        Dim p As New Paragraph("Confirmation of Mailing")
        p.SetTextAlignment(TextAlignment.CENTER)
        ' Helvetica-Bold is one of the standard PDF fonts, so it is created by name without a font
        ' file and reused for every heading.
        Dim boldFont = PdfFontFactory.CreateFont("Helvetica-Bold")
        p.SetFont(boldFont)
        p.SetFixedLeading(0)
        document.Add(p)

        ' Add "created on" portion
        Dim text As String = "Created on "
        Dim Today As Date = DateTime.Now
        p = New Paragraph(text & Today.ToString("yyyy-MM-dd h:mm:ss") & Environment.NewLine & Environment.NewLine)
        p.SetTextAlignment(TextAlignment.CENTER)
        p.SetFixedLeading(11)
        document.Add(p)

        ' Add top paragraph
        Dim text1 As String = "The purpose of this Confirmation of Mailing is to show the mail piece identified by the IMB number below has been delivered to the United States Postal Service for mailing.  In no way does the Confirmation of Mailing guarantee delivery to the recipient."
        p = New Paragraph(text1 & Environment.NewLine & Environment.NewLine)
        document.Add(p)

        ' Add order information table
        p = New Paragraph("ORDER INFORMATION")
        p.SetFont(boldFont)
        document.Add(p)
        Dim columnsWidth As Single() = {125, 300}
        Dim table As New Table(columnsWidth)
        Dim strHelper As New StringHelper
        Dim itextHelper As New ITextHelper
        itextHelper.AddCellToTable(table, "Mailing Type:", 10)
        itextHelper.AddCellToTable(table, jobInfo.documentClass, 10)
        itextHelper.AddCellToTable(table, "Mail Class:", 10)
        itextHelper.AddCellToTable(table, jobInfo.mailClass, 10)
        itextHelper.AddCellToTable(table, "Job #:", 10)
        itextHelper.AddCellToTable(table, jobInfo.id, 10)
        itextHelper.AddCellToTable(table, "Document:", 10)
        ' Cuts the Document value out of the job's addressList name, with ';' between pairs and
        ' '=' between key and value: the Project=...;Document=...;Recipient=... layout that
        ' SendMail gives that name.
        itextHelper.AddCellToTable(table, strHelper.GetValueForKey(jobInfo.addressList, "Document", ";", "="), 10)
        itextHelper.AddCellToTable(table, "Submitted:", 10)
        itextHelper.AddCellToTable(table, jobInfo.submittedDate, 10)
        document.Add(table)

        ' Add recipient information table
        p = New Paragraph(Environment.NewLine & "RECIPIENT INFORMATION" & Environment.NewLine)
        p.SetFont(boldFont)
        document.Add(p)
        table = New Table(columnsWidth)
        itextHelper.AddCellToTable(table, "Name:", 10)
        itextHelper.AddCellToTable(table, addressListForID.address.name, 10)
        itextHelper.AddCellToTable(table, "Address:", 10)
        ' Address2 is added on its own line only when it is not empty.
        itextHelper.AddCellToTable(table, addressListForID.address.address1 & If(addressListForID.address.address2.Length > 0, Environment.NewLine & addressListForID.address.address2, String.Empty), 10)
        itextHelper.AddCellToTable(table, "City/State/Zip:", 10)
        itextHelper.AddCellToTable(table, addressListForID.address.city & ", " & addressListForID.address.state & " " & addressListForID.address.postalCode, 10)
        document.Add(table)

        ' The heading shows the barcode of the job's first tracking entry, or "None" when the job
        ' has no tracking entries.
        p = New Paragraph(Environment.NewLine & "USPS INFORMED VISIBILITY SCAN TRACING - IMB# " & If(jobInfo.tracking IsNot Nothing AndAlso jobInfo.tracking.Count > 0, jobInfo.tracking(0).barCode & Environment.NewLine, "None" & Environment.NewLine))
        p.SetFont(boldFont)
        document.Add(p)

        ' Three columns of 165, 280 and 105 points for date/time, status and location; the header
        ' row is added as ordinary cells before the data rows.
        Dim trackingColumnsWidth As Single() = {165, 280, 105}
        table = New Table(trackingColumnsWidth)
        itextHelper.AddCellToTable(table, "Date/Time", 10)
        itextHelper.AddCellToTable(table, "Status", 10)
        itextHelper.AddCellToTable(table, "Location", 10)
        ' Adds one table row per tracking row, in the order the DataTable holds them; with no rows
        ' the table holds only its header cells.
        For Each trackingRow In dtTracking.Rows
            itextHelper.AddCellToTable(table, trackingRow("dateTime"), 10)
            itextHelper.AddCellToTable(table, trackingRow("status"), 10)
            itextHelper.AddCellToTable(table, trackingRow("statusLocation"), 10)
        Next
        document.Add(table)

        Dim textY As String = "Alvinex LLC relies on third parties to assist us in processing and sending USPS mail.  Alvinex LLC has no control over the timeliness or whether the intended recipients of mail processed through LanviVia receive any communication sent.  Under no circumstances whatsoever shall either party be responsible to the other party for any incidental, special, consequential, or indirect damages of any kind whatsoever, provided the party against whom the damages are claimed has not acted in bad faith or engaged in willful misconduct."
        p = New Paragraph(Environment.NewLine & textY)
        p.SetFontSize(8)
        document.Add(p)

        document.Close()

        Return pdfFullPath

    End Function

    ''' <summary>
    ''' Reads the provider's cost for a submitted job and adds the document class margin looked up
    ''' by name. Unlike the estimate, the result is not multiplied by PaymentProcessingFee or
    ''' rounded: a provider cost of 1.50 and a margin of 0.25 give TotalCost 1.75. On success
    ''' ReturnCode is never assigned and keeps its default of 0.
    ''' </summary>
    Public Function GetJobCost(ByVal BridgeParams As DbBridgeConnectionParams, ByVal RestURL As String, ByVal AuthInfo As String, ByVal JobID As Integer, ByVal DocumentClass As String, ByVal PaymentType As String, Optional ByVal GetDetails As Boolean = False) As MailCostModel
        Dim job As New C2MJob.job
        Dim mailCostModel As New MailCostModel
        Dim respCost As PFDataResponse = job.GetJobCost(RestURL, AuthInfo, JobID, PaymentType, GetDetails)
        If respCost.Click2MailStatus <> 0 Then
            ' Failure is decided by Click2MailStatus, but the code reported is the response's
            ' ReturnCode.
            mailCostModel.ReturnCode = respCost.ReturnCode
            mailCostModel.ErrorMessage = respCost.ErrorMessage
            Return mailCostModel
        End If
        Dim xmlCost As New XmlDocument
        xmlCost.LoadXml(respCost.ReturnDataAsXML)
        ' Reads one amount by position: the fourth child of the second top-level node in the cost
        ' XML.
        Dim c2mPerPieceCost As Decimal = Convert.ToDecimal(xmlCost.ChildNodes.Item(1).ChildNodes.Item(3).InnerXml)
        Dim c2mDocumentClass As New C2MDocumentClass
        Dim dt As DataTable = c2mDocumentClass.GetDocumentClassFromName(BridgeParams, DocumentClass)
        If dt.Rows.Count <> 1 Then
            mailCostModel.ReturnCode = -1
            mailCostModel.ErrorMessage = "Could Not retrieve Document Class."
            Return mailCostModel
        End If
        Dim alvinexMargin = dt(0)("AlvinexMargin")
        mailCostModel.TotalCost = c2mPerPieceCost + alvinexMargin
        Return mailCostModel
    End Function

    ''' <summary>
    ''' Per-client totals for a date range: the C2M fields come from provider jobs, and the RM
    ''' fields come from invoice details and credit allocations. In the query that fills it, each
    ''' Net field reads the two fields set just before it in the same initializer, so those lines
    ''' must stay after their inputs. Example: RMRevenue 25.30 and RMRevenueCredited 2.53 give
    ''' RMRevenueNet 22.77.
    ''' </summary>
    Public Class MailingsByClientSummaryModel
        Public Property AccountID As Integer
        Public Property CompanyName As String
        Public Property C2MCount As Integer
        Public Property C2MCountCanceled As Integer
        Public Property C2MCountNet As Integer
        Public Property C2MCost As Decimal
        Public Property C2MCostCanceled As Decimal
        Public Property C2MCostNet As Decimal
        Public Property RMCount As Integer
        Public Property RMCountCredited As Integer
        Public Property RMCountNet As Integer
        Public Property RMRevenue As Decimal
        Public Property RMRevenueCredited As Decimal
        Public Property RMRevenueNet As Decimal
    End Class

    ''' <summary>
    ''' Builds one summary row per client that had provider jobs in the range. The final query
    ''' starts from the job groups and left-joins the invoice and credit groups on AccountID, so a
    ''' client with invoices or credits but no jobs in the range is left out, and missing invoice or
    ''' credit data becomes 0. Each side is grouped by account first, so a job group matches at most
    ''' one invoice group and one credit group.
    ''' </summary>
    Public Function GetJobAndInvoiceSummaryByClient(ByVal RentManagerRestURL As String, ByVal APIToken As String, ByVal C2MRestURL As String, ByVal AuthInfo As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal AlvinexMailChargeTypeID As Integer) As List(Of MailingsByClientSummaryModel)

        ' Get all alvinex RM charges for the input date range
        Dim invoiceSource As New Invoice
        ' Fetches tenant invoices in the range, paid and unpaid, with their details; the filter on
        ' AlvinexMailChargeTypeID is applied later, to the details.
        Dim CallResp = invoiceSource.GetInvoices(RentManagerRestURL, APIToken, New Invoice.InvoiceFilterParameters With {.AccountType = RentManagerAPIHelper.EntityType.EntityTypeTenant,
                                                                                                                         .FromDate = StartDate,
                                                                                                                         .ToDate = EndDate,
                                                                                                                         .IncludeInvoiceDetails = True,
                                                                                                                         .PaidStatus = Invoice.InvoicePaidStatus.Both})

        Dim creditSource As New Credit
        ' Credits are filtered to the mail charge type in the request itself, and their allocation
        ' info is included because the credit totals are built from it.
        Dim CallCreditsResp = creditSource.GetCredits(RentManagerRestURL, APIToken, New Credit.CreditFilterParameters With {.FromDate = StartDate,
                                                                                                                          .ToDate = EndDate,
                                                                                                                          .IncludeAllocationInfo = True,
                                                                                                                          .ChargeTypeIDs = New List(Of Integer) From {AlvinexMailChargeTypeID}})

        ' Get all the C2M Mailing jobs for the input date range
        Dim c2mJob As New C2MJob.job
        ' Jobs come back as a DataTable joined with client data; the grouping reads
        ' RentManagerAccountID, CompanyName, jobStatus and jobCost, and Field(Of Integer) or
        ' Field(Of Decimal) throws if one of those value columns holds DBNull.
        Dim dtJobs As DataTable = c2mJob.GetJobsWithClientForDateRange(C2MRestURL, AuthInfo, BridgeParams, StartDate, EndDate, -1, True, False, False)

        ' Jobs are grouped by the pair of account id and company name, so one account listed under
        ' two company names gives two summary rows, each joined to the same invoice and credit
        ' totals. A job counts as canceled only when jobStatus is exactly "Canceled"; for example,
        ' 10 jobs with 2 canceled give C2MCount 10 and C2MCountNet 8.
        Dim rmInvoice As List(Of Invoice) = CallResp.ValueListOrEmpty
        ' Credits are counted per allocation, not per credit: a credit split over two allocations
        ' adds 2 to RMCountCredited and both amounts to RMRevenueCredited. Invoices likewise count
        ' matching detail lines, not whole invoices.
        Dim rmCredit As List(Of Credit) = CallCreditsResp.ValueListOrEmpty

        ' Get job counts and sums by client
        Dim jobsByClient = dtJobs.AsEnumerable() _
                                 .GroupBy(Function(x) New With {Key .AccountID = x.Field(Of Integer)("RentManagerAccountID"),
                                                                Key .CompanyName = x.Field(Of String)("CompanyName")}) _
                                 .Select(Function(g) New With {g.Key.AccountID,
                                                               g.Key.CompanyName,
                                                               .C2MCount = g.Count(),
                                                               .C2MCanceledCount = g.Where(Function(x) x.Field(Of String)("jobStatus") = "Canceled").Count(),
                                                               .C2MCanceledSum = g.Where(Function(x) x.Field(Of String)("jobStatus") = "Canceled").Sum(Function(t) t.Field(Of Decimal)("jobCost")),
                                                               .C2MSum = g.Sum(Function(t) t.Field(Of Decimal)("jobCost"))}) _
                                 .ToList()

        ' Get invoice counts and sums by client
        Dim invoicesByClient = rmInvoice.SelectMany(Function(inv) inv.InvoiceDetails,
                                                    Function(inv, invdtl) New With {inv.AccountID,
                                                                                    invdtl.ChargeTypeID,
                                                                                    invdtl.TotalPrice}) _
                                        .Where(Function(x) x.ChargeTypeID = AlvinexMailChargeTypeID) _
                                        .GroupBy(Function(x) x.AccountID) _
                                        .Select(Function(g) New With {.AccountID = g.Key,
                                                                      .RMCount = g.Count(),
                                                                      .RMSum = g.Sum(Function(t) t.TotalPrice)}) _
                                        .ToList()

        ' Get credit sums by client
        Dim creditsByClient = rmCredit.SelectMany(Function(cr) cr.Allocations,
                                                  Function(cr, crall) New With {cr.AccountID,
                                                                                crall.Amount}) _
                                      .GroupBy(Function(x) x.AccountID) _
                                      .Select(Function(g) New With {.AccountID = g.Key,
                                                                    .RMCreditCount = g.Count(),
                                                                    .RMCreditSum = g.Sum(Function(t) t.Amount)}) _
                                      .ToList()

        ' Summary Results
        Return (From job In jobsByClient
                Group Join
                    invoice In invoicesByClient
                    On job.AccountID Equals invoice.AccountID Into InvoiceFinal = Group
                Group Join
                      credit In creditsByClient
                      On job.AccountID Equals credit.AccountID Into CreditFinal = Group
                From inv In InvoiceFinal.DefaultIfEmpty()
                From cr In CreditFinal.DefaultIfEmpty()
                Select New MailingsByClientSummaryModel With {.AccountID = job.AccountID,
                                       .CompanyName = job.CompanyName,
                                       .C2MCount = job.C2MCount,
                                       .C2MCountCanceled = job.C2MCanceledCount,
                                       .C2MCountNet = .C2MCount - .C2MCountCanceled,
                                       .C2MCost = job.C2MSum,
                                       .C2MCostCanceled = job.C2MCanceledSum,
                                       .C2MCostNet = .C2MCost - .C2MCostCanceled,
                                       .RMCount = If(inv IsNot Nothing, inv.RMCount, 0),
                                       .RMCountCredited = If(cr IsNot Nothing, cr.RMCreditCount, 0),
                                       .RMCountNet = .RMCount - .RMCountCredited,
                                       .RMRevenue = If(inv IsNot Nothing, inv.RMSum, 0),
                                       .RMRevenueCredited = If(cr IsNot Nothing, cr.RMCreditSum, 0),
                                       .RMRevenueNet = .RMRevenue - .RMRevenueCredited}).ToList()


    End Function

    ''' <summary>
    ''' Replaces each character found in Path.GetInvalidFileNameChars, plus '/' and '\' on every
    ''' platform, with '_', so the length never changes. Example on Windows: "Doc: 1/2?.pdf" becomes
    ''' "Doc_ 1_2_.pdf". The ';' and '=' in letter names are kept.
    ''' </summary>
    Private Shared Function ToLocalFileName(ByVal Name As String) As String
        Dim invalidChars As Char() = IO.Path.GetInvalidFileNameChars()
        Dim sb As New StringBuilder(Name.Length)
        For Each ch As Char In Name
            sb.Append(If(Array.IndexOf(invalidChars, ch) >= 0 OrElse ch = "/"c OrElse ch = "\"c, "_"c, ch))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Multiplier applied after provider cost and margin are added, in SendMail, SendMailAsync and
    ''' GetMailingCostEstimate; it raises an amount by 1.1 percent, so 10.00 becomes 10.11.
    ''' GetJobCost does not apply it.
    ''' </summary>
    Public Const PaymentProcessingFee As Decimal = 1.011D
End Class
