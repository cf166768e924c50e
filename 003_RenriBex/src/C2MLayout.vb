' Lists rows of the C2MLayout table, either all of them or only those linked to a document class
' through C2MDocumentClassLayout. Each query has two public overloads, one taking a connection
' string and one taking DbBridgeConnectionParams. Both forward to a private method with Nothing in
' the unused slot. That method builds the SQL and returns DataProvider.GetDataTable's result, with
' ID, name and description columns.
Imports RenriBex.DataGeneral.DbBridge

Public Class C2MLayout

    Public Function GetLayouts(ByVal ConnectionString As String) As DataTable
        Return GetLayouts(ConnectionString, Nothing)

    End Function

    Public Function GetLayouts(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetLayouts(Nothing, BridgeParams)

    End Function

    Private Function GetLayouts(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MLayoutID, C.C2MLayoutName, C.C2MLayoutDescription From C2MLayout C "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    Public Function GetLayoutsForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetLayoutsForDocumentClass(ConnectionString, Nothing, DocumentClassID)

    End Function

    Public Function GetLayoutsForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetLayoutsForDocumentClass(Nothing, BridgeParams, DocumentClassID)

    End Function

    ''' <summary>
    ''' The inner join keeps only layouts that have a link row for DocumentClassID, so a class with
    ''' no links yields no rows. The ID is an Integer, so it enters the SQL as digits only.
    ''' </summary>
    Private Function GetLayoutsForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MLayoutID, C.C2MLayoutName, C.C2MLayoutDescription From C2MLayout C " _
                            & "INNER JOIN C2MDocumentClassLayout D ON C.C2MLayoutID = D.C2MLayoutID " _
                            & "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString() & " "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

End Class
