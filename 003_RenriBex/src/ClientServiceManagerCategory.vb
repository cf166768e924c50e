''' <summary>
''' Holds one mapping from a client and a Service Manager category to a name, GL account, inventory
''' item and charge type, and reads or rebuilds those mappings in the ClientServiceManagerCategory
''' table. Each operation has public overloads taking either a connection string or
''' DbBridgeConnectionParams. These forward, with Nothing for the other, to a private version that
''' builds the SQL and runs it through a new DataProvider. The two lookups return DataTables with
''' the same six columns, and the refresh takes the client's whole new set as a JSON array and swaps
''' it in.
''' </summary>
Public Class ClientServiceManagerCategory

#Region "Properties"
#Region "Backing Variables"
    ''' <summary>
    ''' Plain backing fields behind pass-through properties; Json.NET fills them from matching JSON
    ''' property names, and a name absent from an item leaves its field at 0 or Nothing.
    ''' </summary>
    Private _ClientID As Integer
    Private _ServiceManagerCategoryID As Integer
    Private _Name As String
    Private _GLAccountID As Integer
    Private _InventoryItemID As Integer
    Private _ChargeTypeID As Integer

#End Region
#Region "Simple Properties"

    Public Property ClientID() As Integer
        Get
            Return _ClientID
        End Get
        Set(ByVal Value As Integer)
            _ClientID = Value
        End Set
    End Property
    Public Property ServiceManagerCategoryID() As Integer
        Get
            Return _ServiceManagerCategoryID
        End Get
        Set(ByVal Value As Integer)
            _ServiceManagerCategoryID = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Public Property GLAccountID() As Integer
        Get
            Return _GLAccountID
        End Get
        Set(ByVal Value As Integer)
            _GLAccountID = Value
        End Set
    End Property
    Public Property InventoryItemID() As Integer
        Get
            Return _InventoryItemID
        End Get
        Set(ByVal Value As Integer)
            _InventoryItemID = Value
        End Set
    End Property
    Public Property ChargeTypeID() As Integer
        Get
            Return _ChargeTypeID
        End Get
        Set(ByVal Value As Integer)
            _ChargeTypeID = Value
        End Set
    End Property
#End Region
#End Region

#Region "Function Declarations"
    Public Function GetServiceManagerCategoryForClient(ConnectionString As String, ClientID As Integer, ServiceManagerCategoryID As Integer) As DataTable
        Return GetServiceManagerCategoryForClient(ConnectionString, Nothing, ClientID, ServiceManagerCategoryID)
    End Function

    Public Function GetServiceManagerCategoryForClient(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ServiceManagerCategoryID As Integer) As DataTable
        Return GetServiceManagerCategoryForClient(Nothing, BridgeParams, ClientID, ServiceManagerCategoryID)
    End Function

    Private Function GetServiceManagerCategoryForClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ServiceManagerCategoryID As Integer) As DataTable
        Dim SQL As String
        Dim dp As New DataProvider
        ' Filters on both ClientID and ServiceManagerCategoryID, so it gives the mapping for one
        ' category, or an empty table when the client has none for it.
        SQL = "select C.ClientID, C.ServiceManagerCategoryID, C.Name, C.GLAccountID, " _
            & "C.InventoryItemID, C.ChargeTypeID from ClientServiceManagerCategory C " _
            & "where C.ClientID = " & ClientID.ToString & " " _
            & "And C.ServiceManagerCategoryID = " & ServiceManagerCategoryID.ToString & " "
        Return dp.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function

    Public Function GetServiceManagerCategoriesForClient(ConnectionString As String, ClientID As Integer) As DataTable
        Return GetServiceManagerCategoriesForClient(ConnectionString, Nothing, ClientID)
    End Function

    Public Function GetServiceManagerCategoriesForClient(BridgeParams As DbBridgeConnectionParams, ClientID As Integer) As DataTable
        Return GetServiceManagerCategoriesForClient(Nothing, BridgeParams, ClientID)
    End Function

    Private Function GetServiceManagerCategoriesForClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer) As DataTable
        Dim SQL As String
        Dim dp As New DataProvider
        ' Same six columns as the single lookup, but filtered on ClientID only and with no order
        ' clause, so row order is left to the database.
        SQL = "select ClientID, ServiceManagerCategoryID, Name, GLAccountID, " _
            & "InventoryItemID, ChargeTypeID from ClientServiceManagerCategory where ClientID = " & ClientID.ToString & " "
        Return dp.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function

    Public Function RefreshClientServiceManagerCategories(ConnectionString As String, ClientID As Integer, NewData As String) As Integer
        Return RefreshClientServiceManagerCategories(ConnectionString, Nothing, ClientID, NewData)
    End Function

    Public Function RefreshClientServiceManagerCategories(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, NewData As String) As Integer
        Return RefreshClientServiceManagerCategories(Nothing, BridgeParams, ClientID, NewData)
    End Function

    ''' <summary>
    ''' Replaces all of a client's mappings: first a delete, then one insert per item, in one
    ''' transaction. NewData is read before the delete, so a parse that throws, or the JSON null
    ''' (which deserializes to Nothing and makes the loop throw), leaves the client's rows as they
    ''' were, as does an insert that fails. An empty array "[]" clears the mappings and returns 0.
    ''' The return value counts the inserts issued, not the rows affected.
    ''' </summary>
    Private Function RefreshClientServiceManagerCategories(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, NewData As String) As Integer
        Dim SQL As String
        Dim dp As New DataProvider
        'Deserialize the NewData string passed into this function, convert it into a list of ClientServiceManagerCategory objects
        Dim NewClientServiceManagerCategories = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of ClientServiceManagerCategory))(NewData)
        Using scope As New Transactions.TransactionScope
            'Delete existing ClientServiceManagerCategory records for the Client...
            SQL = "delete from ClientServiceManagerCategory where ClientID = " & ClientID.ToString & " "
            ' The delete runs before any insert, so afterwards the client's rows are exactly the
            ' ones inserted below.
            dp.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
            Dim ct As Integer
            ' Each item's own ClientID is ignored and the method's ClientID is used instead, so
            ' for client 9 the item
            ' {"ServiceManagerCategoryID":5,"Name":"Plumbing","GLAccountID":12,"InventoryItemID":0,"ChargeTypeID":3}
            ' becomes the row (9,5,'Plumbing',12,0,3).
            For Each x As ClientServiceManagerCategory In NewClientServiceManagerCategories
                'Create new ClientServiceManagerCategory records for the Client from the deserialized data in NewData
                SQL = "insert into ClientServiceManagerCategory values (" _
                & ClientID.ToString & "," & x.ServiceManagerCategoryID.ToString & ",'" & Replace(x.Name, "'", "''") & "'," & x.GLAccountID & "," & x.InventoryItemID & "," & x.ChargeTypeID & ") "
                dp.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
                ct += 1
            Next
            ' Complete is reached only after the last insert; the Return inside the Using still
            ' leaves through Dispose, which then commits because Complete was already called.
            scope.Complete()
            Return ct
        End Using
    End Function

#End Region

End Class
