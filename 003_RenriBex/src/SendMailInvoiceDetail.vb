Imports Microsoft.Data.SqlClient

''' <summary>
''' Reads back the invoice detail lines that SendMailTransaction.SaveInvoiceDetailQueue wrote,
''' each with the mailing job it billed and the SendMail record it came from.
''' </summary>
Public Class SendMailInvoiceDetail

    Public Class GetSendMailInvoiceDetailFilterParms
        Public Property InvoiceIDs As List(Of Integer)
        Public Property SendMailTransactionType As SendMailTransaction.SendMailTransactionType
    End Class

    ''' <summary>
    ''' One row per logged invoice detail of the given invoices and transaction type: ID (the
    ''' SendMail record's Guid), C2MJobID and InvoiceDetailID. The transaction type is matched on
    ''' SendMailTransactionType.[Key], as SendMailTransaction.CreateTransaction stores it. An empty
    ''' or missing InvoiceIDs list returns the empty table without querying.
    ''' </summary>
    Public Function GetSendMailInvoiceDetails(BridgeParams As DbBridgeConnectionParams, Filter As GetSendMailInvoiceDetailFilterParms) As DataTable
        Dim DT As New DataTable("Table")
        DT.Columns.Add("ID", GetType(Guid))
        DT.Columns.Add("C2MJobID", GetType(Integer))
        DT.Columns.Add("InvoiceDetailID", GetType(Integer))

        If Filter Is Nothing OrElse Filter.InvoiceIDs Is Nothing OrElse Filter.InvoiceIDs.Count = 0 Then Return DT
        If BridgeParams Is Nothing OrElse String.IsNullOrEmpty(BridgeParams.ConnectionString) Then
            Throw New ArgumentException("Bridge parameters holding a connection string are required.", NameOf(BridgeParams))
        End If

        ' Every value goes in as a parameter. SQL Server takes at most 2100 parameters in one
        ' command, so the invoice IDs are sent 1000 at a time; e.g. 2500 IDs run three queries
        ' whose rows all land in the one table.
        For Each chunk In Filter.InvoiceIDs.Distinct().Batch(1000)
            Dim IDs As List(Of Integer) = chunk.ToList()
            Dim SQL As String = String.Format("
                select SMT.SendMailID as ID, SMTID.C2MJobID, SMTID.InvoiceDetailID
                From SendMailTransactionInvoiceDetail SMTID
                inner Join SendMailTransactionInvoice SMTI on SMTID.SendMailTransactionInvoiceID = SMTI.ID
                inner Join SendMailTransaction SMT on SMTI.SendMailTransactionID = SMT.ID
                inner Join SendMailTransactionType SMTT on SMT.SendMailTransactionTypeID = SMTT.ID
                where SMTI.InvoiceID in ({0})
                and SMTT.[Key] = @TransactionTypeKey
                ", String.Join(", ", IDs.Select(Function(x, i) "@InvoiceID" & i.ToString)))

            Using Connection As New SqlConnection(BridgeParams.ConnectionString)
                Using Command As New SqlCommand(SQL, Connection)
                    For i As Integer = 0 To IDs.Count - 1
                        Command.Parameters.Add("@InvoiceID" & i.ToString, SqlDbType.Int).Value = IDs(i)
                    Next
                    Command.Parameters.Add("@TransactionTypeKey", SqlDbType.VarChar, 50).Value = Filter.SendMailTransactionType.ToString
                    Using Adapter As New SqlDataAdapter(Command)
                        Adapter.Fill(DT)
                    End Using
                End Using
            End Using
        Next

        Return DT
    End Function
End Class
