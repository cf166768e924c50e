' Turns CSV files and Excel worksheets into DataTables, either by splitting lines directly or by
' querying through OLE DB. It also downloads a URL to disk and tests whether a file can be opened
' exclusively. GetDataTableFromCsv only builds a Jet text-driver connection string and query for
' GetDataTable, which takes an unopened connection from GetConnection.
Imports System.Data.OleDb
Imports System.IO
Imports System.Net
Imports System.Runtime.Versioning

<SupportedOSPlatform("windows10.0")>
Public Class FileHelper

    ''' <summary>
    ''' The first line always names the columns, all typed String, and later lines are split on
    ''' every comma, including commas inside quotes. An empty file throws at Split. A line with more
    ''' fields than columns throws on Rows.Add, while a line with fewer fields leaves the remaining
    ''' columns null.
    ''' </summary>
    Public Function GetDataTableFromCsvStream(ByVal FullPath As String, ByVal IsFirstRowHeader As Boolean) As DataTable
        Dim dt As New DataTable()
        Using sr As New StreamReader(FullPath)
            Dim headers() As String = sr.ReadLine().Split(","c)
            For Each header As String In headers
                dt.Columns.Add(header, GetType(System.String))
            Next
            While sr.EndOfStream <> True
                Dim rows() As String = sr.ReadLine.Split(","c)
                dt.Rows.Add(rows)
            End While
        End Using
        Return dt
    End Function

    Public Function GetDataTableFromCsv(ByVal FullPath As String, ByVal IsFirstRowHeader As Boolean) As DataTable
        Dim sFileName As String
        Dim sFolderName As String
        Dim sHDR As String
        Dim sConnectionString As String
        Dim sSQL As String

        ' The Jet text driver treats the folder as the database and the file as a table, so
        ' C:\data\a.csv gives Data Source C:\data and [a.csv].
        sFolderName = Path.GetDirectoryName(FullPath)
        sFileName = Path.GetFileName(FullPath)

        If IsFirstRowHeader Then
            sHDR = "YES"
        Else
            sHDR = "NO"
        End If
        sSQL = "SELECT * FROM [" & sFileName & "]"
        sConnectionString = "Provider=Microsoft.Jet.OleDb.4.0; Data Source = " & sFolderName & "; Extended Properties = ""Text;HDR=" & sHDR & ";FMT=Delimited"""

        Return GetDataTable(sConnectionString, sSQL)

    End Function

    Public Function GetDataTableFromExcel(ByVal FullFilePath As String, ByVal SheetIndex As Integer, ByVal IsFirstRowHeader As Boolean) As DataTable
        Dim fileName As String = System.IO.Path.GetFileName(FullFilePath)
        Dim filePath = System.IO.Path.GetDirectoryName(FullFilePath)
        Dim sHDR As String

        If IsFirstRowHeader Then
            sHDR = "YES"
        Else
            sHDR = "NO"
        End If

        Dim connectionString = String.Format(
            "Provider=Microsoft.ACE.OLEDB.16.0;Data Source={0};Extended Properties='Excel 12.0 Xml; HDR={1}; IMEX=1;'",
            FullFilePath, sHDR)
        Dim _DataTable As DataTable = New DataTable
        Using con As New OleDbConnection(connectionString)
            con.Open()
            ' SheetIndex is a zero-based row of the provider's table list and throws past its end;
            ' IMEX=1 makes the driver read mixed-type columns as text.
            Dim sheet1 As String = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing) _
                .Rows(SheetIndex)("TABLE_NAME").ToString()
            Dim sql As String = String.Format("SELECT * FROM [{0}]", sheet1)
            Using adp As New OleDbDataAdapter(sql, con)
                adp.Fill(_DataTable)
            End Using
            con.Close()
        End Using
        Return _DataTable
    End Function

    Private Function GetConnection(ByVal ConnectionString As String) As OleDbConnection
        Dim myConnection As New OleDbConnection
        myConnection.ConnectionString = ConnectionString
        Return myConnection
    End Function

    Public Function GetDataTable(ByVal ConnectionString As String, ByVal strSQL As String) As DataTable

        Dim myReturn As New DataTable("Table")
        Dim myConnection As OleDbConnection = GetConnection(ConnectionString)
        Dim myAdapter As New OleDbDataAdapter(strSQL, myConnection)

        ' Fill opens the closed connection itself and closes it again afterwards.
        myAdapter.Fill(myReturn)
        Return myReturn
    End Function

    ''' <summary>
    ''' The URL is fetched twice, once into memory for ReturnDataAsBytes and once onto
    ''' LocalFilePath. ReturnCode 0 marks success, and only WebException is caught.
    ''' </summary>
    Public Function CreateLocalFileFromURL(ByVal FileURL As String, ByVal LocalFilePath As String) As PFDataResponse
        Dim wClient As New Net.WebClient
        Dim rBytes() As Byte
        Dim myReturn As New PFDataResponse

        Try
            rBytes = wClient.DownloadData(FileURL)
            wClient.DownloadFile(FileURL, LocalFilePath)
            myReturn.ReturnCode = 0
            myReturn.ReturnDataAsBytes = rBytes

        Catch ex As WebException

            myReturn.ReturnCode = ex.HResult
            myReturn.ErrorMessage = ex.Message

            Dim response As HttpWebResponse = CType(ex.Response, HttpWebResponse)

            ' HttpStatus is 0 when no HTTP response arrived, as when the host cannot be reached.
            myReturn.HttpStatus = CType(If(IsNothing(response), 0, response.StatusCode), HttpStatusCode)

        End Try

        Return myReturn

    End Function

    ''' <summary>
    ''' True means no exclusive read-write open succeeded, so a missing file or denied access also
    ''' reports True.
    ''' </summary>
    Public Function IsFileInUse(ByVal FileName As String) As Boolean

        Try
            Using stream As New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)

            End Using

        Catch ex As Exception
            Return True

        End Try

        Return False

    End Function

End Class
