' Runs SQL text against MySQL. GetConnection only builds an unopened connection,
' ExecuteSQLStatement opens one for a non-query, GetDataTable lets an adapter fill a table, and
' GetDatabaseName uses GetDataTable to read the current schema name.
Imports MySql.Data.MySqlClient

Public Class MySQLHelper

    Private Function GetConnection(ConnectionString As String) As MySqlConnection
        Dim Connection As New MySqlConnection With {
            .ConnectionString = ConnectionString
        }
        Return Connection
    End Function

    ''' <summary>
    ''' The Using blocks dispose the command and the connection even on an exception; when nothing
    ''' is thrown, the method returns 0 whatever the row count.
    ''' </summary>
    Public Function ExecuteSQLStatement(ConnectionString As String, strSQL As String) As Integer
        Using Connection As MySqlConnection = GetConnection(ConnectionString)

            Connection.Open()
            Using Command As MySqlCommand = Connection.CreateCommand()
                Command.CommandText = strSQL
                Command.ExecuteNonQuery()
            End Using
            Connection.Close()
        End Using

        Dim ReturnVal As Integer = 0

        Return ReturnVal
    End Function


    Public Function GetDataTable(ConnectionString As String, strSQL As String) As DataTable
        Dim DT As New DataTable("Table")
        Dim Connection As MySqlConnection = GetConnection(ConnectionString)
        Dim Adapter As New MySqlDataAdapter(strSQL, Connection)

        ' Fill opens and closes the connection itself. An empty connection string skips the query
        ' and returns the empty table named "Table".
        If ConnectionString.Length > 0 Then
            Adapter.Fill(DT)
        End If

        Return DT
    End Function

    Public Function GetDatabaseName(ConnectionString) As String
        Dim SQLHelper As New RenriBex.MySQLHelper
        Dim DatabaseName As String
        Dim SQL As String
        SQL = "Select Database() "
        Dim DT As DataTable = SQLHelper.GetDataTable(ConnectionString, SQL)
        ' Any result other than exactly one row, including the empty table, yields an empty name.
        If DT.Rows.Count <> 1 Then
            DatabaseName = ""
        Else
            DatabaseName = DT(0)(0)
        End If

        Return DatabaseName
    End Function
End Class
