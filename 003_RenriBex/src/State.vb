''' <summary>
''' Reads the ID, code and name of every State row into a DataTable. Both public overloads route
''' through the private one, which passes DataProvider whichever connection input was supplied and
''' Nothing for the other.
''' </summary>
Public Class State
    Public Function GetStates(ConnectionString As String) As DataTable
        Return GetStates(ConnectionString, Nothing)
    End Function
    Public Function GetStates(BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetStates(Nothing, BridgeParams)
    End Function
    Private Function GetStates(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim DataProvider As New DataProvider
        Dim strSQL As String = "select S.StateID, S.StateCode, S.StateName from State S "
        Dim dt As DataTable = DataProvider.GetDataTable(ConnectionString, BridgeParams, strSQL)
        Return dt
    End Function

End Class
