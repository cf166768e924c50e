' Represents one line of a bill and moves such lines between the program and two stores.
' EditBillDetail and EditBillDetails serialize either this instance or a supplied list to JSON and
' post it to a bill's BillDetails endpoint through RentManagerAPIHelper, returning a
' PFDataResponse built from the API reply. GetBillDetailsForJobs reads the bill detail records
' tied to a set of mail jobs and one send-mail transaction type from the database; both public
' overloads feed the same private query.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Public Class BillDetail
    Public Property BillDetailID As Integer
    Public Property BillID As Integer
    Public Property PropertyID As Integer
    Public Property UnitID As Integer
    Public Property Is1099 As Boolean
    Public Property Amount As Decimal
    Public Property AmountAllocated As Decimal
    Public Property GLAccountID As Integer
    Public Property Comment As String
    Public Property AccountID As Integer
    Public Property InvoiceDetailID As Integer
    Public Property IsBillable As Boolean
    Public Property IsPrimaryOwner As Boolean
    Public Property ConcurrencyID As Integer
    Public Property MetaTag As String
    Public Property [Property] As Properties
    Public Property Unit As Units
    Public Property GLAccount As GLAccount

    Public Function EditBillDetail(RestURL As String, APIToken As String, BillID As Integer, FieldsToSave As String) As PFDataResponse
        Dim CE As New PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper
        Dim APIResponse As RMAPIResponse
        Dim JSONSettings As New JsonSerializerSettings
        Dim jsonString As String
        Dim endpoint As String

        JSONSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        ' The whole instance, including any nested Property, Unit and GLAccount objects, becomes
        ' the request body; FieldsToSave is appended verbatim as the fields query value, so the
        ' caller must supply it in the form the endpoint expects.
        jsonString = JsonConvert.SerializeObject(Me, JSONSettings)
        endpoint = "/Bills/" & BillID.ToString & "/BillDetails?fields=" & FieldsToSave

        APIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, endpoint, jsonString)
        ' The raw API reply is not returned; the caller sees only what ProcessRMAPIError records
        ' in CE.
        CE.ProcessRMAPIError(APIResponse, False)
        Return CE
    End Function

    Public Function EditBillDetails(
        RestURL As String,
        APIToken As String,
        BillID As Integer,
        BillDetails As List(Of BillDetail),
        FieldsToSave As String
    ) As PFDataResponse
        Dim CE As New PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper
        Dim APIResponse As RMAPIResponse
        Dim JSONSettings As New JsonSerializerSettings
        Dim jsonString As String
        Dim endpoint As String

        JSONSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        ' The list, not this instance, is serialized as one JSON array, so a single post sends
        ' every detail; the bill in the URL comes from the BillID argument, not from each item's
        ' own BillID.
        jsonString = JsonConvert.SerializeObject(BillDetails, JSONSettings)
        endpoint = "/Bills/" & BillID.ToString & "/BillDetails?fields=" & FieldsToSave

        APIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, endpoint, jsonString)
        CE.ProcessRMAPIError(APIResponse, False)
        Return CE
    End Function

    Public Function GetBillDetailsForJobs(ConnectionString As String, Jobs As List(Of C2MJob.job), TransactionType As SendMailTransaction.SendMailTransactionType) As DataTable
        Return GetBillDetailsForJobs(ConnectionString, Nothing, Jobs, TransactionType)
    End Function

    Public Function GetBillDetailsForJobs(BridgeParams As DbBridgeConnectionParams, Jobs As List(Of C2MJob.job), TransactionType As SendMailTransaction.SendMailTransactionType) As DataTable
        Return GetBillDetailsForJobs(Nothing, BridgeParams, Jobs, TransactionType)
    End Function

    ''' <summary>
    ''' Reached only through the two public overloads, each of which passes Nothing for the other
    ''' connection argument; both arguments go unchanged to DataProvider.GetDataTable.
    ''' </summary>
    Private Function GetBillDetailsForJobs(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, Jobs As List(Of C2MJob.job), TransactionType As SendMailTransaction.SendMailTransactionType) As DataTable
        Dim DT As DataTable
        Dim DP As New DataProvider
        Dim JobIDList As String
        Dim JobIDs As String()
        Dim SQL As String

        ' Job ids become a comma-separated list for the IN clause, e.g. jobs with ids 12 and 15
        ' give "12,15".
        JobIDs = (From x In Jobs
                  Select s = x.id.ToString).ToArray
        JobIDList = String.Join(",", JobIDs)

        ' Each row pairs a bill detail record with columns from its parent bill and send-mail
        ' transaction; the TransactionType enum is matched by its integer value.
        SQL = String.Format("
            select SMT.SendMailID, 
            SMTB.SendMailTransactionID, SMTB.BillID, SMTB.AccountID, SMTB.Amount, SMTB.TransactionDate, 
            SMTB.Reference, 
            SMTBD.SendMailTransactionBillID, SMTBD.C2MJobID, SMTBD.BillDetailID, 
            SMTBD.PropertyID, SMTBD.Amount, SMTBD.IsCanceled, SMTBD.CanceledOn, SMTBD.CanceledByUserID 
            From SendMailTransactionBillDetail SMTBD 
            inner Join SendMailTransactionBill SMTB on SMTBD.SendMailTransactionBillID = SMTB.ID 
            inner Join SendMailTransaction SMT on SMTB.SendMailTransactionID = SMT.ID 
            where SMTBD.C2MJobID in ({0}) 
            and SMT.SendMailTransactionTypeID = {1} 
            ", JobIDList,
             CInt(TransactionType)
            )

        DT = DP.GetDataTable(ConnectionString, BridgeParams, SQL)

        Return DT
    End Function
End Class
