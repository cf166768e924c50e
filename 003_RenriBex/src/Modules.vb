''' <summary>
''' Reads the ModuleID and ModuleName row for one ID from the Module table. Each public overload
''' passes Nothing for the argument it lacks to the private overload, which hands the SQL to
''' DataProvider.GetDataTable.
''' </summary>
Public Class Modules

    Public Function GetModule(ConnectionString As String, ModuleID As Integer) As DataTable
        Return GetModule(ConnectionString, Nothing, ModuleID)
    End Function

    Public Function GetModule(BridgeParams As DbBridgeConnectionParams, ModuleID As Integer) As DataTable
        Return GetModule(Nothing, BridgeParams, ModuleID)
    End Function

    Private Function GetModule(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ModuleID As Integer) As DataTable

        Dim DP As New RenriBex.DataProvider
        Dim SQL As String

        SQL = "Select M.ModuleID, M.ModuleName" & _
              " from Module M" & _
              " Where M.ModuleID = " & ModuleID.ToString & " "

        Return DP.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function

End Class
