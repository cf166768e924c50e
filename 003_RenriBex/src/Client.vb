''' <summary>
''' Holds one client's settings and reads or writes them in the Client table. Each data operation
''' has two public overloads, one taking a connection string and one taking
''' DbBridgeConnectionParams. Each passes Nothing for the other to a private version, which builds
''' the SQL text and runs it through a new DataProvider. The lookups join each client to its Company
''' and that company's State and return a DataTable. Only Create reads this object's properties, so
''' they must be set before it is called.
''' </summary>
Public Class Client

#Region "Properties"
    ''' <summary>
    ''' Typed As Object but set to the text "ClientID" and exposed only through a read-only
    ''' property, so callers can read this name but not replace it.
    ''' </summary>
    Private _RegistryNameClientID As Object = "ClientID"
    Private _ClientID As Integer
    Private _CompanyID As Integer
    Private _LastCreditCardReconcileIDBilled As Integer
    Private _OpenAccessConnectionString As String
    Private _RentManagerRestURL As String
    Private _RentManagerLocationID As Integer
    Private _QBDesktopCustomerID As String
    Private _RentManagerAccountID As Integer
    Private _IsIntegrationPartner As Boolean


    Public ReadOnly Property RegistryNameClientID() As Object
        Get
            Return _RegistryNameClientID
        End Get
    End Property
    Public Property ClientID() As Integer
        Get
            Return _ClientID
        End Get
        Set(ByVal Value As Integer)
            _ClientID = Value
        End Set
    End Property
    Public Property CompanyID() As Integer
        Get
            Return _CompanyID
        End Get
        Set(ByVal Value As Integer)
            _CompanyID = Value
        End Set
    End Property
    Public Property LastCreditCardReconcileIDBilled() As Integer
        Get
            Return _LastCreditCardReconcileIDBilled
        End Get
        Set(ByVal Value As Integer)
            _LastCreditCardReconcileIDBilled = Value
        End Set
    End Property
    Public Property OpenAccessConnectionString() As String
        Get
            Return _OpenAccessConnectionString
        End Get
        Set(ByVal Value As String)
            _OpenAccessConnectionString = Value
        End Set
    End Property
    Public Property RentManagerRestURL() As String
        Get
            Return _RentManagerRestURL
        End Get
        Set(ByVal Value As String)
            _RentManagerRestURL = Value
        End Set
    End Property
    Public Property RentManagerLocationID() As Integer
        Get
            Return _RentManagerLocationID
        End Get
        Set(ByVal Value As Integer)
            _RentManagerLocationID = Value
        End Set
    End Property
    Public Property QBDesktopCustomerID() As String
        Get
            Return _QBDesktopCustomerID
        End Get
        Set(ByVal value As String)
            _QBDesktopCustomerID = value
        End Set
    End Property
    Public Property RentManagerAccountID() As Integer
        Get
            Return _RentManagerAccountID
        End Get
        Set(ByVal Value As Integer)
            _RentManagerAccountID = Value
        End Set
    End Property
    Public Property IsIntegrationPartner() As Boolean
        Get
            Return _IsIntegrationPartner
        End Get
        Set(ByVal Value As Boolean)
            _IsIntegrationPartner = Value
        End Set
    End Property
#End Region

#Region "Objects"


#End Region

#Region "Methods"


    Public Function GetClient(ConnectionString As String, ClientID As Integer) As DataTable
        Return GetClient(ConnectionString, Nothing, ClientID)
    End Function

    Public Function GetClient(BridgeParams As DbBridgeConnectionParams, ClientID As Integer) As DataTable
        Return GetClient(Nothing, BridgeParams, ClientID)
    End Function

    ''' <summary>
    ''' Both inner joins drop a client whose Company row, or whose company's State row, is missing,
    ''' so such a client gives an empty table; select * returns the columns of all three tables.
    ''' </summary>
    Private Function GetClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer) As DataTable
        Dim SQL As String
        Dim dp As New DataProvider
        ' ClientID is an Integer, so the text holds only digits and a possible minus sign, e.g. 17
        ' gives "where C.ClientID = 17".
        SQL = "select * from Client C inner join Company CY On CY.CompanyID = C.CompanyID inner join State ST on CY.StateID = ST.StateID where C.ClientID = " & ClientID.ToString & " "
        Return dp.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function

    Public Function GetClients(ConnectionString As String, Optional IntegrationPartnersOnly As Boolean = False) As DataTable
        Return GetClients(ConnectionString, Nothing, IntegrationPartnersOnly)
    End Function

    Public Function GetClients(BridgeParams As DbBridgeConnectionParams, Optional IntegrationPartnersOnly As Boolean = False) As DataTable
        Return GetClients(Nothing, BridgeParams, IntegrationPartnersOnly)
    End Function

    Private Function GetClients(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, Optional IntegrationPartnersOnly As Boolean = False) As DataTable
        Dim SQL As String
        Dim dp As New DataProvider
        ' With IntegrationPartnersOnly False an empty string is appended and every joined client
        ' is returned; True keeps only rows whose stored flag is 1, the value Create writes for
        ' True.
        SQL = "select * from Client C inner join Company CY On CY.CompanyID = C.CompanyID inner join State ST on CY.StateID = ST.StateID " & If(IntegrationPartnersOnly, "where C.IsIntegrationPartner = 1 ", String.Empty)
        Return dp.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function

    Public Function SetLastCreditCardReconcileIDBilled(ConnectionString As String, ClientID As Integer, LastCreditCardReconcileIDBilled As Integer) As Integer
        Return SetLastCreditCardReconcileIDBilled(ConnectionString, Nothing, ClientID, LastCreditCardReconcileIDBilled)
    End Function

    Public Function SetLastCreditCardReconcileIDBilled(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LastCreditCardReconcileIDBilled As Integer) As Integer
        Return SetLastCreditCardReconcileIDBilled(Nothing, BridgeParams, ClientID, LastCreditCardReconcileIDBilled)
    End Function

    Private Function SetLastCreditCardReconcileIDBilled(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LastCreditCardReconcileIDBilled As Integer) As Integer
        Dim SQL As String
        Dim dp As New DataProvider
        ' Uses only its arguments, not this object's properties, and touches only the rows with
        ' that ClientID, e.g. 17 and 250 give "... = 250 WHERE ClientID = 17"; the
        ' ExecuteSQLStatement result is returned unchanged.
        SQL = "update Client SET LastCreditCardReconcileIDBilled = " & LastCreditCardReconcileIDBilled.ToString() & " WHERE ClientID = " & ClientID.ToString
        Return dp.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
    End Function


#End Region

#Region "Create Methods"

    Public Function Create(ConnectionString As String) As PFDataResponse
        Return Create(ConnectionString, Nothing)
    End Function

    Public Function Create(BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Return Create(Nothing, BridgeParams)
    End Function

    ''' <summary>
    ''' Inserts without a column list, so the eight values must follow the Client table's column
    ''' order, identity column left out: CompanyID, LastCreditCardReconcileIDBilled,
    ''' OpenAccessConnectionString, RentManagerRestURL, RentManagerLocationID, QBDesktopCustomerID,
    ''' RentManagerAccountID, IsIntegrationPartner.
    ''' </summary>
    Private Function Create(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Dim dp As New DataProvider
        Dim SQL As String
        Dim dt As DataTable
        Dim Response As New PFDataResponse
        ' Each apostrophe in a text value is doubled inside its quotes, so O'Neil is written as
        ' 'O''Neil'. Convert.ToInt16 turns the Boolean into 1 or 0, and SELECT @@IDENTITY in the
        ' same batch returns the generated ID as the first row.
        SQL = "insert into Client values (" & CompanyID.ToString() & ", " & LastCreditCardReconcileIDBilled.ToString() & ", '" & Replace(OpenAccessConnectionString, "'", "''") & "', '" & Replace(RentManagerRestURL, "'", "''") & "', " & RentManagerLocationID.ToString() & ", '" & Replace(QBDesktopCustomerID, "'", "''") & "', " & RentManagerAccountID & ", " & Convert.ToInt16(IsIntegrationPartner).ToString() & ") SELECT @@IDENTITY "
        dt = dp.GetDataTable(ConnectionString, BridgeParams, SQL)
        ' Only a numeric first cell counts as success, giving ReturnCode 0 and the new ID;
        ' anything else gives ReturnCode -2, data -1 and an error message.
        If IsNumeric(dt(0).Item(0)) Then
            Response.ReturnCode = 0
            Response.ReturnDataAsInteger = Int(dt(0).Item(0))
        Else
            Response.ReturnCode = -2
            Response.ReturnDataAsInteger = -1
            Response.ErrorMessage = "Error creating Client in database."
        End If
        Return Response
    End Function

#End Region

#Region "Nested Classes"

    ''' <summary>
    ''' Groups a bill date, a list of ChargeType items and four string settings so they can be
    ''' passed as one argument; nothing in Client reads or fills it.
    ''' </summary>
    Public Class CreateSubscriptionBillParams
        Public Property BillDate As DateTime
        Public Property ChargeTypes As List(Of ChargeType)
        Public Property ConstantCodeAlvinexVendorID As String
        Public Property ConstantCodeLanviViaSubscriptionFeeGLAccountID As String
        Public Property ConstantCodeLanviViaSubscriptionFeePropertyMethod As String
        Public Property ConstantCodeLanviViaSubscriptionFeeThisPropertyID As String
    End Class
#End Region

End Class
