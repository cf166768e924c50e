' Holds one credit-card transaction with its detail lines for posting to the API, and runs the
' read-only database queries that total reconciled but not yet billed card activity.
' AddCreditCardTransaction copies its arguments onto the instance and serializes the whole object
' as the request body, so the public properties define the JSON shape. The query methods combine
' checks and credit-card transactions whose ReconcileID exceeds a last-billed reconcile ID. Each
' detail amount counts as is when IsDebitCreditSwitched is 0 and negated when it is 1. The methods
' drill down from totals per card, to per property and unit, to per owner, and then to one owner's
' individual lines.
Imports System.Security.Cryptography
Imports Newtonsoft.Json

''' <summary>
''' Each field backs a plain read/write property with no checks, and the property names become the
''' JSON keys when the instance is serialized.
''' </summary>
Public Class CreditCardTransaction
    Private _ID As Integer
    Private _CreditCardID As Integer
    Private _AccountID As Integer
    Private _Reference As String
    Private _Comment As String
    Private _Amount As Decimal
    Private _TransactionDate As Date
    ''' <summary>
    ''' Detail lines travel with the transaction; JsonConvert writes them as a nested array under
    ''' the CreditCardTransactionDetails key.
    ''' </summary>
    Private _CreditCardTransactionDetails As List(Of CreditCardTransactionDetail)

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property
    Public Property CreditCardID As Integer
        Get
            Return _CreditCardID
        End Get
        Set(value As Integer)
            _CreditCardID = value
        End Set
    End Property
    Public Property AccountID As Integer
        Get
            Return _AccountID
        End Get
        Set(value As Integer)
            _AccountID = value
        End Set
    End Property
    Public Property Reference As String
        Get
            Return _Reference
        End Get
        Set(value As String)
            _Reference = value
        End Set
    End Property
    Public Property Comment As String
        Get
            Return _Comment
        End Get
        Set(value As String)
            _Comment = value
        End Set
    End Property
    Public Property Amount As Decimal
        Get
            Return _Amount
        End Get
        Set(value As Decimal)
            _Amount = value
        End Set
    End Property
    Public Property TransactionDate As Date
        Get
            Return _TransactionDate
        End Get
        Set(value As Date)
            _TransactionDate = value
        End Set
    End Property
    Public Property CreditCardTransactionDetails As List(Of CreditCardTransactionDetail)
        Get
            Return _CreditCardTransactionDetails
        End Get
        Set(value As List(Of CreditCardTransactionDetail))
            _CreditCardTransactionDetails = value
        End Set
    End Property
    ''' <summary>
    ''' Posts a new transaction to /CreditCardTransactions/. The arguments overwrite this instance's
    ''' properties, then the instance itself is serialized and sent, so the object keeps these
    ''' values after the call.
    ''' </summary>
    Public Function AddCreditCardTransaction(ByVal RestURL As String, ByVal APIToken As String, ByVal CreditCardID As Integer, ByVal AccountID As Integer, ByVal Reference As String, ByVal Comment As String, ByVal TransactionDate As Date, ByVal CreditCardTransactionDetails As List(Of CreditCardTransactionDetail)) As PFDataResponse
        Dim PFDataResponse As New PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper

        ' The body therefore carries ID -1 whatever the instance held before.
        Me.ID = -1
        Me.CreditCardID = CreditCardID
        Me.AccountID = AccountID
        Me.Reference = Reference
        Me.Comment = Comment
        Me.TransactionDate = TransactionDate
        Me.CreditCardTransactionDetails = CreditCardTransactionDetails

        Dim RMAPIResource As String
        RMAPIResource = "/CreditCardTransactions/"

        ' Amount is not assigned in this method, so the serialized value is whatever the instance
        ' already holds, which is 0 on a fresh instance.
        Dim RequestData As String = JsonConvert.SerializeObject(Me)
        Dim RMAPIResponse As RMAPIResponse = RentManagerAPIHelper.PostRentManagerData(RestURL, APIToken, RMAPIResource, RequestData)
        ' The returned PFDataResponse carries the outcome as ProcessRMAPIError recorded it.
        PFDataResponse.ProcessRMAPIError(RMAPIResponse, False)

        Return PFDataResponse
    End Function
    ''' <summary>
    ''' Rebuilds a comma-separated ID list, keeping only entries that parse as Long after trimming
    ''' and writing them back in plain numeric form; for example ' 12, 34 ,x,' gives '12,34'. Null
    ''' or empty input is returned unchanged, and a list with no valid entries becomes an empty
    ''' string.
    ''' </summary>
    Private Function SafeIDList(ByVal IDs As String) As String
        If String.IsNullOrEmpty(IDs) Then Return IDs
        Dim SafeIDs As New List(Of String)
        Dim IDValue As Long
        For Each IDText As String In IDs.Split(","c)
            If Long.TryParse(IDText.Trim(), IDValue) Then SafeIDs.Add(IDValue.ToString())
        Next
        Return String.Join(",", SafeIDs)
    End Function
    ''' <summary>
    ''' Totals unbilled reconciled activity per card for the given comma-separated card IDs. It
    ''' returns one row per card ID and name, with the summed Amount and the highest ReconcileID
    ''' found in Reconciles for that card.
    ''' </summary>
    Public Function GetNonProcessedReconciledTransactionsByCard(ByVal ConnectionString As String, ByVal PropertyManagementCompanyCreditCardIDs As String, ByVal LastCreditCardReconcileIDBilled As Integer) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim Sql As String

        ' The list is spliced into four IN (...) clauses, so it is reduced to numeric entries
        ' first.
        PropertyManagementCompanyCreditCardIDs = SafeIDList(PropertyManagementCompanyCreditCardIDs)
        ' An empty list would leave 'IN ()', which is not valid SQL. 'IN (NULL)' is valid and
        ' matches no row, so the query returns an empty table instead.
        If String.IsNullOrEmpty(PropertyManagementCompanyCreditCardIDs) Then PropertyManagementCompanyCreditCardIDs = "NULL"

        ' Four UNION ALL branches cover check details and card-transaction details, each split by
        ' IsDebitCreditSwitched, with the switched rows negated. For a card with a check detail of
        ' 100 (flag 0) and a card detail of 30 (flag 1), the outer SUM gives 70. LastReconcileID
        ' comes from the same subquery on every row of a card, so MAX carries it through the GROUP
        ' BY, and the cards come out ordered by it.
        Sql = "SELECT CreditCardID, CreditCardName, " _
            & "Sum(Amount) AS Amount, " _
            & "Max(LastReconcileID) AS LastReconcileID " _
            & "FROM ( " _
            & "SELECT C.BankID AS CreditCardID, GL.NAME As CreditCardName, " _
            & "CD.Amount, ( " _
            & "Select MAX(R.ReconcileID) " _
            & "From Reconciles R " _
            & "Where R.BankID = C.BankID) As LastReconcileID " _
            & "From Checks C " _
            & "INNER Join CheckDetails CD ON C.CheckID = CD.CheckID " _
            & "INNER Join GLAccounts GL ON C.BankID = GL.GLAccountID " _
            & "WHERE C.BankID In (" + PropertyManagementCompanyCreditCardIDs + ") " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 0 " _
            & "UNION ALL " _
            & "SELECT C.BankID AS CreditCardID, GL.NAME As CreditCardName, " _
            & "(CD.Amount * -1) as Amount, ( " _
            & "Select MAX(R.ReconcileID) " _
            & "From Reconciles R " _
            & "Where R.BankID = C.BankID) As LastReconcileID " _
            & "From Checks C " _
            & "INNER Join CheckDetails CD ON C.CheckID = CD.CheckID " _
            & "INNER Join GLAccounts GL ON C.BankID = GL.GLAccountID " _
            & "WHERE C.BankID In (" + PropertyManagementCompanyCreditCardIDs + ") " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 1 " _
            & "UNION ALL " _
            & "Select CCT.CreditCardID, GL.NAME As CreditCardName, CCTD.Amount, ( " _
            & "Select MAX(R.ReconcileID) " _
            & "From Reconciles R " _
            & "Where R.BankID = CCT.CreditCardID) As LastReconcileID " _
            & "From CreditCardTransactions CCT  " _
            & "INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & "INNER Join GLAccounts GL ON CCT.CreditCardID = GL.GLAccountID " _
            & "WHERE CCT.CreditCardID In (" + PropertyManagementCompanyCreditCardIDs + ") " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 0 " _
            & "UNION ALL " _
            & "Select CCT.CreditCardID, GL.NAME As CreditCardName, (CCTD.Amount * -1) as Amount, ( " _
            & "Select MAX(R.ReconcileID) " _
            & "From Reconciles R " _
            & "Where R.BankID = CCT.CreditCardID) As LastReconcileID " _
            & "From CreditCardTransactions CCT  " _
            & "INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & "INNER Join GLAccounts GL ON CCT.CreditCardID = GL.GLAccountID " _
            & "WHERE CCT.CreditCardID In (" + PropertyManagementCompanyCreditCardIDs + ") " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 1 " _
            & ") CCAndBank " _
            & "GROUP BY CreditCardID, CreditCardName " _
            & "ORDER BY LastReconcileID "

        Return MySQLHelper.GetDataTable(ConnectionString, Sql)
    End Function
    ''' <summary>
    ''' Uses the same four-branch union for a single card, summed per PropertyID and UnitID taken
    ''' from the detail EntityID and SubEntityID, so each property and unit pair on the card gets
    ''' one net amount.
    ''' </summary>
    Public Function GetNonProcessedReconciledTransactions(ByVal ConnectionString As String, ByVal CreditCardID As Integer, ByVal LastCreditCardReconcileIDBilled As Integer) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim Sql As String

        ' Checks match the card through BankID and card transactions through CreditCardID. Both
        ' are limited to ReconcileID greater than the last billed value, so passing 0 includes
        ' every row with a positive reconcile ID.
        Sql = "SELECT CreditCardID, PropertyID, UnitID, " _
            & "SUM(Amount) AS Amount " _
            & "FROM ( " _
            & "SELECT C.BankID AS CreditCardID, CD.EntityID As PropertyID, CD.SubEntityID As UnitID, CD.Amount " _
            & "From checks C " _
            & "INNER Join CheckDetails CD ON C.CheckID = CD.CheckID " _
            & "WHERE C.BankID = " + CreditCardID.ToString() + " " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 0 " _
            & "UNION ALL " _
            & "SELECT C.BankID AS CreditCardID, CD.EntityID As PropertyID, CD.SubEntityID As UnitID, (CD.Amount * -1) As Amount " _
            & "From checks C " _
            & "INNER Join CheckDetails CD ON C.CheckID = CD.CheckID " _
            & "WHERE C.BankID = " + CreditCardID.ToString() + " " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 1 " _
            & "UNION ALL " _
            & "Select CCT.CreditCardID, CCTD.EntityID As PropertyID, CCTD.SubEntityID As UnitID, CCTD.Amount " _
            & "From CreditCardTransactions CCT " _
            & "INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & "WHERE CCT.CreditCardID = " + CreditCardID.ToString() + " " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 0 " _
            & "UNION ALL " _
            & "Select CCT.CreditCardID, CCTD.EntityID As PropertyID, CCTD.SubEntityID As UnitID, (CCTD.Amount * -1) As Amount " _
            & "From CreditCardTransactions CCT " _
            & "INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & "WHERE CCT.CreditCardID = " + CreditCardID.ToString() + " " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 1 " _
            & "ORDER BY CreditCardID, PropertyID, UnitID " _
            & ") AS CCAndChecks " _
            & "GROUP BY CreditCardID, PropertyID, UnitID "

        Return MySQLHelper.GetDataTable(ConnectionString, Sql)
    End Function
    ''' <summary>
    ''' Splits a card's unbilled amounts across owners. Each detail joins every owner contract on
    ''' its property and contributes Percentage / 100 of its amount, negated when switched. For
    ''' example, a 200 detail on a property with a 25 percent contract adds 50 to that owner.
    ''' Results are summed per owner ID and name.
    ''' </summary>
    Public Function GetNonProcessedReconciledTransactionsByOwnerForCard(ByVal ConnectionString As String, ByVal CreditCardID As Integer, ByVal LastCreditCardReconcileIDBilled As Integer) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim PFDataSystem As New PFDataSystem

        Dim Sql As String
        ' A contract counts when ContractTo is null or falls on or after the transaction's date.
        ' Date() drops the time part of TransactionDate, so a contract ending on that day still
        ' applies. Details on a property with no such contract, or whose owner has no Accounts
        ' row, fall out of the totals.
        Sql = "SELECT OwnerID, OwnerName, " _
            & "SUM(Amount) as Amount " _
            & "FROM ( " _
            & "SELECT OC.OwnerID, A.NAME As OwnerName, (OC.Percentage / 100 * CCTD.Amount) As Amount " _
            & "From CreditCardTransactions CCT " _
            & " INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & " INNER Join OwnerContracts OC ON CCTD.EntityID = OC.PropertyID " _
            & " INNER Join Accounts A ON OC.ownerID = A.AccountID " _
            & " WHERE CCT.CreditCardID = " + CreditCardID.ToString() + " " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 0 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(CCT.TransactionDate)) " _
            & "UNION ALL " _
            & "SELECT OC.OwnerID, A.NAME As OwnerName, (OC.Percentage / 100 * CCTD.Amount * -1) as Amount " _
            & "From CreditCardTransactions CCT " _
            & " INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & " INNER Join OwnerContracts OC ON CCTD.EntityID = OC.PropertyID " _
            & " INNER Join Accounts A ON OC.ownerID = A.AccountID " _
            & " WHERE CCT.CreditCardID = " + CreditCardID.ToString() + " " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 1 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(CCT.TransactionDate)) " _
            & "UNION ALL " _
            & "Select OC.OwnerID, A.NAME As OwnerName, (OC.Percentage / 100 * CD.Amount) as Amount " _
            & "From Checks C " _
            & " INNER Join checkdetails CD ON C.CheckID = CD.CheckID " _
            & " INNER Join OwnerContracts OC ON CD.EntityID = OC.PropertyID " _
            & " INNER Join Accounts A ON OC.ownerID = A.AccountID " _
            & " WHERE C.BankID = " + CreditCardID.ToString() + " " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 0 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(C.TransactionDate)) " _
            & "UNION ALL " _
            & "Select OC.OwnerID, A.NAME As OwnerName, (OC.Percentage / 100 * CD.Amount * -1) As Amount " _
            & "From Checks C " _
            & " INNER Join checkdetails CD ON C.CheckID = CD.CheckID " _
            & " INNER Join OwnerContracts OC ON CD.EntityID = OC.PropertyID " _
            & " INNER Join Accounts A ON OC.ownerID = A.AccountID " _
            & " WHERE C.BankID = " + CreditCardID.ToString() + " " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 1 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(C.TransactionDate)) " _
            & ") AS ChecksAndCC " _
            & "GROUP BY OwnerID, OwnerName "

        Return MySQLHelper.GetDataTable(ConnectionString, Sql)
    End Function
    ''' <summary>
    ''' Lists the individual lines behind one owner's total on one card, using the same percentage
    ''' split and sign rule as the per-owner totals. Each line also carries the transaction date,
    ''' property and unit names, GL account, and the payee account shown as the vendor.
    ''' </summary>
    Public Function GetNonProcessedReconciledTransactionsForCardAndOwner(ByVal ConnectionString As String, ByVal CreditCardID As Integer, ByVal OwnerID As Integer, ByVal LastCreditCardReconcileIDBilled As Integer) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim PFDataSystem As New PFDataSystem

        Dim Sql As String
        ' Entities and SubEntities are outer-joined, so a line with no property or unit still
        ' appears with null names. The payee, owner contract and GL account joins are inner, so a
        ' line missing any of them is dropped. Check details take their GL account from
        ' CashDebitID when unswitched and CashCreditID when switched. The final ORDER BY sorts the
        ' whole union by property short name, then unit name.
        Sql = "SELECT CCT.TransactionDate as Date, CCTD.EntityID AS PropertyID, E.Name as PropertyName, E.ShortName AS PropertyShortName, " _
            & "CCTD.SubEntityID As UnitID, s.Name As UnitName, " _
            & "GL.GLAccountID, GL.NAME As GLAccountName, A.AccountID As VendorID, A.Name As VendorName, " _
            & "CCTD.Comment, (OC.Percentage / 100 * CCTD.Amount) as Amount " _
            & "From CreditCardTransactions CCT " _
            & "INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & "INNER Join Accounts A On CCT.PayeeAccountID = A.AccountID " _
            & "INNER Join OwnerContracts OC ON CCTD.EntityID = OC.PropertyID " _
            & "INNER Join GLAccounts GL On CCTD.GLAccountID = GL.GLAccountID " _
            & "Left OUTER JOIN Entities E ON CCTD.EntityID = E.EntityID " _
            & "Left OUTER JOIN SubEntities S ON CCTD.SubEntityID = S.SubEntityID " _
            & "WHERE OC.OwnerID = " + OwnerID.ToString() + " " _
            & "And CCT.CreditCardID = " + CreditCardID.ToString() + " " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 0 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(CCT.TransactionDate)) " _
            & "UNION ALL " _
            & "SELECT CCT.TransactionDate as Date, CCTD.EntityID AS PropertyID, E.Name as PropertyName, E.ShortName AS PropertyShortName, " _
            & "CCTD.SubEntityID As UnitID, s.Name As UnitName, " _
            & "GL.GLAccountID, GL.NAME As GLAccountName, A.AccountID As VendorID, A.Name As VendorName, " _
            & "CCTD.Comment, (OC.Percentage / 100 * CCTD.Amount * -1) as Amount " _
            & "From CreditCardTransactions CCT " _
            & "INNER Join CreditCardTransactionDetails CCTD ON CCT.CreditCardTransactionID = CCTD.CreditCardTransactionID " _
            & "INNER Join Accounts A On CCT.PayeeAccountID = A.AccountID " _
            & "INNER Join OwnerContracts OC ON CCTD.EntityID = OC.PropertyID " _
            & "INNER Join GLAccounts GL On CCTD.GLAccountID = GL.GLAccountID " _
            & "Left OUTER JOIN Entities E ON CCTD.EntityID = E.EntityID " _
            & "Left OUTER JOIN SubEntities S ON CCTD.SubEntityID = S.SubEntityID " _
            & "WHERE OC.OwnerID = " + OwnerID.ToString() + " " _
            & "And CCT.CreditCardID = " + CreditCardID.ToString() + " " _
            & "And CCT.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CCTD.IsDebitCreditSwitched = 1 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(CCT.TransactionDate)) " _
            & "UNION ALL " _
            & "Select C.TransactionDate As Date, CD.EntityID As PropertyID, E.Name As PropertyName, E.ShortName AS PropertyShortName, " _
            & "CD.SubEntityID As UnitID, s.Name As UnitName, " _
            & "GL.GLAccountID, GL.NAME As GLAccountName, A.AccountID As VendorID, A.Name As VendorName, " _
            & "CD.Comment, (OC.Percentage / 100 * CD.Amount) As Amount " _
            & "From checks C " _
            & "INNER Join CheckDetails CD ON C.CheckID = CD.CheckID " _
            & "INNER Join Accounts A On C.PayeeAccountID = A.AccountID " _
            & "INNER Join OwnerContracts OC ON CD.EntityID = OC.PropertyID " _
            & "INNER Join GLAccounts GL On CD.CashDebitID = GL.GLAccountID " _
            & "Left OUTER JOIN Entities E ON CD.EntityID = E.EntityID " _
            & "Left OUTER JOIN SubEntities S ON CD.SubEntityID = S.SubEntityID " _
            & "WHERE OC.OwnerID = " + OwnerID.ToString() + " " _
            & "And C.BankID = " + CreditCardID.ToString() + " " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 0 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(C.TransactionDate)) " _
            & "UNION ALL " _
            & "Select C.TransactionDate As Date, CD.EntityID As PropertyID, E.Name As PropertyName, E.ShortName AS PropertyShortName, " _
            & "CD.SubEntityID As UnitID, s.Name As UnitName, " _
            & "GL.GLAccountID, GL.NAME As GLAccountName, A.AccountID As VendorID, A.Name As VendorName, " _
            & "CD.Comment, (OC.Percentage / 100 * CD.Amount * -1) as Amount " _
            & "From checks C " _
            & "INNER Join CheckDetails CD ON C.CheckID = CD.CheckID " _
            & "INNER Join Accounts A On C.PayeeAccountID = A.AccountID " _
            & "INNER Join OwnerContracts OC ON CD.EntityID = OC.PropertyID " _
            & "INNER Join GLAccounts GL On CD.CashCreditID = GL.GLAccountID " _
            & "Left OUTER JOIN Entities E ON CD.EntityID = E.EntityID " _
            & "Left OUTER JOIN SubEntities S ON CD.SubEntityID = S.SubEntityID " _
            & "WHERE OC.OwnerID = " + OwnerID.ToString() + " " _
            & "And C.BankID = " + CreditCardID.ToString() + " " _
            & "And C.ReconcileID > " + LastCreditCardReconcileIDBilled.ToString() + " " _
            & "And CD.IsDebitCreditSwitched = 1 " _
            & "AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(C.TransactionDate)) " _
            & "Order by PropertyShortName, UnitName "

        Return MySQLHelper.GetDataTable(ConnectionString, Sql)
    End Function
    ''' <summary>
    ''' Members take the values 0, 1 and 2 in declaration order.
    ''' </summary>
    Public Enum ReconciledAllYesNo
        ReconciledAll
        ReconciledYes
        ReconciledNo
    End Enum
End Class
