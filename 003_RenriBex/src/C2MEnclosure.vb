''' <summary>
''' Reads enclosure rows as DataTables, either every row of C2MEnclosure or only those linked to one
''' document class through the C2MDocumentClassEnclosure table. Each public overload takes either a
''' connection string or DbBridgeConnectionParams and passes Nothing for the other to a private
''' worker. The worker builds the SQL and returns the result of a new DataProvider's GetDataTable.
''' </summary>
Public Class C2MEnclosure
    Public Function GetEnclosures(ByVal ConnectionString As String) As DataTable
        Return GetEnclosures(ConnectionString, Nothing)
    End Function

    Public Function GetEnclosures(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetEnclosures(Nothing, BridgeParams)
    End Function

    ''' <summary>
    ''' This is the only enclosure query that returns AlvinexMargin.
    ''' </summary>
    Private Function GetEnclosures(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim O As New DataProvider
        Dim S As String

        S = "SELECT C.C2MEnclosureID, C.C2MEnclosureName, C.C2MEnclosureDescription, C.AlvinexMargin From C2MEnclosure C "

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function

    Public Function GetEnclosuresForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetEnclosuresForDocumentClass(ConnectionString, Nothing, DocumentClassID)
    End Function

    Public Function GetEnclosuresForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetEnclosuresForDocumentClass(Nothing, BridgeParams, DocumentClassID)
    End Function

    ''' <summary>
    ''' AlvinexMargin is not selected here. Callers needing the margin must read it from
    ''' GetEnclosures.
    ''' </summary>
    Private Function GetEnclosuresForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Dim O As New DataProvider
        Dim S As String

        ' The INNER JOIN keeps only enclosures that have a link row for the given class. A class
        ' with no links yields an empty table, and a duplicated link row repeats that enclosure in
        ' the result.
        S = "SELECT C.C2MEnclosureID, C.C2MEnclosureName, C.C2MEnclosureDescription From C2MEnclosure C " &
            "INNER JOIN C2MDocumentClassEnclosure D ON C.C2MEnclosureID = D.C2MEnclosureID " &
            "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString & " "

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function


End Class
