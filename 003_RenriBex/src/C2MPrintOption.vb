' Lists print options from the C2MPrintOption table, either every option or only those permitted
' for a document class through C2MDocumentClassPrintOption. For each query, one public overload
' takes a connection string and another takes DbBridgeConnectionParams. Both delegate to a private
' method, passing Nothing for the missing form. That method assembles the SQL and returns
' DataProvider.GetDataTable's output of ID, name and description columns.
Imports RenriBex.DataGeneral.DbBridge

Public Class C2MPrintOption

    Public Function GetPrintOptions(ByVal ConnectionString As String) As DataTable
        Return GetPrintOptions(ConnectionString, Nothing)

    End Function

    Public Function GetPrintOptions(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetPrintOptions(Nothing, BridgeParams)

    End Function

    Private Function GetPrintOptions(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MPrintOptionID, C.C2MPrintOptionName, C.C2MPrintOptionDescription From C2MPrintOption C "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    Public Function GetPrintOptionsForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetPrintOptionsForDocumentClass(ConnectionString, Nothing, DocumentClassID)

    End Function

    Public Function GetPrintOptionsForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetPrintOptionsForDocumentClass(Nothing, BridgeParams, DocumentClassID)

    End Function

    ''' <summary>
    ''' Print options without a link row for DocumentClassID are excluded by the inner join, so a
    ''' class with no links comes back with no rows. The Integer ID is formatted into the SQL as
    ''' digits only.
    ''' </summary>
    Private Function GetPrintOptionsForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT C.C2MPrintOptionID, C.C2MPrintOptionName, C.C2MPrintOptionDescription From C2MPrintOption C " _
                            & "INNER JOIN C2MDocumentClassPrintOption D ON C.C2MPrintOptionID = D.C2MPrintOptionID " _
                            & "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString() & " "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

End Class
