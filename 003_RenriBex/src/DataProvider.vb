''' <summary>
''' Runs the data classes' SQL against the Alvinex database. Every caller passes exactly one of
''' ConnectionString and BridgeParams and Nothing for the other. The SQL is written for SQL Server
''' (SELECT @@IDENTITY, DB_Name(), DateAdd(hh, ...), table variables, the security schema), so it
''' goes unchanged through SQLServerHelper.
''' </summary>
Public Class DataProvider

    Public Function GetDataTable(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, SQL As String) As DataTable
        Dim Helper As New SQLServerHelper
        Return Helper.GetDataTable(GetConnectionString(ConnectionString, BridgeParams), SQL)
    End Function

    ''' <summary>
    ''' Returns what SQLServerHelper.ExecuteSQLStatement returns: 0 once the statement has run.
    ''' Callers such as PFDataSystem.CreateConstantsForClient read 0 as success; a failing
    ''' statement throws instead.
    ''' </summary>
    Public Function ExecuteSQLStatement(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, SQL As String) As Integer
        Dim Helper As New SQLServerHelper
        Return Helper.ExecuteSQLStatement(GetConnectionString(ConnectionString, BridgeParams), SQL)
    End Function

    ''' <summary>
    ''' A non-empty ConnectionString wins; otherwise the one held by BridgeParams is used.
    ''' </summary>
    Private Shared Function GetConnectionString(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As String
        If Not String.IsNullOrEmpty(ConnectionString) Then Return ConnectionString
        If BridgeParams IsNot Nothing AndAlso Not String.IsNullOrEmpty(BridgeParams.ConnectionString) Then Return BridgeParams.ConnectionString
        Throw New ArgumentException("A connection string or bridge parameters holding one are required.")
    End Function
End Class
