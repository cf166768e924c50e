' Reads and maintains a client's credit-card GL accounts from two sources. The REST API, reached
' through RentManagerAPIHelper, supplies the card list and handles transaction deletion. A
' database, reached through DataProvider or MySQLHelper, holds the client's
' property-management-company card assignments and the card transactions. Each public overload
' that takes either a connection string or DbBridgeConnectionParams forwards to one private
' worker, passing Nothing for the other argument. API calls follow one pattern: build a resource
' path, call the helper, then let PFDataResponse.ProcessRMAPIError record the outcome. The last
' billed reconcile ID lives on the client record and is read and written through Client.
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Public Class CreditCard
    ''' <summary>
    ''' Column name on the client row that GetLastCreditCardReconcileIDBilled reads.
    ''' </summary>
    Const ControlColumnLastCreditCardReconciledIDBilled As String = "LastCreditCardReconcileIDBilled"
    ''' <summary>
    ''' Returns one row per GL account of the filtered account type from the API, with its fields
    ''' renamed into CreditCardID, CreditCardName, Reference and IsActive. With ActiveOnly the
    ''' filters value gains a second condition after a semicolon, ';IsActive,eq,True', so both must
    ''' hold.
    ''' </summary>
    Public Function GetCreditCards(ByVal RestURL As String, ByVal APIToken As String, Optional ByVal ActiveOnly As Boolean = True) As DataTable
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFDataResponse As New PFDataResponse
        Dim URLResource As String
        Dim Result As DataTable = New DataTable
        Dim RMAPIResponse As RMAPIResponse

        URLResource = "/GLAccounts?fields=GLAccountID,IsActive,Name,Reference&filters=GeneraLedgerAccountType.GLAccountTypeID,eq,15" & If(ActiveOnly, ";IsActive,eq,True", String.Empty)

        RMAPIResponse = RentManagerAPIHelper.GetRentManagerData(RestURL, APIToken, URLResource)
        PFDataResponse.ProcessRMAPIError(RMAPIResponse, False)

        ' The columns are added before the return code is checked, so a failed call or an empty
        ' body still returns a table with this schema and zero rows.
        Result.Columns.Add("CreditCardID", Type.GetType("System.Int32"))
        Result.Columns.Add("CreditCardName", Type.GetType("System.String"))
        Result.Columns.Add("Reference", Type.GetType("System.String"))
        Result.Columns.Add("IsActive", Type.GetType("System.Boolean"))
        ' The body is parsed only when ProcessRMAPIError left ReturnCode at 0 and the body is
        ' non-empty; it must be a JSON array of objects, and each field is copied by name.
        If PFDataResponse.ReturnCode = 0 And (Not String.IsNullOrEmpty(RMAPIResponse.ReturnData)) Then
            Dim CreditCardsList As JArray = JArray.Parse(RMAPIResponse.ReturnData)
            Dim CreditCardObject As JObject
            Dim CreditCardDR As DataRow
            For Each CreditCardObject In CreditCardsList
                CreditCardDR = Result.NewRow
                CreditCardDR.Item("CreditCardID") = CreditCardObject.Item("GLAccountID")
                CreditCardDR.Item("CreditCardName") = CreditCardObject.Item("Name")
                CreditCardDR.Item("Reference") = CreditCardObject.Item("Reference")
                CreditCardDR.Item("IsActive") = CreditCardObject.Item("IsActive")
                Result.Rows.Add(CreditCardDR)
            Next
        End If

        Return Result
    End Function
    Public Function GetPropertyManagementCompanyCreditCards(ByVal ConnectionString As String, ByVal ClientID As String) As DataTable
        Return GetPropertyManagementCompanyCreditCards(ConnectionString, Nothing, ClientID)
    End Function
    Public Function GetPropertyManagementCompanyCreditCards(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As String) As DataTable
        Return GetPropertyManagementCompanyCreditCards(Nothing, BridgeParams, ClientID)
    End Function
    ''' <summary>
    ''' Database rows for the client whose IsPropertyManagementCompanyCreditCard flag is 1. ClientID
    ''' arrives as text and is parsed to Long; if it does not parse, TryParse leaves 0 and the query
    ''' runs for ClientID 0, so only the numeric value reaches the SQL.
    ''' </summary>
    Private Function GetPropertyManagementCompanyCreditCards(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As String) As DataTable
        Dim DataProvider As New DataProvider
        Dim Sql As String
        Dim ClientIDValue As Long
        Long.TryParse(ClientID, ClientIDValue)
        Sql = "SELECT GLA.ClientID, GLA.GLAccountID as CreditCardID, GLA.VendorID, GLA.IsPropertyManagementCompanyCreditCard From ClientGLAccounts GLA WHERE GLA.ClientID = " & ClientIDValue.ToString() & " AND GLA.IsPropertyManagementCompanyCreditCard = 1 "

        Return DataProvider.GetDataTable(ConnectionString, BridgeParams, Sql)
    End Function
    ''' <summary>
    ''' Joins the CreditCardID values with commas and no trailing comma: rows 12 and 34 give
    ''' '12,34', and no rows give an empty string. The Int32 ClientID is converted to the String
    ''' parameter of the overload called.
    ''' </summary>
    Public Function GetPropertyManagementCompanyCreditCardIDsAsString(ByVal BridgeParams As DbBridgeConnectionParams, ClientID As Int32) As String
        Dim Result As String = ""
        Dim ClientCreditTable As DataTable = GetPropertyManagementCompanyCreditCards(BridgeParams, ClientID)
        Dim ClientCreditRow As DataRow
        Dim ClientCreditCount As Int32
        For Each ClientCreditRow In ClientCreditTable.Rows
            ClientCreditCount += 1
            Result += ClientCreditRow.Item("CreditCardID").ToString()
            If ClientCreditCount < ClientCreditTable.Rows.Count Then Result += ","
        Next

        Return Result
    End Function
    ''' <summary>
    ''' Returns the stored value only when Client.GetClient returns exactly one row; zero or several
    ''' rows yield 0.
    ''' </summary>
    Public Function GetLastCreditCardReconcileIDBilled(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer) As Integer
        Dim Client As New Client
        Dim ClientTable As DataTable = Client.GetClient(BridgeParams, ClientID)

        If ClientTable.Rows.Count = 1 Then
            Dim ClientRow As DataRow = ClientTable(0)
            ' The column value is converted implicitly to the Integer return type.
            Return ClientRow.Item(ControlColumnLastCreditCardReconciledIDBilled)
        Else
            Return 0
        End If
    End Function
    Public Function SetLastCreditCardReconcileIDBilled(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal LastCreditCardReconcileIDBilled As Integer) As Integer
        Dim Client As New Client
        Return Client.SetLastCreditCardReconcileIDBilled(BridgeParams, ClientID, LastCreditCardReconcileIDBilled)
    End Function
    Public Function RefreshPropertyManagementCompanyCreditCards(ByVal ConnectionString As String, ByVal ClientID As Integer, ByVal NewData As String) As Integer
        Return RefreshPropertyManagementCompanyCreditCards(ConnectionString, Nothing, ClientID, NewData)
    End Function
    Public Function RefreshPropertyManagementCompanyCreditCards(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal NewData As String) As Integer
        Return RefreshPropertyManagementCompanyCreditCards(Nothing, BridgeParams, ClientID, NewData)
    End Function
    ''' <summary>
    ''' Replaces the client's card assignments: every ClientGLAccounts row for the client is
    ''' deleted, then one row is inserted per item in the NewData JSON list, and the number of
    ''' inserts is returned.
    ''' </summary>
    Private Function RefreshPropertyManagementCompanyCreditCards(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal NewData As String) As Integer
        Dim DataProvider As New DataProvider
        Dim Sql As String
        Sql = "delete from ClientGLAccounts where ClientID = " & ClientID.ToString() & " "
        DataProvider.ExecuteSQLStatement(ConnectionString, BridgeParams, Sql)

        Dim Count As Int32
        ' The delete has already run by this point, so if NewData cannot be deserialized the
        ' client is left with no rows.
        Dim CreditCardList As List(Of ClientGLAccount) = JsonConvert.DeserializeObject(Of List(Of ClientGLAccount))(NewData)
        Dim CreditCard As ClientGLAccount
        For Each CreditCard In CreditCardList
            ' No column list is given, so the values must follow the table's column order:
            ' ClientID, GLAccountID, VendorID, then the flag written as 1 or 0 by Convert.ToInt32.
            Sql = "insert into ClientGLAccounts values (" & ClientID.ToString() & "," & CreditCard.GLAccountID.ToString() & "," & CreditCard.VendorID.ToString() & "," & Convert.ToInt32(CreditCard.IsPropertyManagementCompanyCreditCard) & ") "
            DataProvider.ExecuteSQLStatement(ConnectionString, BridgeParams, Sql)
            Count += 1
        Next

        Return Count
    End Function

    ''' <summary>
    ''' Returns transactions dated on or after FromDate, and also on or before ToDate when one is
    ''' given; both dates are sent as yyyy-MM-dd text.
    ''' </summary>
    Public Function GetCreditCardTransactionsForDateRange(ByVal ConnectionString As String, ByVal FromDate As Date, Optional ByVal ToDate As Date = Nothing) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim Sql As String

        Sql = "SELECT * from CreditCardTransactions C WHERE C.TransactionDate >= '" + FromDate.ToString("yyyy-MM-dd") + "' "
        ' An omitted ToDate stays at Nothing, the Date default, so the upper bound is left off.
        If Not ToDate = Nothing Then
            Sql = Sql & "AND C.TransactionDate <= '" + ToDate.ToString("yyyy-MM-dd") + "' "
        End If
        Return MySQLHelper.GetDataTable(ConnectionString, Sql)
    End Function
    ''' <summary>
    ''' Sends a DELETE for /CreditCardTransactions/{id} and returns the outcome as ProcessRMAPIError
    ''' recorded it.
    ''' </summary>
    Public Function DeleteCreditCardTransaction(ByVal RestURL As String, ByVal APIToken As String, ByVal CreditCardTransactionID As Integer) As PFDataResponse
        Dim PFDataResponse As New PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim URLResource As String
        Dim RMAPIResponse As RMAPIResponse
        URLResource = "/CreditCardTransactions/" & CreditCardTransactionID.ToString()
        RMAPIResponse = RentManagerAPIHelper.DeleteRentManagerData(RestURL, APIToken, URLResource)
        PFDataResponse.ProcessRMAPIError(RMAPIResponse, False)
        Return PFDataResponse
    End Function
End Class
