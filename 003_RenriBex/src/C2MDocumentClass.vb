''' <summary>
''' Reads document class rows from the C2MDocumentClass table as DataTables: all of them, one by
''' numeric ID, or one by exact name. Each lookup has two public overloads. One takes a connection
''' string and the other takes DbBridgeConnectionParams, and each passes Nothing in place of the
''' missing argument to a private worker. The worker builds the SELECT text and hands it, with both
''' connection arguments, to a new DataProvider's GetDataTable. All three queries select the same
''' ten columns, so rows from any lookup can be read the same way, and a column added to one query
''' belongs in the others too.
''' </summary>
Public Class C2MDocumentClass
    ''' <summary>
    ''' Fixed class name strings. GetDocumentClassFromName compares its argument directly with
    ''' C2MDocumentClassName, so a name passed there has to equal the stored name to return a row.
    ''' </summary>
    Public Const DocumentClassLetter85x11 As String = "Letter 8.5 x 11"
    Public Const DocumentClassCertifiedLetter85x11 As String = "Certified Letter 8.5 x 11"

    Public Function GetDocumentClasses(ByVal ConnectionString As String) As DataTable
        Return GetDocumentClasses(ConnectionString, Nothing)
    End Function

    Public Function GetDocumentClasses(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetDocumentClasses(Nothing, BridgeParams)
    End Function

    Private Function GetDocumentClasses(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim O As New DataProvider
        Dim S As String

        ' There is no WHERE clause, so rows with any IsActive value come back, and callers filter
        ' if they need only active classes.
        S = "
            SELECT C.C2MDocumentClassID, C.C2MDocumentClassName, C.C2MDocumentClassDescription, C.AlvinexMargin,
                C.HasConfirmationOfMailing, C.ConfirmationOfMailingAlvinexMargin, C.IsActive, C.HiddenOptions,
                C.DocumentWidth, C.DocumentLength
            From C2MDocumentClass C 
            "

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function

    Public Function GetDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer) As DataTable
        Return GetDocumentClass(ConnectionString, Nothing, DocumentClassID)
    End Function

    Public Function GetDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Return GetDocumentClass(Nothing, BridgeParams, DocumentClassID)
    End Function

    Private Function GetDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer) As DataTable
        Dim O As New DataProvider
        Dim S As String

        ' The ID is an Integer, so its text in the SQL is a plain number, and an ID with no
        ' matching row gives a table with no rows.
        S = String.Format("
            SELECT C.C2MDocumentClassID, C.C2MDocumentClassName, C.C2MDocumentClassDescription, C.AlvinexMargin,
                C.HasConfirmationOfMailing, C.ConfirmationOfMailingAlvinexMargin, C.IsActive, C.HiddenOptions, 
                C.DocumentWidth, C.DocumentLength
            FROM C2MDocumentClass C 
            WHERE C.C2MDocumentClassID = {0} 
            ", DocumentClassID.ToString)

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function

    Public Function GetDocumentClassFromName(ByVal ConnectionString As String, ByVal DocumentClassName As String) As DataTable
        Return GetDocumentClassFromName(ConnectionString, Nothing, DocumentClassName)
    End Function

    Public Function GetDocumentClassFromName(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassName As String) As DataTable
        Return GetDocumentClassFromName(Nothing, BridgeParams, DocumentClassName)
    End Function

    Private Function GetDocumentClassFromName(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassName As String) As DataTable
        Dim O As New DataProvider
        Dim S As String

        ' Each apostrophe in the name is doubled so the value stays inside the quoted SQL literal.
        ' For example, O'Brien is written as 'O''Brien'.
        S = String.Format("
            SELECT C.C2MDocumentClassID, C.C2MDocumentClassName, C.C2MDocumentClassDescription, C.AlvinexMargin,
                C.HasConfirmationOfMailing, C.ConfirmationOfMailingAlvinexMargin, C.IsActive, C.HiddenOptions, 
                C.DocumentWidth, C.DocumentLength
            From C2MDocumentClass C 
            Where C.C2MDocumentClassName = '{0}' 
            ", Replace(DocumentClassName, "'", "''"))

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function

End Class
