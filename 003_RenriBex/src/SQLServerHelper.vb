' Wraps SQL Server access through Microsoft.Data.SqlClient. Each call builds a fresh SqlConnection
' from the given connection string, runs raw SQL text or a parameterized command, and releases the
' connection before returning; the data reader is the exception, and its caller owns it. Overloads
' that take either a connection string or bridge parameters feed private versions, which pass both
' to DataProvider with the unused one set to Nothing. File sizes read from sys.database_files are
' converted to megabytes, laid out in an HTML table and emailed through a REST endpoint.
Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports System.Net.Mail
Imports Newtonsoft.Json

Public Class SQLServerHelper
    ''' <summary>
    ''' Only sets the connection string; every caller must open the connection itself.
    ''' </summary>
    Private Function GetConnection(ConnectionString As String) As SqlConnection
        Return New SqlConnection With {.ConnectionString = ConnectionString}
    End Function
    Public Function ExecuteSQLStatement(ConnectionString As String, strSQL As String) As Integer
        Using cnn As SqlConnection = GetConnection(ConnectionString)
            cnn.Open()
            Dim command As SqlCommand = cnn.CreateCommand
            command.CommandText = strSQL
            command.ExecuteNonQuery()
            cnn.Close()
        End Using
        ' The affected-row count from ExecuteNonQuery is discarded, so the result is 0 whatever
        ' the statement did, and SQL errors surface as exceptions instead.
        Return 0
    End Function

    Public Sub ExecuteParameterizedQuery(connectionString As String, query As String, parameters As Dictionary(Of String, Object))
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(query, connection)
                ' Add parameters
                For Each param As KeyValuePair(Of String, Object) In parameters
                    ' Keys should be the parameter names used in the query text, such as @Id;
                    ' AddWithValue infers each SQL type from the runtime type of the value.
                    command.Parameters.AddWithValue(param.Key, param.Value)
                Next

                ' Open the connection and execute the command
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function ExecuteScalar(Of T)(ConnectionString As String, strSQL As String) As T
        ' Starts as the default of T, so no rows or a NULL result yields Nothing for reference
        ' types or 0 or False for value types.
        Dim output As T = Nothing
        Using cnn As SqlConnection = GetConnection(ConnectionString)
            cnn.Open()
            Using command As SqlCommand = cnn.CreateCommand
                command.CommandText = strSQL
                Dim val As Object = command.ExecuteScalar()
                If val IsNot DBNull.Value And val IsNot Nothing Then
                    ' The assignment relies on an implicit conversion to T, so a value that cannot
                    ' convert raises an invalid cast here.
                    output = val
                End If
            End Using
        End Using
        Return output
    End Function
    ''' <summary>
    ''' Do not forget to dispose!
    ''' </summary>
    Public Function GetDataReader(ConnectionString As String, strSQl As String) As SqlDataReader
        Dim cnn As SqlConnection = GetConnection(ConnectionString)
        cnn.Open()
        Dim command As SqlCommand = cnn.CreateCommand
        command.CommandText = strSQl
        ' CommandBehavior.CloseConnection ties the connection opened above to the reader, so the
        ' connection closes only when the caller disposes the reader.
        Return command.ExecuteReader(CommandBehavior.CloseConnection)
    End Function
    Public Function GetDataTable(ConnectionString As String, strSQL As String) As DataTable
        Dim dt As New DataTable("Table")
        Dim cnn As SqlConnection = GetConnection(ConnectionString)
        ' No explicit Open is needed because Fill opens a closed connection and closes it again
        ' when done.
        Dim da As New SqlDataAdapter(strSQL, cnn)
        da.Fill(dt)
        Return dt
    End Function
    Public Function PrepareStringForSQL(OriginalString As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal, e.g. O'Brien
        ' becomes O''Brien.
        Return Replace(OriginalString, "'", "''")
    End Function
    Public Function GetDatabaseName(ConnectionString As String) As String
        Return GetDatabaseName(ConnectionString, Nothing)
    End Function
    Public Function GetDatabaseName(BridgeParams As DbBridgeConnectionParams) As String
        Return GetDatabaseName(Nothing, BridgeParams)
    End Function
    Private Function GetDatabaseName(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As String
        Dim dataProvider As New DataProvider
        Dim output As String
        Dim strSQL As String = "Select DB_Name() "
        Dim dt As DataTable = dataProvider.GetDataTable(ConnectionString, BridgeParams, strSQL)
        ' DB_Name() returns one row, so any other row count gives an empty string instead of an
        ' error.
        If dt.Rows.Count = 1 Then
            output = dt(0)(0)
        Else
            output = ""
        End If
        Return output
    End Function
    Public Function BulkCopy(ConnectionString As String, dt As DataTable, DestinationTable As String) As Integer
        Dim cnn As SqlConnection = GetConnection(ConnectionString)
        Using cnn
            Using bcp As New SqlBulkCopy(cnn)
                ' The connection is opened only after SqlBulkCopy is built on it; without
                ' ColumnMappings, columns are matched to the destination by position.
                cnn.Open()
                bcp.DestinationTableName = DestinationTable
                bcp.WriteToServer(dt)
                cnn.Close()
            End Using
        End Using
        cnn = Nothing
        ' Always 0; failures come back as exceptions from WriteToServer.
        Return 0
    End Function
    ''' <summary>
    '''  This function uses what information is available in sys.database_files.
    '''  Note if autogrowth is set to percent we don't know what the true maximum size is, so the values could be a bit off.
    ''' </summary>
    ''' <returns>DataTable of all files for that database
    ''' </returns>
    Public Function GetDatabaseFiles(ConnectionString As String) As DataTable
        Return GetDatabaseFiles(ConnectionString, Nothing)
    End Function
    Public Function GetDatabaseFiles(BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetDatabaseFiles(Nothing, BridgeParams)
    End Function
    Private Function GetDatabaseFiles(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim dataProvider As New DataProvider
        ' size and growth are counts of 8 KB pages, so dividing by 128 gives megabytes; for
        ' example, 1280 pages is 10 MB. Growth stays a raw percentage when is_percent_growth is 1.
        ' coalesce turns a NULL free-space result into 0.
        Dim strSQL As String = "
            SELECT 
            FileName = name,
            FileLocation = physical_name,
            TotalSize = size/128.0,
            AvailableFreeSpace = coalesce(size/128.0 - CAST(FILEPROPERTY(name, 'SpaceUsed') AS INT)/128.0, 0),
            Growth = CASE WHEN is_percent_growth = 1 THEN growth ELSE growth/128.0 END,
            IsPercentGrowth = is_percent_growth,
            FileType = type_desc
            From sys.database_files"
        GetDatabaseFiles = dataProvider.GetDataTable(ConnectionString, BridgeParams, strSQL)
    End Function
    ''' <summary>
    ''' Checks the information available in sys.database_files for the database the connection represents and emails a summary of all its files.
    ''' </summary>
    Public Function EmailDatabaseFiles(BridgeParams As DbBridgeConnectionParams, RestURL As String, APIToken As String, Parms As EmailDatabaseFileSummaryParms) As PFDataResponse
        Return EmailDatabaseFiles(Nothing, BridgeParams, RestURL, APIToken, Parms)
    End Function
    Public Function EmailDatabaseFiles(ConnectionString As String, RestURL As String, APIToken As String, Parms As EmailDatabaseFileSummaryParms) As PFDataResponse
        Return EmailDatabaseFiles(ConnectionString, Nothing, RestURL, APIToken, Parms)
    End Function
    Private Function EmailDatabaseFiles(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, RestURL As String, APIToken As String, Parms As EmailDatabaseFileSummaryParms) As PFDataResponse
        Dim BodyText As String = "
                Below is information regarding the the SQL Server files:<br><br>
                <table border='1' cellpadding='5' cellspacing='1'>
                    <tr style='background-color: #D3D3D3;'>
                        <th>File Name</th>
                        <th>File Type</th>
                        <th>Available Free Space (MB)</th>
                        <th>Total Size (MB)</th>
                        <th>% Available</th>
                        <th>Growth</th>
                        <th>Is % Growth</th>
                    </tr>
                "
        Dim dt As DataTable = GetDatabaseFiles(ConnectionString, BridgeParams)
        Dim availableFreeSpace As Decimal, totalSize As Decimal, Growth As Decimal, IsPercentGrowth As Boolean
        For Each dr As DataRow In dt.Rows
            availableFreeSpace = Convert.ToDecimal(dr("AvailableFreeSpace"))
            totalSize = Convert.ToDecimal(dr("TotalSize"))
            Growth = Convert.ToDecimal(dr("Growth"))
            IsPercentGrowth = Convert.ToBoolean(dr("IsPercentGrowth"))
            ' N0 rounds each number to a whole value with group separators. Percent available is
            ' free space over total size; for example, 25 MB free of 100 MB shows 25. A zero total
            ' shows N/A so nothing is divided by zero.
            BodyText &= $"
                    <tr>
                        <td>{dr("FileName")}</td>
                        <td>{dr("FileType")}</td>
                        <td align='right'>{availableFreeSpace.ToString("N0")}</td>
                        <td align='right'>{totalSize.ToString("N0")}</td>
                        <td align='right'>{If(totalSize > 0, (availableFreeSpace / totalSize * 100).ToString("N0"), "N/A")}</td>
                        <td align='right'>{Growth.ToString("N0")}</td>
                        <td align='right'>{IsPercentGrowth.ToString()}</td>
                    </tr>
                    "
        Next
        BodyText &= "</table>"
        ' Recipient strings are copied unchanged from Parms, and IsHTML lets the built table
        ' render as markup.
        Dim Email As New Emails With {
            .FromAddress = "noreply@alvinex.example",
            .FromName = "Alvinex",
            .DisplayName = "Alvinex",
            .IsHTML = True,
            .Subject = "SQL Server Space Summary",
            .ToAddresses = Parms.ToRecipients,
            .CC = Parms.CcRecipients,
            .BCC = Parms.BccRecipients,
            .EmailSentFolder = 1,
            .BodyText = BodyText
        }
        ' The result of the REST send is returned to the caller unchanged.
        Return Email.SendEmail(RestURL, APIToken)
    End Function
    ''' <summary>
    ''' Recipient lists for the summary email, copied straight onto its To, CC and BCC fields.
    ''' </summary>
    Public Class EmailDatabaseFileSummaryParms
        Public Property ToRecipients As String
        Public Property CcRecipients As String
        Public Property BccRecipients As String
    End Class


    Public Const HashAlgorithm As String = "SHA2_256"

End Class   'SQLServerHelper
