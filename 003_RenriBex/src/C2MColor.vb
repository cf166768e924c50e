''' <summary>
''' Each query has two public overloads, one per connection kind, that forward to a private
''' worker. The worker receives exactly one of ConnectionString and BridgeParams, with the other
''' as Nothing.
''' </summary>
Public Class C2MColor

    ''' <summary>
    ''' Retrieve all collor codes
    ''' </summary>
    ''' <param name="ConnectionString">Connection String</param>
    Public Function GetColors(ByVal ConnectionString As String) As DataTable
        Return GetColors(ConnectionString, Nothing)
    End Function

    ''' <summary>
    ''' Retrieve all collor codes
    ''' </summary>
    ''' <param name="BridgeParams">DB Bridge parameters for bridge database connection</param>
    Public Function GetColors(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetColors(Nothing, BridgeParams)
    End Function

    Private Function GetColors(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable

        Dim DB As New DataProvider
        Dim SQL As String = "SELECT " & _
                            "C.C2MColorID, " & _
                            "C.C2MColorName, " & _
                            "C.C2MColorDescription " & _
                            "From C2MColor C "
        ' There is no ORDER BY, so rows come back in whatever order the database returns.
        Return DB.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function

    ''' <summary>
    ''' Retrieve all requested color codes for a cetain document class
    ''' </summary>
    ''' <param name="ConnectionString">Connection String</param>
    ''' <param name="DocumentClassID">ID of document class</param>
    ''' <param name="OrderByName">indicates if we need to order by name</param>
    Public Function GetColorsForDocumentClass(ByVal ConnectionString As String, ByVal DocumentClassID As Integer, Optional ByVal OrderByName As Boolean = False) As DataTable
        Return GetColorsForDocumentClass(ConnectionString, Nothing, DocumentClassID, OrderByName)
    End Function

    ''' <summary>
    ''' Retrieve all requested color codes for a cetain document class
    ''' </summary>
    ''' <param name="BridgeParams">DB Bridge parameters for bridge database connection</param>
    ''' <param name="DocumentClassID">ID of document class</param>
    ''' <param name="OrderByName">indicates if we need to order by name</param>
    Public Function GetColorsForDocumentClass(ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer, Optional ByVal OrderByName As Boolean = False) As DataTable
        Return GetColorsForDocumentClass(Nothing, BridgeParams, DocumentClassID, OrderByName)
    End Function

    ''' <summary>
    ''' The joins keep one row per matching C2MDocumentClassColor entry. A class with no entries
    ''' gives an empty table, and without OrderByName the order is unspecified.
    ''' </summary>
    Private Function GetColorsForDocumentClass(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal DocumentClassID As Integer, Optional ByVal OrderByName As Boolean = False) As DataTable

        Dim DB As New DataProvider
        ' DocumentClassID is an Integer, so its text is only digits with an optional minus
        ' sign. The space after it separates it from ORDER BY; for example, 5 gives "WHERE
        ' D.C2MDocumentClassID = 5 ORDER BY C.C2MColorName ".
        Dim SQL As String = "SELECT " & _
                            "C.C2MColorID, " & _
                            "C.C2MColorName, " & _
                            "C.C2MColorDescription " & _
                            "From C2MColor C " & _
                            "INNER JOIN C2MDocumentClassColor D ON C.C2MColorID = D.C2MColorID " & _
                            "WHERE D.C2MDocumentClassID = " & DocumentClassID.ToString & " " & _
                            If(OrderByName, "ORDER BY C.C2MColorName ", String.Empty)
        Return DB.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function


End Class
