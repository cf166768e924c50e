''' <summary>
''' Holds a company's name, address and StateID and writes them to the Company table. Create inserts
''' a new row and returns its ID, and EditAddress overwrites an existing row found by CompanyID.
''' Both read only this object's properties, so these must be set first. Both follow the same
''' pattern: public overloads take a connection string or DbBridgeConnectionParams and forward, with
''' Nothing for the other, to a private version using a new DataProvider.
''' </summary>
Public Class Company

#Region "Properties"
    Private _CompanyID As Integer
    Private _CompanyName As String
    Private _Street1 As String
    Private _Street2 As String
    Private _City As String
    Private _StateID As Integer  'State (Florida, New York, etc.)
    Private _PostalCode As String

    Public Property CompanyID() As Integer
        Get
            Return _CompanyID
        End Get
        Set(ByVal Value As Integer)
            _CompanyID = Value
        End Set
    End Property
    Public Property CompanyName() As String
        Get
            Return _CompanyName
        End Get
        Set(ByVal Value As String)
            _CompanyName = Value
        End Set
    End Property
    Public Property Street1() As String
        Get
            Return _Street1
        End Get
        Set(ByVal Value As String)
            _Street1 = Value
        End Set
    End Property
    Public Property Street2() As String
        Get
            Return _Street2
        End Get
        Set(ByVal Value As String)
            _Street2 = Value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal Value As String)
            _City = Value
        End Set
    End Property
    Public Property StateID() As Integer
        Get
            Return _StateID
        End Get
        Set(ByVal Value As Integer)
            _StateID = Value
        End Set
    End Property
    Public Property PostalCode() As String
        Get
            Return _PostalCode
        End Get
        Set(ByVal Value As String)
            _PostalCode = Value
        End Set
    End Property

#End Region

#Region "Objects"
#End Region

#Region "Create Methods"
    Public Function Create(ConnectionString As String) As PFDataResponse
        Return Create(ConnectionString, Nothing)
    End Function

    Public Function Create(BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Return Create(Nothing, BridgeParams)
    End Function

    Private Function Create(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Dim dp As New DataProvider
        Dim SQL As String
        Dim dt As DataTable
        Dim Response As New PFDataResponse
        SQL = "insert into Company values ('" & Replace(CompanyName, "'", "''") & "', '" & Replace(Street1, "'", "''") & "', '" & Replace(Street2, "'", "''") & "', '" & Replace(City, "'", "''") & "', " & StateID & ", '" & Replace(PostalCode, "'", "''") & "') SELECT @@IDENTITY "
        dt = dp.GetDataTable(ConnectionString, BridgeParams, SQL)
        ' A numeric first cell gives ReturnCode 0 and the new ID; anything else gives ReturnCode
        ' -2 and data -1.
        If IsNumeric(dt(0).Item(0)) Then
            Response.ReturnCode = 0
            Response.ReturnDataAsInteger = Int(dt(0).Item(0))
        Else
            Response.ReturnCode = -2
            Response.ReturnDataAsInteger = -1
            Response.ErrorMessage = "Error creating Company in database."
        End If
        Return Response
    End Function

#End Region

#Region "Edit Methods"
    Public Function EditAddress(ConnectionString As String) As PFDataResponse
        Return EditAddress(ConnectionString, Nothing)
    End Function

    Public Function EditAddress(BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Return EditAddress(Nothing, BridgeParams)
    End Function

    Private Function EditAddress(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Dim SQL As String
        Dim dp As New DataProvider
        Dim Result As Integer
        ' Sets CompanyName, Street1, City, StateID and PostalCode on the row whose CompanyID
        ' matches; Street2 is not part of this update, so its stored value stays as it was.
        SQL = "update Company set " _
            & "CompanyName = '" & Replace(CompanyName, "'", "''") & "', " _
            & "Street1 = '" & Replace(Street1, "'", "''") & "', " _
            & "City = '" & Replace(City, "'", "''") & "', " _
            & "StateID = " & StateID.ToString & ", " _
            & "PostalCode = '" & Replace(PostalCode, "'", "''") & "' " _
            & "where CompanyID = " & CompanyID.ToString & " "
        Result = dp.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
        Dim Response As New PFDataResponse With {
            .ReturnCode = Result
            }
        ' ReturnCode is the raw ExecuteSQLStatement result, and only a result of 0 is treated as
        ' success; any other value also sets the error message.
        If Result <> 0 Then
            Response.ErrorMessage = "Error updating Company address"
        End If
        Return Response
    End Function

#End Region


End Class
