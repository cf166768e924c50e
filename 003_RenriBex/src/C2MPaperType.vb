' Lists paper types from the C2MPaperType table, either the full set or only those attached to a
' document class via C2MDocumentClassPaperType. Every query is reachable through a
' connection-string overload or a DbBridgeConnectionParams overload. Each one calls a private
' worker with Nothing standing in for the other connection form. The worker builds the SQL and
' returns DataProvider.GetDataTable's result with ID, name and description columns.
Imports RenriBex.DataGeneral.DbBridge

Public Class C2MPaperType

    Public Function GetPaperTypes(ByVal ConnectionString As String) As DataTable
        Return GetPaperTypes(ConnectionString, Nothing)

    End Function

    Public Function GetPaperTypes(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetPaperTypes(Nothing, BridgeParams)

    End Function

    Private Function GetPaperTypes(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MPaperTypeID, C.C2MPaperTypeName, C.C2MPaperTypeDescription From C2MPaperType C "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    Public Function GetPaperTypesForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetPaperTypesForDocumentClass(ConnectionString, Nothing, DocumentClassID)

    End Function

    Public Function GetPaperTypesForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetPaperTypesForDocumentClass(Nothing, BridgeParams, DocumentClassID)

    End Function

    ''' <summary>
    ''' The inner join drops paper types lacking a link row for DocumentClassID, so a document class
    ''' with no links returns no rows. The Integer ID is written into the SQL as digits.
    ''' </summary>
    Private Function GetPaperTypesForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MPaperTypeID, C.C2MPaperTypeName, C.C2MPaperTypeDescription From C2MPaperType C " _
                            & "INNER JOIN C2MDocumentClassPaperType D ON C.C2MPaperTypeID = D.C2MPaperTypeID " _
                            & "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString() & " "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

End Class
