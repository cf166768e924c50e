Namespace DataGeneral.DbBridge

    ''' <summary>
    ''' How the data classes reach the Alvinex database when they are not given a connection
    ''' string: each BridgeParams overload hands these parameters to DataProvider, which connects
    ''' with ConnectionString.
    ''' </summary>
    Public Class DbBridgeConnectionParams
        ''' <summary>
        ''' A SQL Server connection string, as SQLServerHelper takes it.
        ''' </summary>
        Public Property ConnectionString As String
    End Class

End Namespace
