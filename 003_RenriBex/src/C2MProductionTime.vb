' Lists production times from the C2MProductionTime table, either every entry or just those
' associated with a document class through C2MDocumentClassProductionTime. Each query exists as a
' connection-string overload and a DbBridgeConnectionParams overload. Both hand off to a private
' method with Nothing filling the slot for the other connection form. That method constructs the
' SQL and returns the table DataProvider.GetDataTable produces, holding ID, name and description
' columns.
Imports RenriBex.DataGeneral.DbBridge

Public Class C2MProductionTime

    Public Function GetProductionTimes(ByVal ConnectionString As String) As DataTable
        Return GetProductionTimes(ConnectionString, Nothing)

    End Function

    Public Function GetProductionTimes(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetProductionTimes(Nothing, BridgeParams)

    End Function

    Private Function GetProductionTimes(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MProductionTimeID, C.C2MProductionTimeName, C.C2MProductionTimeDescription From C2MProductionTime C "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    Public Function GetProductionTimesForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetProductionTimesForDocumentClass(ConnectionString, Nothing, DocumentClassID)

    End Function

    Public Function GetProductionTimesForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetProductionTimesForDocumentClass(Nothing, BridgeParams, DocumentClassID)

    End Function

    ''' <summary>
    ''' Restricted by inner join to production times that have a link row for DocumentClassID, so a
    ''' document class with no links yields an empty set. The ID is an Integer and is written into
    ''' the SQL as digits.
    ''' </summary>
    Private Function GetProductionTimesForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MProductionTimeID, C.C2MProductionTimeName, C.C2MProductionTimeDescription From C2MProductionTime C " _
                            & "INNER JOIN C2MDocumentClassProductionTime D ON C.C2MProductionTimeID = D.C2MProductionTimeID " _
                            & "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString() & " "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

End Class
