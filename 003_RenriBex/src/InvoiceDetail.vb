' Models one invoice line item and loads line items from two sources. GetInvoiceDetailsForInvoice
' reads one invoice's lines from the REST API through RentManagerAPIHelper.
' GetInvoiceDetailsForJobs reads stored SendMailTransaction invoice detail rows for a list of
' C2MJob jobs through DataProvider. The two public overloads of GetInvoiceDetailsForJobs differ
' only in connection form: each passes its own argument and Nothing for the other to one private
' method, which builds and runs the SQL.
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.ComponentModel

Public Class InvoiceDetail
    Private _InvoiceDetailID As Integer
    Private _InvoiceID As Integer
    Private _PropertyID As Integer
    ''' <summary>
    ''' Unlike the other ID fields, UnitID starts at -1 rather than 0, so an unassigned unit reads
    ''' -1.
    ''' </summary>
    Private _UnitID As Integer = -1
    Private _AccountID As Integer
    Private _InventoryItemID As Integer
    Private _Comment As String
    Private _UnitCost As Decimal
    Private _Quantity As Decimal
    Private _TotalPrice As Decimal
    Private _ChargeTypeID As Integer
    ''' <summary>
    ''' GetInvoiceDetailsForInvoice asks for charge type data only when IncludeChargeTypeInfo is
    ''' True.
    ''' </summary>
    Private _ChargeType As ChargeType
    Private _TransactionTypeID As String
    Private _TransactionID As Integer
    Private _MetaTag As String

    Public Property InvoiceDetailID() As Integer
        Get
            Return _InvoiceDetailID
        End Get
        Set(ByVal value As Integer)
            _InvoiceDetailID = value
        End Set
    End Property
    Public Property InvoiceID() As Integer
        Get
            Return _InvoiceID
        End Get
        Set(ByVal value As Integer)
            _InvoiceID = value
        End Set
    End Property
    Public Property PropertyID() As Integer
        Get
            Return _PropertyID
        End Get
        Set(ByVal value As Integer)
            _PropertyID = value
        End Set
    End Property
    Public Property UnitID() As Integer
        Get
            Return _UnitID
        End Get
        Set(ByVal value As Integer)
            _UnitID = value
        End Set
    End Property

    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(ByVal value As Integer)
            _AccountID = value
        End Set
    End Property

    Public Property InventoryItemID() As Integer
        Get
            Return _InventoryItemID
        End Get
        Set(ByVal value As Integer)
            _InventoryItemID = value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal value As String)
            _Comment = value
        End Set
    End Property
    Public Property UnitCost() As Decimal
        Get
            Return _UnitCost
        End Get
        Set(ByVal value As Decimal)
            _UnitCost = value
        End Set
    End Property

    Public Property Quantity() As Decimal
        Get
            Return _Quantity
        End Get
        Set(ByVal value As Decimal)
            _Quantity = value
        End Set
    End Property
    Public Property TotalPrice() As Decimal
        Get
            Return _TotalPrice
        End Get
        Set(ByVal value As Decimal)
            _TotalPrice = value
        End Set
    End Property

    Public Property ChargeTypeID() As Integer
        Get
            Return _ChargeTypeID
        End Get
        Set(ByVal value As Integer)
            _ChargeTypeID = value
        End Set
    End Property

    Public Property ChargeType() As ChargeType
        Get
            Return _ChargeType
        End Get
        Set(ByVal value As ChargeType)
            _ChargeType = value
        End Set
    End Property

    Public Property TransactionTypeID() As String
        Get
            Return _TransactionTypeID
        End Get
        Set(ByVal value As String)
            _TransactionTypeID = value
        End Set
    End Property

    Public Property TransactionID() As Integer
        Get
            Return _TransactionID
        End Get
        Set(ByVal value As Integer)
            _TransactionID = value
        End Set
    End Property
    Public Property MetaTag As String
        Get
            Return _MetaTag
        End Get
        Set(value As String)
            _MetaTag = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a GET path for one invoice's details, restricted to a fixed field list, and hands it
    ''' to RentManagerAPIHelper.GetRentManagerData, which returns a typed response. Properties
    ''' missing from the list, such as InvoiceID, AccountID and UnitID, are not requested.
    ''' </summary>
    Public Function GetInvoiceDetailsForInvoice(ByVal RestURL As String,
                                    ByVal APIToken As String,
                                    ByVal InvoiceID As Integer,
                                   Optional ByVal IncludeChargeTypeInfo As Boolean = False) _
                                    As PFDataResponse(Of InvoiceDetail)

        Dim ChargeTypeString As String = If(IncludeChargeTypeInfo, "ChargeType(Name,Description,GLAccountID),", String.Empty)
        ' Each variant ends with a comma, which the next line strips. With the flag False the list
        ' ends "...,LineNumber". With the flag True it ends
        ' "...,LineNumber,ChargeType(Name,Description,GLAccountID)".
        Dim Fields As String = "?fields=InvoiceDetailID,PropertyID,Comment,UnitCost,Quantity,TotalPrice,ChargeTypeID,TransactionID,LineNumber," & ChargeTypeString
        Fields = Fields.TrimEnd(","c)

        ' Starts with "&" because Fields already opened the query string with "?". With the flag
        ' False this stays empty.
        Dim Embeds As String = If(IncludeChargeTypeInfo, "&embeds=ChargeType,", String.Empty)
        Embeds = Embeds.TrimEnd(","c)

        ' For InvoiceID 42 with the flag True this gives
        ' "/Invoices/42/InvoiceDetails?fields=...,ChargeType(Name,Description,GLAccountID)&embeds=ChargeType".
        Dim ActionURL As String = "/Invoices/" & InvoiceID.ToString & "/InvoiceDetails" & Fields & Embeds

        Dim rmapi As New RentManagerAPIHelper

        Return rmapi.GetRentManagerData(Of InvoiceDetail)(RestURL, APIToken, ActionURL)

    End Function
    ''' <summary>
    ''' Connection-string form; the bridge parameters go through as Nothing.
    ''' </summary>
    Public Function GetInvoiceDetailsForJobs(ByVal ConnectionString As String,
                                             ByVal Jobs As List(Of C2MJob.job),
                                             ByVal TransactionType As SendMailTransaction.SendMailTransactionType) As DataTable

        Return GetInvoiceDetailsForJobs(ConnectionString, Nothing, Jobs, TransactionType)

    End Function
    ''' <summary>
    ''' Bridge form; the connection string goes through as Nothing.
    ''' </summary>
    Public Function GetInvoiceDetailsForJobs(ByVal BridgeParams As DbBridgeConnectionParams,
                                             ByVal Jobs As List(Of C2MJob.job),
                                             ByVal TransactionType As SendMailTransaction.SendMailTransactionType) As DataTable

        Return GetInvoiceDetailsForJobs(Nothing, BridgeParams, Jobs, TransactionType)

    End Function
    ''' <summary>
    ''' Returns one row per stored invoice detail whose C2MJobID is among the given jobs and whose
    ''' parent transaction has the requested type.
    ''' </summary>
    Private Function GetInvoiceDetailsForJobs(ByVal ConnectionString As String,
                                             ByVal BridgeParams As DbBridgeConnectionParams,
                                             ByVal Jobs As List(Of C2MJob.job),
                                             ByVal TransactionType As SendMailTransaction.SendMailTransactionType) As DataTable

        Dim dp As New DataProvider

        ' Builds a VALUES list. Job IDs 5, 8 and 9 join to "5),(8),(9", and the next step wraps
        ' that as "(5),(8),(9)". An empty Jobs list leaves the string empty.
        Dim JobIDsCSV As String = String.Join("),(", (From x In Jobs Select s = x.id.ToString).ToArray)
        If JobIDsCSV.Length > 0 Then
            JobIDsCSV = $"({JobIDsCSV})"
        End If

        ' With no job IDs the INSERT is left out, so @JobIDs stays empty and the inner join
        ' returns no rows. JobID is the table variable's primary key, so job IDs must be distinct
        ' or the INSERT fails. The transaction type is compared as the enum's integer value.
        Dim sql As String = $"
            DECLARE @JobIDs TABLE (JobID INT Primary Key);

            {If(JobIDsCSV.Length > 0, "INSERT INTO @JobIDs (JobID) VALUES " & JobIDsCSV & ";", String.Empty)}

            select SMT.SendMailID, 
            SMTI.SendMailTransactionID, SMTI.InvoiceID, SMTI.PropertyID, SMTI.AccountID, SMTI.Comment, SMTI.DueDate, 
            SMTI.InvoiceDate, SMTI.TotalAmount, 
            SMTID.C2MJobID, SMTID.SendMailTransactionInvoiceID, SMTID.InvoiceDetailID, 
            SMTID.PropertyID, SMTID.AccountID, SMTID.InventoryItemID, SMTID.ChargeTypeID, SMTID.Quantity, 
            SMTID.UnitCost, SMTID.IsCanceled, SMTID.CanceledOn, SMTID.CanceledByUserID 
            From SendMailTransactionInvoiceDetail SMTID 
            inner Join SendMailTransactionInvoice SMTI on SMTID.SendMailTransactionInvoiceID = SMTI.ID 
            inner Join SendMailTransaction SMT on SMTI.SendMailTransactionID = SMT.ID 
            inner join @JobIDs TJ on SMTID.C2MJobID = TJ.JobID 
            And SMT.SendMailTransactionTypeID = {Convert.ToInt32(TransactionType)} 
            "

        ' Only one of ConnectionString and BridgeParams is non-Nothing here; DataProvider receives
        ' both.
        Return dp.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    ''' <summary>
    ''' Holds an invoice, one of its details and that detail's charge type together in a single
    ''' object.
    ''' </summary>
    Public Class InvoiceWithDetailsFlattenedModel
        Public Property Invoice As Invoice
        Public Property InvoiceDetail As InvoiceDetail
        Public Property ChargeType As ChargeType
    End Class

End Class
