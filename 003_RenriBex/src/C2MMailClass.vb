' Lists mail classes from the C2MMailClass table, either all of them or only those tied to one
' document class through C2MDocumentClassMailClass. For each query, a connection-string overload
' and a DbBridgeConnectionParams overload forward to a shared private method, passing Nothing for
' whichever form they lack. The private method composes the SQL and returns what
' DataProvider.GetDataTable gives back: ID, name and description columns.
Imports RenriBex.DataGeneral.DbBridge

Public Class C2MMailClass

    Public Function GetMailClasses(ByVal ConnectionString As String) As DataTable
        Return GetMailClasses(ConnectionString, Nothing)

    End Function

    Public Function GetMailClasses(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetMailClasses(Nothing, BridgeParams)

    End Function

    Private Function GetMailClasses(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MMailClassID, C.C2MMailClassName, C.C2MMailClassDescription From C2MMailClass C "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    Public Function GetMailClassesForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetMailClassesForDocumentClass(ConnectionString, Nothing, DocumentClassID)

    End Function

    Public Function GetMailClassesForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetMailClassesForDocumentClass(Nothing, BridgeParams, DocumentClassID)

    End Function

    ''' <summary>
    ''' Only mail classes with a link row for DocumentClassID survive the inner join, so an unlinked
    ''' class yields no rows. Because the ID is an Integer, its text is plain digits.
    ''' </summary>
    Private Function GetMailClassesForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MMailClassID, C.C2MMailClassName, C.C2MMailClassDescription From C2MMailClass C " _
                            & "INNER JOIN C2MDocumentClassMailClass D ON C.C2MMailClassID = D.C2MMailClassID " _
                            & "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString() & " "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

End Class
