''' <summary>
''' Reads envelope rows as DataTables, either all of C2MEnvelope or only the envelopes linked to one
''' document class through C2MDocumentClassEnvelope. Public overloads take a connection string or
''' DbBridgeConnectionParams and pass Nothing for the other to private workers. Those workers build
''' the SQL and call DataProvider.GetDataTable.
''' </summary>
Public Class C2MEnvelope
    Public Function GetEnvelopes(ByVal ConnectionString As String) As DataTable
        Return GetEnvelopes(ConnectionString, Nothing)
    End Function

    Public Function GetEnvelopes(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetEnvelopes(Nothing, BridgeParams)
    End Function

    Private Function GetEnvelopes(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim O As New DataProvider
        Dim S As String

        S = "SELECT C.C2MEnvelopeID, C.C2MEnvelopeName, C.C2MEnvelopeDescription From C2MEnvelope C "

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function

    Public Function GetEnvelopesForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetEnvelopesForDocumentClass(ConnectionString, Nothing, DocumentClassID)
    End Function

    Public Function GetEnvelopesForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetEnvelopesForDocumentClass(Nothing, BridgeParams, DocumentClassID)
    End Function

    Private Function GetEnvelopesForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Dim O As New DataProvider
        Dim S As String

        ' The join through the link table returns only envelopes paired with DocumentClassID, so
        ' an unlinked or unknown class gives no rows. A pair listed twice in the link table would
        ' return that envelope twice.
        S = "SELECT C.C2MEnvelopeID, C.C2MEnvelopeName, C.C2MEnvelopeDescription From C2MEnvelope C " &
            "INNER JOIN C2MDocumentClassEnvelope D ON C.C2MEnvelopeID = D.C2MEnvelopeID " &
            "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString & " "

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function

End Class
