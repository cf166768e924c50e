' Wraps a remote mailing-job REST API for creating, submitting, cancelling, deleting, proofing and
' pricing jobs, and for listing them. Each request method builds a path, query string or form and
' sends it through Click2MailAPIHelper. It then passes the RMAPIResponse to ProcessC2MAPIError on
' a fresh PFDataResponse, whose ReturnCode and ReturnDataAsXML the listing methods read. Listed
' XML is deserialized, mostly into this same job class, which serves both as one job and as a page
' carrying count and jobList. Each job becomes a row of the CreateJobsDatatable schema. The join
' methods add client rows from Client.GetClients, and GetOrphanedC2MJobs compares the result with
' job rows from C2MJobFromSQL.
Imports System.Net
Imports System.Collections.Specialized
Imports System.Xml
Imports System.Xml.Serialization
Imports FastMember

Namespace C2MJob

    ''' <summary>
    ''' One instance either mirrors a single job element of the API's XML or, when a listing
    ''' response is deserialized into it, acts as the page wrapper: jobList holds the jobs and count
    ''' bounds the paging loops. The request methods work only on their own locals and keep nothing
    ''' on the instance between calls, so any instance can issue them.
    ''' </summary>
    Public Class job

        Private _XMLmailingDate As String

        Public Property id As Integer
        Public Property project As String
        Public Property trackingType As String
        ''' <summary>
        ''' PopulateJobsDatatable reads Count and the first element of this list, so deserialized
        ''' jobs are expected to carry a tracking list, even an empty one. Only entry zero reaches
        ''' the table's barCode and USPS columns.
        ''' </summary>
        Public Property tracking As List(Of mailPiece)
        Public Property invoice As String
        Public Property jobStatus As String
        Public Property dateUpdated As Date
        Public Property product As String
        Public Property document As String
        Public Property addressList As String
        Public Property documentClass As String
        Public Property layout As String
        Public Property productionTime As String
        Public Property envelope As String
        Public Property color As String
        Public Property paperType As String
        Public Property printOption As String
        Public Property mailClass As String
        Public Property jobDocumentId As Integer
        Public Property jobAddressId As Integer
        Public Property addressMappingId As Integer
        Public Property submittedDate As Date
        Public Property completedDate As Date
        ''' <summary>
        ''' On a deserialized listing page, the date-range loops stop once the collected row count
        ''' reaches this value. A fresh job seeded with 1 forces the first request.
        ''' </summary>
        Public Property count As Integer

        ''' <summary>
        ''' Excluded from XML serialization so that the string property below is the only
        ''' mailingDate element the serializer sees. Code that builds rows reads this typed value
        ''' instead.
        ''' </summary>
        <XmlIgnore>
        Public Property mailingDate As Date

        ''' <summary>
        ''' Serializer-facing twin of mailingDate: it reads and writes the element named mailingDate
        ''' as text and keeps the typed property in step.
        ''' </summary>
        <XmlElement(ElementName:="mailingDate")>
        Public Property XMLmailingDate As String
            Get
                ' RoundtripKind writes whatever zone marker the stored value carries. Dates
                ' produced by the setter below come from DateTimeOffset.Date, which has
                ' unspecified kind, so they serialize as a bare midnight timestamp with no offset.
                ' A reset value is written as the text of Date.MinValue, not as an empty element.
                Return XmlConvert.ToString(mailingDate, XmlDateTimeSerializationMode.RoundtripKind)
            End Get
            Set(value As String)
                ' An empty element sets mailingDate to Nothing, which for a Date is Date.MinValue,
                ' instead of attempting a parse.
                If value.Length > 0 Then
                    ' Parses the text with any offset it contains and keeps only the calendar day
                    ' as written there, not the UTC day. A timestamp at 23:30 with a -05:00 offset
                    ' keeps its own day even though in UTC it already falls on the next day. Text
                    ' that cannot be parsed throws FormatException out of the setter.
                    mailingDate = System.DateTimeOffset.Parse(value).Date
                Else
                    mailingDate = Nothing
                End If
            End Set
        End Property

        Public Property noOfPieces As Integer
        Public Property status As Integer
        Public Property description As String
        ''' <summary>
        ''' Filled when a listing response is deserialized into a job. The date-range and client
        ''' listings hand it straight to PopulateJobsDatatable, which iterates it directly.
        ''' </summary>
        Public Property jobList As List(Of job)
        Public Property statusUrl As String
        ''' <summary>
        ''' Copied to the table's jobCost column; no column is named cost.
        ''' </summary>
        Public Property cost As Decimal
        ''' <summary>
        ''' Deserialized like the other fields. On the request side, CreateJob sends its ClientID
        ''' argument under the form key appSignature, and the client listings query
        ''' /jobs/appSignature with that same number as appid.
        ''' </summary>
        Public Property appSignature As String

        ''' <summary>
        ''' The implicit values run from UserCredit = 0 to GooglePay = 5 in declaration order.
        ''' </summary>
        Public Enum BillingTypes
            UserCredit
            CreditCard
            Invoice
            ACH
            ApplePay
            GooglePay
        End Enum

        ''' <summary>
        ''' Maps each billing type to a spaced display label: CreditCard becomes "Credit Card",
        ''' while ACH and Invoice stay as they are.
        ''' </summary>
        Private Function BillingTypeEnumAsString(BillingType As BillingTypes) As String
            Select Case BillingType
                Case BillingTypes.UserCredit
                    Return "User Credit"
                Case BillingTypes.CreditCard
                    Return "Credit Card"
                Case BillingTypes.Invoice
                    Return "Invoice"
                Case BillingTypes.ACH
                    Return "ACH"
                Case BillingTypes.ApplePay
                    Return "Apple Pay"
                Case BillingTypes.GooglePay
                    Return "Google Pay"
                ' Reached only when an integer outside 0 to 5 is cast to BillingTypes, since every
                ' declared member has its own case.
                Case Else
                    Return "UNKNOWN"
            End Select
        End Function

        ''' <summary>
        ''' Posts a form to /jobs with the print and mail options, the document and address ids, the
        ''' project id and the return address. The outcome is whatever ProcessC2MAPIError records on
        ''' the returned PFDataResponse; no exception handling happens in this method.
        ''' </summary>
        Public Function CreateJob(RestURL As String,
                                   AuthInfo As String,
                                   DocumentClass As String,
                                   Layout As String,
                                   ProductionTime As String,
                                   Envelope As String,
                                   Color As String,
                                   PaperType As String,
                                   PrintOption As String,
                                   MailClass As String,
                                   DocumentID As Integer,
                                   AddressID As Integer,
                                   ProjectID As Integer,
                                   ReturnName As String,
                                   ReturnOrganization As String,
                                   ReturnAddress1 As String,
                                   ReturnAddress2 As String,
                                   ReturnCity As String,
                                   ReturnState As String,
                                   ReturnZIP As String,
                                   ClientID As Integer) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            Dim RequestData As New NameValueCollection

            ' These keys are exactly what the remote side receives, including the lowercase
            ' rtnaddress1 and rtnaddress2, so renaming one changes the request.
            RequestData.Add("documentClass", DocumentClass)
            RequestData.Add("layout", Layout)
            RequestData.Add("productionTime", ProductionTime)
            RequestData.Add("envelope", Envelope)
            RequestData.Add("color", Color)
            RequestData.Add("paperType", PaperType)
            RequestData.Add("printOption", PrintOption)
            RequestData.Add("mailClass", MailClass)
            ' The three integer ids reach the string-typed Add through VB's implicit
            ' Integer-to-String conversion, giving plain digits such as "42". The appSignature
            ' line below converts explicitly instead.
            RequestData.Add("documentId", DocumentID)
            RequestData.Add("addressId", AddressID)
            RequestData.Add("projectId", ProjectID)
            RequestData.Add("rtnName", ReturnName)
            RequestData.Add("rtnOrganization", ReturnOrganization)
            RequestData.Add("rtnaddress1", ReturnAddress1)
            RequestData.Add("rtnaddress2", ReturnAddress2)
            RequestData.Add("rtnCity", ReturnCity)
            RequestData.Add("rtnState", ReturnState)
            RequestData.Add("rtnZip", ReturnZIP)
            RequestData.Add("appSignature", ClientID.ToString)

            ' A new helper is created for each call. The form goes to RestURL plus /jobs with
            ' AuthInfo, and only the processed record, not the raw response, leaves this method.
            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.PostClick2MailFormData(RestURL, AuthInfo, "/jobs", RequestData)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Calls DeleteClick2MailData for the path /jobs/{JobID}/delete, for example
        ''' /jobs/1234/delete for JobID 1234, and reports the outcome through the returned
        ''' PFDataResponse.
        ''' </summary>
        Public Function DeleteJob(RestURL As String,
                                  AuthInfo As String,
                                  JobID As Integer) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.DeleteClick2MailData(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/delete")
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Cancels by posting an empty body to /jobs/{JobID}/cancel. Unlike DeleteJob, it goes
        ''' through the POST helper.
        ''' </summary>
        Public Function CancelJob(RestURL As String,
                                  AuthInfo As String,
                                  JobID As Integer) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.PostClick2MailData(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/cancel", String.Empty)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Posts a single billingType form field to /jobs/{JobID}/submit. The string goes out
        ''' unchanged, so the caller chooses its exact wording.
        ''' </summary>
        Public Function SubmitJob(RestURL As String,
                                  AuthInfo As String,
                                  JobID As Integer,
                                  BillingType As String) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            Dim RequestData As New NameValueCollection
            RequestData.Add("billingType", BillingType)

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.PostClick2MailFormData(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/submit", RequestData)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function


        ''' <summary>
        ''' Asks for a price quote without creating a job. Every print option, the three quantity
        ''' counts, the page count and the payment type go into a GET query on /costEstimate/.
        ''' </summary>
        Public Function GetCostEstimate(RestURL As String,
                                        AuthInfo As String,
                                        DocumentClass As String,
                                        Layout As String,
                                        ProductionTime As String,
                                        Envelope As String,
                                        Color As String,
                                        PaperType As String,
                                        PrintOption As String,
                                        MailClass As String,
                                        Quantity As Integer,
                                        NonStandardQuantity As Integer,
                                        InternationalQuantity As Integer,
                                        NumberOfPages As Integer,
                                        PaymentType As String) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            ' Each value is URL-encoded so that spaces or ampersands in option names cannot split
            ' the query. WebUtility.UrlEncode returns Nothing for Nothing, and VB concatenation
            ' treats that as empty, so an omitted string sends its key with an empty value, as in
            ' &envelope=&color=.
            Dim QueryParms As String = "?documentClass=" & WebUtility.UrlEncode(DocumentClass) &
                                                        "&layout=" & WebUtility.UrlEncode(Layout) &
                                                        "&productionTime=" & WebUtility.UrlEncode(ProductionTime) &
                                                        "&envelope=" & WebUtility.UrlEncode(Envelope) &
                                                        "&color=" & WebUtility.UrlEncode(Color) &
                                                        "&paperType=" & WebUtility.UrlEncode(PaperType) &
                                                        "&printOption=" & WebUtility.UrlEncode(PrintOption) &
                                                        "&mailClass=" & WebUtility.UrlEncode(MailClass) &
                                                        "&quantity=" & WebUtility.UrlEncode(Quantity.ToString) &
                                                        "&nonStandardQuantity=" & WebUtility.UrlEncode(NonStandardQuantity.ToString) &
                                                        "&internationalQuantity=" & WebUtility.UrlEncode(InternationalQuantity.ToString) &
                                                        "&numberOfPages=" & WebUtility.UrlEncode(NumberOfPages.ToString) &
                                                        "&paymentType=" & WebUtility.UrlEncode(PaymentType)

            Dim C2MClient As New Click2MailAPIHelper
            ' The path keeps a slash before the query, giving /costEstimate/?documentClass=…, and
            ' the quote comes back inside the processed record.
            Dim ClientResponse As RMAPIResponse = C2MClient.GetClick2MailData(RestURL, AuthInfo, "/costEstimate/" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Lists the jobs of one named project as CreateJobsDatatable rows. A failed call or an
        ''' empty body yields that table with no rows; the return code itself is not passed on.
        ''' </summary>
        Public Function GetJobsForProject(RestURL As String,
                                          AuthInfo As String,
                                          ProjectName As String,
                                          Optional NumberOfJobs As Integer = -1,
                                          Optional OffSet As Integer = 0) As DataTable

            Dim ReturnRecord As New PFDataResponse

            'OffSet is for paging (C2M default page size is around 120)
            'Note that the "offset" variable is a query parameter passed to C2M
            Dim QueryParms As String = "?projectName=" & WebUtility.UrlEncode(ProjectName)

            ' Paging parameters are added only with a positive page size. NumberOfJobs 50 with
            ' OffSet 100 gives &numberOfJobs=50&offset=100, and OffSet 0 omits offset. OffSet 100
            ' with the default NumberOfJobs of -1 sends neither parameter.
            If NumberOfJobs > 0 Then
                QueryParms &= "&numberOfJobs=" & NumberOfJobs.ToString
                If OffSet > 0 Then QueryParms &= "&offset=" & OffSet.ToString
            End If

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.GetClick2MailData(RestURL, AuthInfo, "/projects/jobs" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            ' Created before the result check, so the caller gets the standard column layout even
            ' when nothing was listed.
            Dim JobDatatable As DataTable = CreateJobsDatatable()

            'Use XMLHelper class to deserialize XML to an object
            'ReturnRecord.ReturnDataAsXML will contain the XML
            If ReturnRecord.ReturnCode = 0 And Not String.IsNullOrEmpty(ReturnRecord.ReturnDataAsXML) Then
                Dim XMLHlpr As New XMLHelper
                Dim project As New project
                Dim SH As New StringHelper
                ' Project listings are read into the project type rather than job, and only its
                ' jobs list reaches the table.
                project = XMLHlpr.Deserialize(Of project)(ReturnRecord.ReturnDataAsXML) 'This will deserialize XML into a 'project' object

                PopulateJobsDatatable(project.jobs, JobDatatable)

            End If

            Return JobDatatable

        End Function

        ''' <summary>
        ''' Collects the jobs in the date range by calling GetJobsForDateRangeAsXML in pages of 5000
        ''' and appending each page to one table. It stops on an error status, or once the rows
        ''' reach the count that the latest page reported.
        ''' </summary>
        Public Function GetJobsForDateRange(RestURL As String,
                                             AuthInfo As String,
                                             StartDate As Date,
                                             EndDate As Date) As DataTable

            Dim Offset As Integer = 0
            Dim Hlpr As New XMLHelper
            Dim JobDatatable As DataTable = CreateJobsDatatable()
            Dim Response As New PFDataResponse With {.ReturnCode = 0, .Click2MailStatus = 0}
            ' Seeding count with 1 makes the first pass run, because the empty table has 0 rows
            ' and 0 < 1. After that, each deserialized page replaces OrganizedData, so its count
            ' becomes the bound for the next test.
            Dim OrganizedData As New job With {.count = 1}

            ' Trace for a count of 12000 with full pages: offsets 0, 5000 and 10000 give 5000,
            ' 10000 and 12000 rows, and the third test fails because 12000 < 12000 is false. A
            ' nonzero ReturnCode or Click2MailStatus on the latest record ends the loop and
            ' returns the rows gathered so far.
            While Response.ReturnCode = 0 And Response.Click2MailStatus = 0 And JobDatatable.Rows.Count < OrganizedData.count
                ' The first pass has Offset 0, so the request carries numberOfJobs=5000 but no
                ' offset parameter. Later passes add offset=5000, offset=10000 and so on. Tracking
                ' data is requested on every pass.
                Response = GetJobsForDateRangeAsXML(RestURL, AuthInfo, StartDate, EndDate, 5000, Offset, False)

                'Use XMLHelper class to deserialize XML to an object
                'Response.ReturnDataAsXML will contain the XML
                If Response.ReturnCode = 0 And Not String.IsNullOrEmpty(Response.ReturnDataAsXML) Then
                    OrganizedData = Hlpr.Deserialize(Of job)(Response.ReturnDataAsXML)

                    ' Appends to the same table on each pass, which is what makes Rows.Count in
                    ' the loop test a running total across pages.
                    PopulateJobsDatatable(OrganizedData.jobList, JobDatatable)

                End If

                Offset += 5000 'hard-coding to 5000 because I don't really care how many records we get back from consecutive requests
            End While
            Return JobDatatable

        End Function

        ''' <summary>
        ''' Builds the date-range listing request and returns the processed record with the raw XML,
        ''' leaving deserialization to the caller. GetJobsForDateRange drives it page by page.
        ''' </summary>
        Public Function GetJobsForDateRangeAsXML(RestURL As String,
                                             AuthInfo As String,
                                             StartDate As Date,
                                             EndDate As Date,
                                             Optional NumberOfJobs As Integer = -1,
                                             Optional OffSet As Integer = 0,
                                             Optional IgnoreTrackingData As Boolean = False) As PFDataResponse

            'OffSet is for paging (C2M default page size is around 120)
            'Note that the "offset" variable is a query parameter passed to C2M
            Dim ReturnRecord As New PFDataResponse
            ' The whole resource path and query are built here and passed as the path argument.
            ' Dates go out as yyyy-MM-dd, so any time of day on StartDate or EndDate is dropped.
            ' Boolean.ToString gives True or False, lowered to true or false.
            Dim QueryParms As String = "/jobs?startDate=" & StartDate.ToString("yyyy-MM-dd") &
                                                        "&endDate=" & EndDate.ToString("yyyy-MM-dd") &
                                                        "&ignoreTrackingData=" & IgnoreTrackingData.ToString.ToLower

            ' Same rule as in GetJobsForProject: offset is sent only together with a positive page
            ' size.
            If NumberOfJobs > 0 Then
                QueryParms &= "&numberOfJobs=" & NumberOfJobs.ToString
                If OffSet > 0 Then QueryParms &= "&offset=" & OffSet.ToString
            End If

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.GetClick2MailData(RestURL, AuthInfo, QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Lists one client's jobs in a single request through GetJobsForClientAsXML and converts
        ''' them to rows. Unlike GetJobsForDateRange it does not loop over pages, so with the
        ''' default NumberOfJobs of -1 the table holds only what that one response returns.
        ''' </summary>
        Public Function GetJobsForClient(RestURL As String,
                                          AuthInfo As String,
                                          ClientID As Integer,
                                          StartDate As Date,
                                          EndDate As Date,
                                          Optional NumberOfJobs As Integer = -1,
                                          Optional OffSet As Integer = 0,
                                          Optional IgnoreTrackingData As Boolean = False) As DataTable

            Dim ReturnRecord As PFDataResponse = GetJobsForClientAsXML(RestURL, AuthInfo, ClientID, StartDate, EndDate, NumberOfJobs, OffSet, IgnoreTrackingData)

            Dim JobDatatable As DataTable = CreateJobsDatatable()

            'Use XMLHelper class to deserialize XML to an object
            'ReturnRecord.ReturnDataAsXML will contain the XML
            If ReturnRecord.ReturnCode = 0 And Not String.IsNullOrEmpty(ReturnRecord.ReturnDataAsXML) Then
                Dim XMLHlpr As New XMLHelper
                Dim OrganizedData As job
                Dim SH As New StringHelper
                ' The response is read as a job page and its jobList is copied. Because of the
                ' ReturnCode test above, an error yields the empty table.
                OrganizedData = XMLHlpr.Deserialize(Of job)(ReturnRecord.ReturnDataAsXML)

                PopulateJobsDatatable(OrganizedData.jobList, JobDatatable)

            End If

            Return JobDatatable

        End Function

        ''' <summary>
        ''' Builds the per-client listing request against /jobs/appSignature. ClientID goes out as
        ''' appid, the same number CreateJob sends as appSignature.
        ''' </summary>
        Public Function GetJobsForClientAsXML(RestURL As String,
                                              AuthInfo As String,
                                              ClientID As Integer,
                                              StartDate As Date,
                                              EndDate As Date,
                                              Optional NumberOfJobs As Integer = -1,
                                              Optional OffSet As Integer = 0,
                                              Optional IgnoreTrackingData As Boolean = False) As PFDataResponse

            'OffSet is for paging (C2M default page size is around 120)
            'Note that the "offset" variable is a query parameter passed to C2M
            Dim ReturnRecord As New PFDataResponse
            ' The appid and the tracking flag come first here, and the dates are again reduced to
            ' yyyy-MM-dd, dropping any time of day.
            Dim QueryParms As String = "?appid=" & ClientID.ToString &
                                        "&ignoreTrackingData=" & IgnoreTrackingData.ToString.ToLower &
                                        "&startDate=" & StartDate.ToString("yyyy-MM-dd") &
                                        "&endDate=" & EndDate.ToString("yyyy-MM-dd")

            If NumberOfJobs > 0 Then
                QueryParms &= "&numberOfJobs=" & NumberOfJobs.ToString
                If OffSet > 0 Then QueryParms &= "&offset=" & OffSet.ToString
            End If

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.GetClick2MailData(RestURL, AuthInfo, "/jobs/appSignature" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Fetches the cost of an existing job by GET on /jobs/{JobID}/cost. The details value is
        ''' the lowered Boolean and paymentType is URL-encoded, so JobID 77 with GetDetails True
        ''' gives /jobs/77/cost?details=true&amp;paymentType=….
        ''' </summary>
        Public Function GetJobCost(RestURL As String, AuthInfo As String, JobID As Integer, PaymentType As String, Optional GetDetails As Boolean = False) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            Dim QueryParms As String = "?details=" & WebUtility.UrlEncode(GetDetails.ToString.ToLower) &
                                       "&paymentType=" & WebUtility.UrlEncode(PaymentType)

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.GetClick2MailData(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/cost" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Reads one job's details from /jobs/info/{JobID}. The XML stays in the returned record
        ''' for the caller to parse.
        ''' </summary>
        Public Function GetJobInfo(RestURL As String,
                                   AuthInfo As String,
                                   JobID As Integer) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.GetClick2MailData(RestURL, AuthInfo, "/jobs/info/" & JobID.ToString)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Requests a proof by posting an empty body to /jobs/{JobID}/proof, so despite the Get
        ''' prefix this is a POST, like CancelJob.
        ''' </summary>
        Public Function GetJobProof(RestURL As String,
                                    AuthInfo As String,
                                    JobID As Integer) As PFDataResponse

            Dim ReturnRecord As New PFDataResponse
            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = C2MClient.PostClick2MailData(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/proof", String.Empty)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Turns each deserialized job into one row of the CreateJobsDatatable schema and appends
        ''' it to dt, so an empty Jobs list adds nothing. The return value is dt's total row count
        ''' after appending, not the number added: 5000 existing rows plus 200 jobs returns 5200.
        ''' </summary>
        Private Function PopulateJobsDatatable(Jobs As List(Of job), ByRef dt As DataTable) As Integer

            Dim sh As New StringHelper

            For Each job As job In Jobs
                Dim dr As DataRow

                dr = dt.NewRow
                dr("id") = job.id
                dr("invoice") = job.invoice
                dr("jobCost") = job.cost
                dr("jobStatus") = job.jobStatus
                dr("dateUpdated") = job.dateUpdated
                dr("project") = job.project
                dr("product") = job.product
                dr("document") = job.document
                ' DocumentName and RecipientName are looked up in key=value pairs inside the
                ' document string, split on ';' and '='. The full document text is also kept in
                ' its own column, which the join methods later read to find the Project value.
                dr("DocumentName") = sh.GetValueForKey(job.document, "Document", ";", "=")
                dr("RecipientName") = sh.GetValueForKey(job.document, "Recipient", ";", "=")
                dr("addressList") = job.addressList
                dr("layout") = job.layout
                dr("productionTime") = job.productionTime
                dr("envelope") = job.envelope
                dr("color") = job.color
                dr("paperType") = job.paperType
                dr("printOption") = job.printOption
                dr("mailClass") = job.mailClass
                dr("jobDocumentId") = job.jobDocumentId
                dr("jobAddressId") = job.jobAddressId
                dr("addressMappingId") = job.addressMappingId
                dr("submittedDate") = job.submittedDate
                dr("completedDate") = job.completedDate
                dr("mailingDate") = job.mailingDate
                dr("noOfPieces") = job.noOfPieces
                dr("trackingType") = job.trackingType
                ' Only the first tracking entry is copied; later entries for the same job do not
                ' reach the row.
                If job.tracking.Count > 0 Then
                    dr("barCode") = job.tracking(0).barCode
                    dr("USPSStatus") = job.tracking(0).status
                    dr("USPSStatusDateTime") = job.tracking(0).dateTime
                Else
                    ' With no tracking entries, the text columns get empty strings and the date
                    ' gets Date.MinValue, rather than leaving these columns unset.
                    dr("barCode") = String.Empty
                    dr("USPSStatus") = String.Empty
                    dr("USPSStatusDateTime") = Date.MinValue
                End If

                dt.Rows.Add(dr)

            Next

            Return dt.Rows.Count

        End Function

        ''' <summary>
        ''' Defines the column layout used by the listing and join methods. Names must match the
        ''' keys written in PopulateJobsDatatable and the anonymous member names in the join
        ''' methods, because DataTable.Load there pairs reader fields with columns by name. A
        ''' renamed member would not fill its column.
        ''' </summary>
        Public Shared Function CreateJobsDatatable() As DataTable

            Dim dt As DataTable = New DataTable
            With dt.Columns
                .Add("id", Type.GetType("System.Int32"))
                .Add("invoice", Type.GetType("System.String"))
                ' ClientID, CompanyName and RentManagerAccountID are filled only by the join
                ' methods; rows from the plain listings leave them empty.
                .Add("ClientID", Type.GetType("System.Int32"))
                .Add("CompanyName", Type.GetType("System.String"))
                .Add("RentManagerAccountID", Type.GetType("System.Int32"))
                .Add("project", Type.GetType("System.String"))
                .Add("DocumentName", Type.GetType("System.String"))
                .Add("RecipientName", Type.GetType("System.String"))
                .Add("submittedDate", Type.GetType("System.DateTime"))
                .Add("dateUpdated", Type.GetType("System.DateTime"))
                .Add("completedDate", Type.GetType("System.DateTime"))
                .Add("mailingDate", Type.GetType("System.DateTime"))
                .Add("jobStatus", Type.GetType("System.String"))
                .Add("product", Type.GetType("System.String"))
                .Add("mailClass", Type.GetType("System.String"))
                .Add("document", Type.GetType("System.String"))
                .Add("addressList", Type.GetType("System.String"))
                .Add("layout", Type.GetType("System.String"))
                .Add("envelope", Type.GetType("System.String"))
                .Add("color", Type.GetType("System.String"))
                .Add("paperType", Type.GetType("System.String"))
                .Add("printOption", Type.GetType("System.String"))
                .Add("productionTime", Type.GetType("System.String"))
                .Add("jobDocumentId", Type.GetType("System.Int32"))
                .Add("jobAddressId", Type.GetType("System.Int32"))
                .Add("addressMappingId", Type.GetType("System.Int32"))
                .Add("noOfPieces", Type.GetType("System.Int32"))
                .Add("jobCost", Type.GetType("System.Decimal"))
                .Add("trackingType", Type.GetType("System.String"))
                .Add("barCode", Type.GetType("System.String"))
                .Add("USPSStatus", Type.GetType("System.String"))
                .Add("USPSStatusDateTime", Type.GetType("System.DateTime"))
            End With
            Return dt

        End Function

        ''' <summary>
        ''' Returns the client ID from the first five characters of the document's Project value,
        ''' or Nothing when that value is missing or shorter than five characters.
        ''' </summary>
        Private Function ClientIDFromDocument(Hlpr As StringHelper, Document As String) As Integer?
            Dim ProjectValue As String = Hlpr.GetValueForKey(Document, "Project", ";", "=")
            ' OrElse stops before Length is read when the lookup gives Nothing, which routes a
            ' missing Project value to the Nothing return.
            If ProjectValue Is Nothing OrElse ProjectValue.Length < 5 Then Return Nothing
            Return Convert.ToInt32(ProjectValue.Substring(0, 5))
        End Function

        ''' <summary>
        ''' Returns the jobs in the date range that can be tied to a known client, adds that
        ''' client's ClientID, CompanyName and RentManagerAccountID, and then applies the optional
        ''' filters in turn. ClientID -1 lists all jobs through the paging date-range call; any
        ''' other value uses the single-request client listing.
        ''' </summary>
        Public Function GetJobsWithClientForDateRange(RestURL As String,
                                                      AuthInfo As String,
                                                      BridgeParams As DbBridgeConnectionParams,
                                                      StartDate As Date,
                                                      EndDate As Date,
                                                      ClientID As Integer,
                                                      Optional InvoicedJobsOnly As Boolean = False,
                                                      Optional MailedJobsOnly As Boolean = False,
                                                      Optional NotCanceled As Boolean = False) As DataTable

            Dim Hlpr As StringHelper
            Dim c2mJobs As New job
            Dim c2mDT As DataTable
            'if ClientID argument = -1 then retrieve all client jobs, else only the jobs for the requested ClientID
            If ClientID = -1 Then
                c2mDT = c2mJobs.GetJobsForDateRange(RestURL, AuthInfo, StartDate, EndDate)
            Else
                c2mDT = c2mJobs.GetJobsForClient(RestURL, AuthInfo, ClientID, StartDate, EndDate)
            End If
            Dim pfClient As New Client
            ' Client rows come from Client.GetClients. The join reads their ClientID as a nullable
            ' integer so that it lines up with the Integer? key from ClientIDFromDocument.
            Dim pfClientsDT As DataTable = pfClient.GetClients(BridgeParams, False)

            Hlpr = New StringHelper
            ' This is an inner join on a client ID taken from the document's Project value. The
            ' first five characters of that value are converted to a number, so
            ' "Project=01234-North" gives 1234, which is matched against ClientID. A missing
            ' Project value or one shorter than five characters gives no key, so that job is
            ' dropped; one that is not numeric there makes Convert.ToInt32 throw and ends the
            ' whole query. A job with no matching client is dropped from the result.
            Dim c2mJobsLINQ = From job In c2mDT.AsEnumerable
                              Join client In pfClientsDT.AsEnumerable
                                  On ClientIDFromDocument(Hlpr, job.Field(Of String)("document")) Equals client.Field(Of Integer?)("ClientID")
                              Select New With {.id = job.Field(Of Integer)("id"),
                                               .invoice = job.Field(Of String)("invoice"),
                                               .jobStatus = job.Field(Of String)("jobStatus"),
                                               .dateUpdated = job.Field(Of Date)("dateUpdated"),
                                               .product = job.Field(Of String)("product"),
                                               .DocumentName = job.Field(Of String)("DocumentName"),
                                               .RecipientName = job.Field(Of String)("RecipientName"),
                                               .layout = job.Field(Of String)("layout"),
                                               .productionTime = job.Field(Of String)("productionTime"),
                                               .envelope = job.Field(Of String)("envelope"),
                                               .color = job.Field(Of String)("color"),
                                               .paperType = job.Field(Of String)("paperType"),
                                               .printOption = job.Field(Of String)("printOption"),
                                               .mailClass = job.Field(Of String)("mailClass"),
                                               .submittedDate = job.Field(Of Date)("submittedDate"),
                                               .completedDate = job.Field(Of Date)("completedDate"),
                                               .mailingDate = job.Field(Of Date)("mailingDate"),
                                               .noOfPieces = job.Field(Of Integer)("noOfPieces"),
                                               .trackingType = job.Field(Of String)("trackingType"),
                                               .barCode = job.Field(Of String)("barCode"),
                                               .USPSStatus = job.Field(Of String)("USPSStatus"),
                                               .USPSStatusDateTime = job.Field(Of Date)("USPSStatusDateTime"),
                                               .ClientID = client.Field(Of Integer)("ClientID"),
                                               .CompanyName = client.Field(Of String)("CompanyName"),
                                               .RentManagerAccountID = client.Field(Of Integer)("RentManagerAccountID"),
                                               .jobCost = job.Field(Of Decimal)("jobCost")
                                               }

            Dim JobDatatable As DataTable = CreateJobsDatatable()
            ' The LINQ query is deferred, so the join, and any exception from Convert.ToInt32 in
            ' ClientIDFromDocument, happen here when ToList enumerates it.
            Dim jobList = c2mJobsLINQ.ToList

            If InvoicedJobsOnly Then
                ' VB's <> on strings treats Nothing like an empty string, so jobs whose invoice is
                ' Nothing are dropped along with the empty ones.
                jobList = (From j In jobList Where j.invoice <> String.Empty).ToList
            End If
            If MailedJobsOnly Then
                ' The status filters are exact text comparisons against Mailed and Canceled and
                ' can be combined; rows with status Mailed already pass the NotCanceled test.
                jobList = (From j In jobList Where j.jobStatus = "Mailed").ToList
            End If
            If NotCanceled Then
                jobList = (From j In jobList Where Not j.jobStatus = "Canceled").ToList
            End If

            ' FastMember's ObjectReader exposes each anonymous object's properties as reader
            ' fields, and DataTable.Load places them in the same-named columns. Columns with no
            ' matching member here, such as project, document and addressList, receive no value
            ' from the load.
            Using r = ObjectReader.Create(jobList)
                JobDatatable.Load(r)
            End Using

            Return JobDatatable

        End Function

        ''' <summary>
        ''' Finds invoiced API jobs in the date range, already joined to a known client, whose id
        ''' appears in no C2MJobID value of the C2MJobFromSQL job table.
        ''' </summary>
        Public Function GetOrphanedC2MJobs(RestURL As String,
                                           AuthInfo As String,
                                           BridgeParams As DbBridgeConnectionParams,
                                           StartDate As Date,
                                           EndDate As Date) As DataTable

            Dim pfJobs As New RenriBex.C2MJobFromSQL.job
            ' ClientID -1 lists every client's jobs, and True sets InvoicedJobsOnly; the mailed
            ' and not-canceled filters stay off.
            Dim c2mJobs As DataTable = GetJobsWithClientForDateRange(RestURL, AuthInfo, BridgeParams, StartDate, EndDate, -1, True)

            ' TimeZoneOffset is a whole number of hours from the local zone. A base offset of -5
            ' hours gives -4 if daylight time applies today, and -5 otherwise. For a +05:30 zone,
            ' .Hours gives 5, so the 30 minutes are not included. Daylight time is judged for
            ' today, not for StartDate or EndDate.
            Dim jobsParms As New RenriBex.C2MJobFromSQL.job.GetJobsParms With {
                    .CreatedOnStartDate = StartDate,
                    .CreatedOnEndDate = EndDate,
                    .TimeZoneOffset = TimeZoneInfo.Local.BaseUtcOffset.Hours + If(TimeZoneInfo.Local.SupportsDaylightSavingTime And TimeZoneInfo.Local.IsDaylightSavingTime(Date.Today), 1, 0)
                }

            Dim pfJobsDT As DataTable
            pfJobsDT = pfJobs.GetJobs(BridgeParams, jobsParms)

            ' An anti-join: for each API row, an inner scan looks for any database row whose
            ' C2MJobID equals its id. The work grows with the product of the two row counts; 2000
            ' by 3000 rows means up to six million comparisons.
            Dim emptyC2MRows As List(Of DataRow) = (From pc As DataRow In c2mJobs.AsEnumerable
                                                    Where Not (From o As DataRow In pfJobsDT.AsEnumerable
                                                               Where o.Field(Of Integer)("C2MJobID") = pc.Field(Of Integer)("id")
                                                               Select o).Any).ToList

            'If no orphaned records were found, return an empty datatable
            If emptyC2MRows.Count <= 0 Then Return New DataTable
            'Return the list of empty rows of C2M jobs as a datatable
            Return emptyC2MRows.CopyToDataTable()

        End Function

        ''' <summary>
        ''' Async counterpart of CreateJob with the same form keys and values. Only the POST is
        ''' awaited, through PostClick2MailFormDataAsync, and the result is processed the same way.
        ''' </summary>
        Public Async Function CreateJobAsync(RestURL As String,
                                             AuthInfo As String,
                                             DocumentClass As String,
                                             Layout As String,
                                             ProductionTime As String,
                                             Envelope As String,
                                             Color As String,
                                             PaperType As String,
                                             PrintOption As String,
                                             MailClass As String,
                                             DocumentID As Integer,
                                             AddressID As Integer,
                                             ProjectID As Integer,
                                             ReturnName As String,
                                             ReturnOrganization As String,
                                             ReturnAddress1 As String,
                                             ReturnAddress2 As String,
                                             ReturnCity As String,
                                             ReturnState As String,
                                             ReturnZIP As String,
                                             ClientID As Integer) As Task(Of PFDataResponse)

            Dim ReturnRecord As New PFDataResponse
            Dim RequestData As New NameValueCollection

            RequestData.Add("documentClass", DocumentClass)
            RequestData.Add("layout", Layout)
            RequestData.Add("productionTime", ProductionTime)
            RequestData.Add("envelope", Envelope)
            RequestData.Add("color", Color)
            RequestData.Add("paperType", PaperType)
            RequestData.Add("printOption", PrintOption)
            RequestData.Add("mailClass", MailClass)
            RequestData.Add("documentId", DocumentID)
            RequestData.Add("addressId", AddressID)
            RequestData.Add("projectId", ProjectID)
            RequestData.Add("rtnName", ReturnName)
            RequestData.Add("rtnOrganization", ReturnOrganization)
            RequestData.Add("rtnaddress1", ReturnAddress1)
            RequestData.Add("rtnaddress2", ReturnAddress2)
            RequestData.Add("rtnCity", ReturnCity)
            RequestData.Add("rtnState", ReturnState)
            RequestData.Add("rtnZip", ReturnZIP)
            RequestData.Add("appSignature", ClientID.ToString)

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.PostClick2MailFormDataAsync(RestURL, AuthInfo, "/jobs", RequestData)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function


        ''' <summary>
        ''' Async counterpart of SubmitJob, using the same /jobs/{JobID}/submit path and single
        ''' billingType field, awaited through the async form helper.
        ''' </summary>
        Public Async Function SubmitJobAsync(RestURL As String,
                                             AuthInfo As String,
                                             JobID As Integer,
                                             BillingType As String) As Task(Of PFDataResponse)

            Dim ReturnRecord As New PFDataResponse
            Dim RequestData As New NameValueCollection
            RequestData.Add("billingType", BillingType)

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.PostClick2MailFormDataAsync(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/submit", RequestData)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function


        ''' <summary>
        ''' Async counterpart of GetCostEstimate, building the identical encoded query, including
        ''' the slash before '?' on /costEstimate/.
        ''' </summary>
        Public Async Function GetCostEstimateAsync(RestURL As String,
                                                   AuthInfo As String,
                                                   DocumentClass As String,
                                                   Layout As String,
                                                   ProductionTime As String,
                                                   Envelope As String,
                                                   Color As String,
                                                   PaperType As String,
                                                   PrintOption As String,
                                                   MailClass As String,
                                                   Quantity As Integer,
                                                   NonStandardQuantity As Integer,
                                                   InternationalQuantity As Integer,
                                                   NumberOfPages As Integer,
                                                   PaymentType As String) As Task(Of PFDataResponse)

            Dim ReturnRecord As New PFDataResponse
            Dim QueryParms As String = "?documentClass=" & WebUtility.UrlEncode(DocumentClass) &
                                                        "&layout=" & WebUtility.UrlEncode(Layout) &
                                                        "&productionTime=" & WebUtility.UrlEncode(ProductionTime) &
                                                        "&envelope=" & WebUtility.UrlEncode(Envelope) &
                                                        "&color=" & WebUtility.UrlEncode(Color) &
                                                        "&paperType=" & WebUtility.UrlEncode(PaperType) &
                                                        "&printOption=" & WebUtility.UrlEncode(PrintOption) &
                                                        "&mailClass=" & WebUtility.UrlEncode(MailClass) &
                                                        "&quantity=" & WebUtility.UrlEncode(Quantity.ToString) &
                                                        "&nonStandardQuantity=" & WebUtility.UrlEncode(NonStandardQuantity.ToString) &
                                                        "&internationalQuantity=" & WebUtility.UrlEncode(InternationalQuantity.ToString) &
                                                        "&numberOfPages=" & WebUtility.UrlEncode(NumberOfPages.ToString) &
                                                        "&paymentType=" & WebUtility.UrlEncode(PaymentType)

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.GetClick2MailDataAsync(RestURL, AuthInfo, "/costEstimate/" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Async counterpart of GetJobsForDateRange with the same 5000-row pages, count bound and
        ''' stop conditions. Each page is awaited before the next is requested, so pages are fetched
        ''' one after another, never in parallel.
        ''' </summary>
        Public Async Function GetJobsForDateRangeAsync(RestURL As String,
                                                       AuthInfo As String,
                                                       StartDate As Date,
                                                       EndDate As Date) As Task(Of DataTable)

            Dim Offset As Integer = 0
            Dim Hlpr As New XMLHelper
            Dim JobDatatable As DataTable = CreateJobsDatatable()
            Dim Response As New PFDataResponse With {.ReturnCode = 0, .Click2MailStatus = 0}
            Dim OrganizedData As New job With {.count = 1}

            While Response.ReturnCode = 0 And Response.Click2MailStatus = 0 And JobDatatable.Rows.Count < OrganizedData.count
                Response = Await GetJobsForDateRangeAsXMLAsync(RestURL, AuthInfo, StartDate, EndDate, 5000, Offset, False)

                'Use XMLHelper class to deserialize XML to an object
                'Response.ReturnDataAsXML will contain the XML
                If Response.ReturnCode = 0 And Not String.IsNullOrEmpty(Response.ReturnDataAsXML) Then
                    OrganizedData = Hlpr.Deserialize(Of job)(Response.ReturnDataAsXML)

                    PopulateJobsDatatable(OrganizedData.jobList, JobDatatable)

                End If

                Offset += 5000 'hard-coding to 5000 because I don't really care how many records we get back from consecutive requests
            End While
            Return JobDatatable

        End Function

        Public Async Function GetJobsForDateRangeAsXMLAsync(RestURL As String,
                                                             AuthInfo As String,
                                                             StartDate As Date,
                                                             EndDate As Date,
                                                             Optional NumberOfJobs As Integer = -1,
                                                             Optional OffSet As Integer = 0,
                                                             Optional IgnoreTrackingData As Boolean = False) As Task(Of PFDataResponse)

            'OffSet is for paging (C2M default page size is around 120)
            'Note that the "offset" variable is a query parameter passed to C2M
            Dim ReturnRecord As New PFDataResponse
            ' Unlike the synchronous GetJobsForDateRangeAsXML, this query also sends
            ' costBreakdown=false, so the two paths send different requests for the same range.
            Dim QueryParms As String = "/jobs?startDate=" & StartDate.ToString("yyyy-MM-dd") &
                                                        "&endDate=" & EndDate.ToString("yyyy-MM-dd") &
                                                        "&ignoreTrackingData=" & IgnoreTrackingData.ToString.ToLower &
                                                        "&costBreakdown=false"

            If NumberOfJobs > 0 Then
                QueryParms &= "&numberOfJobs=" & NumberOfJobs.ToString
                If OffSet > 0 Then QueryParms &= "&offset=" & OffSet.ToString
            End If

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.GetClick2MailDataAsync(RestURL, AuthInfo, QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Async counterpart of GetJobsForClientAsXML, with the same /jobs/appSignature path and
        ''' parameters.
        ''' </summary>
        Public Async Function GetJobsForClientAsXMLAsync(RestURL As String,
                                                          AuthInfo As String,
                                                          ClientID As Integer,
                                                          StartDate As Date,
                                                          EndDate As Date,
                                                          Optional NumberOfJobs As Integer = -1,
                                                          Optional OffSet As Integer = 0,
                                                          Optional IgnoreTrackingData As Boolean = False) As Task(Of PFDataResponse)

            'OffSet is for paging (C2M default page size is around 120)
            'Note that the "offset" variable is a query parameter passed to C2M
            Dim ReturnRecord As New PFDataResponse
            Dim QueryParms As String = "?appid=" & ClientID.ToString &
                                        "&ignoreTrackingData=" & IgnoreTrackingData.ToString.ToLower &
                                        "&startDate=" & StartDate.ToString("yyyy-MM-dd") &
                                        "&endDate=" & EndDate.ToString("yyyy-MM-dd")

            If NumberOfJobs > 0 Then
                QueryParms &= "&numberOfJobs=" & NumberOfJobs.ToString
                If OffSet > 0 Then QueryParms &= "&offset=" & OffSet.ToString
            End If

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.GetClick2MailDataAsync(RestURL, AuthInfo, "/jobs/appSignature" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function


        ''' <summary>
        ''' Does the same work as GetJobsForClient, but builds the client request inline instead of
        ''' calling GetJobsForClientAsXMLAsync. A change to that query has to be made in both places
        ''' to keep them alike.
        ''' </summary>
        Public Async Function GetJobsForClientAsync(RestURL As String,
                                                    AuthInfo As String,
                                                    ClientID As Integer,
                                                    StartDate As Date,
                                                    EndDate As Date,
                                                    Optional NumberOfJobs As Integer = -1,
                                                    Optional OffSet As Integer = 0,
                                                    Optional IgnoreTrackingData As Boolean = False) As Task(Of DataTable)

            'OffSet is for paging (C2M default page size is around 120)
            'Note that the "offset" variable is a query parameter passed to C2M
            Dim ReturnRecord As New PFDataResponse
            Dim QueryParms As String = "?appid=" & ClientID.ToString &
                                        "&ignoreTrackingData=" & IgnoreTrackingData.ToString.ToLower &
                                        "&startDate=" & StartDate.ToString("yyyy-MM-dd") &
                                        "&endDate=" & EndDate.ToString("yyyy-MM-dd")

            If NumberOfJobs > 0 Then
                QueryParms &= "&numberOfJobs=" & NumberOfJobs.ToString
                If OffSet > 0 Then QueryParms &= "&offset=" & OffSet.ToString
            End If

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.GetClick2MailDataAsync(RestURL, AuthInfo, "/jobs/appSignature" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Dim JobDatatable As DataTable = CreateJobsDatatable()

            'Use XMLHelper class to deserialize XML to an object
            'ReturnRecord.ReturnDataAsXML will contain the XML
            If ReturnRecord.ReturnCode = 0 And Not String.IsNullOrEmpty(ReturnRecord.ReturnDataAsXML) Then
                Dim XMLHlpr As New XMLHelper
                Dim OrganizedData As job
                Dim SH As New StringHelper
                OrganizedData = XMLHlpr.Deserialize(Of job)(ReturnRecord.ReturnDataAsXML)

                PopulateJobsDatatable(OrganizedData.jobList, JobDatatable)

            End If

            Return JobDatatable

        End Function


        ''' <summary>
        ''' Async counterpart of GetJobCost, with the same /jobs/{JobID}/cost query.
        ''' </summary>
        Public Async Function GetJobCostAsync(RestURL As String, AuthInfo As String, JobID As Integer, PaymentType As String, Optional GetDetails As Boolean = False) As Task(Of PFDataResponse)

            Dim ReturnRecord As New PFDataResponse
            Dim QueryParms As String = "?details=" & WebUtility.UrlEncode(GetDetails.ToString.ToLower) &
                                       "&paymentType=" & WebUtility.UrlEncode(PaymentType)

            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.GetClick2MailDataAsync(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/cost" & QueryParms)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Async counterpart of GetJobInfo; the XML stays in the returned record.
        ''' </summary>
        Public Async Function GetJobInfoAsync(RestURL As String,
                                   AuthInfo As String,
                                   JobID As Integer) As Task(Of PFDataResponse)

            Dim ReturnRecord As New PFDataResponse
            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.GetClick2MailDataAsync(RestURL, AuthInfo, "/jobs/info/" & JobID.ToString)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Async counterpart of GetJobProof, also a POST with an empty body.
        ''' </summary>
        Public Async Function GetJobProofAsync(RestURL As String,
                                    AuthInfo As String,
                                    JobID As Integer) As Task(Of PFDataResponse)

            Dim ReturnRecord As New PFDataResponse
            Dim C2MClient As New Click2MailAPIHelper
            Dim ClientResponse As RMAPIResponse = Await C2MClient.PostClick2MailDataAsync(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/proof", String.Empty)
            ReturnRecord.ProcessC2MAPIError(ClientResponse)

            Return ReturnRecord

        End Function

        ''' <summary>
        ''' Async counterpart of GetJobsWithClientForDateRange, with the same -1 rule and filters.
        ''' Its join differs: it keeps every job, adds a project member, and computes the client key
        ''' inline.
        ''' </summary>
        Public Async Function GetJobsWithClientForDateRangeAsync(RestURL As String,
                                                                 AuthInfo As String,
                                                                 BridgeParams As DbBridgeConnectionParams,
                                                                 StartDate As Date,
                                                                 EndDate As Date,
                                                                 ClientID As Integer,
                                                                 Optional InvoicedJobsOnly As Boolean = False,
                                                                 Optional MailedJobsOnly As Boolean = False,
                                                                 Optional NotCanceled As Boolean = False) As Task(Of DataTable)

            Dim Hlpr As StringHelper
            Dim c2mJobs As New job
            Dim c2mDT As DataTable
            'if ClientID argument = -1 then retrieve all client jobs, else only the jobs for the requested ClientID
            If ClientID = -1 Then
                c2mDT = Await c2mJobs.GetJobsForDateRangeAsync(RestURL, AuthInfo, StartDate, EndDate)
            Else
                c2mDT = Await c2mJobs.GetJobsForClientAsync(RestURL, AuthInfo, ClientID, StartDate, EndDate)
            End If
            Dim pfClient As New Client
            Dim pfClientsDT As DataTable = pfClient.GetClients(BridgeParams, False)

            Hlpr = New StringHelper
            ' A left outer join: Group Join collects the matching clients, and DefaultIfEmpty
            ' yields Nothing when there are none, so an unmatched job stays with ClientID 0,
            ' CompanyName Nothing and RentManagerAccountID 0. The key is taken straight from the
            ' first five characters of the Project value, so Project=00042x gives 42. A missing or
            ' shorter value throws when the query runs instead of dropping the job.
            Dim c2mJobsLINQ = From job In c2mDT.AsEnumerable
                              Group Join client In pfClientsDT.AsEnumerable
                              On Convert.ToInt32(Hlpr.GetValueForKey(job.Field(Of String)("document"), "Project", ";", "=").Substring(0, 5)) Equals client.Field(Of Integer)("ClientID")
                                          Into jobClient = Group
                              From project In jobClient.DefaultIfEmpty
                              Select New With {.id = job.Field(Of Integer)("id"),
                                               .invoice = job.Field(Of String)("invoice"),
                                               .jobStatus = job.Field(Of String)("jobStatus"),
                                               .dateUpdated = job.Field(Of Date)("dateUpdated"),
                                               .product = job.Field(Of String)("product"),
                                               .project = job.Field(Of String)("project"),
                                               .DocumentName = job.Field(Of String)("DocumentName"),
                                               .RecipientName = job.Field(Of String)("RecipientName"),
                                               .layout = job.Field(Of String)("layout"),
                                               .productionTime = job.Field(Of String)("productionTime"),
                                               .envelope = job.Field(Of String)("envelope"),
                                               .color = job.Field(Of String)("color"),
                                               .paperType = job.Field(Of String)("paperType"),
                                               .printOption = job.Field(Of String)("printOption"),
                                               .mailClass = job.Field(Of String)("mailClass"),
                                               .submittedDate = job.Field(Of Date)("submittedDate"),
                                               .completedDate = job.Field(Of Date)("completedDate"),
                                               .mailingDate = job.Field(Of Date)("mailingDate"),
                                               .noOfPieces = job.Field(Of Integer)("noOfPieces"),
                                               .trackingType = job.Field(Of String)("trackingType"),
                                               .barCode = job.Field(Of String)("barCode"),
                                               .USPSStatus = job.Field(Of String)("USPSStatus"),
                                               .USPSStatusDateTime = job.Field(Of Date)("USPSStatusDateTime"),
                                               .ClientID = If(project Is Nothing, 0, project.Field(Of Integer)("ClientID")),
                                               .CompanyName = If(project Is Nothing, Nothing, project.Field(Of String)("CompanyName")),
                                               .RentManagerAccountID = If(project Is Nothing, 0, project.Field(Of Integer)("RentManagerAccountID")),
                                               .jobCost = job.Field(Of Decimal)("jobCost")
                                               }

            Dim JobDatatable As DataTable = CreateJobsDatatable()
            ' Enumeration happens here, so any exception from the inline key expression surfaces
            ' at this ToList.
            Dim jobList = c2mJobsLINQ.ToList

            If InvoicedJobsOnly Then
                jobList = (From j In jobList Where j.invoice <> String.Empty).ToList
            End If
            If MailedJobsOnly Then
                jobList = (From j In jobList Where j.jobStatus = "Mailed").ToList
            End If
            If NotCanceled Then
                jobList = (From j In jobList Where Not j.jobStatus = "Canceled").ToList
            End If

            ' Same name-based load as in the synchronous method; here the project column is filled
            ' as well, because the anonymous rows carry a project member.
            Using r = ObjectReader.Create(jobList)
                JobDatatable.Load(r)
            End Using

            Return JobDatatable

        End Function

    End Class


End Namespace
