''' <summary>
''' Stores invoices in local SQL Server tables and reads them back, tracking through CreateDateInQB
''' whether each one has been processed. Create writes a header row, reads its new identity and then
''' writes each detail line against that ID. GetInvoices lists headers with their line totals, by
''' default only those whose CreateDateInQB is still NULL. MarkAsProcessed stamps that column with
''' the current time, which drops the invoice from the default listing.
''' </summary>
Public Class QBInvoice

    ''' <summary>
    ''' Sentinel for an unset integer argument: GetInvoices skips the client filter when ClientID
    ''' equals it.
    ''' </summary>
    Public Const QBNullValue As Integer = -1

    Public Property QBInvoiceID As Integer
    Public Property ClientID As Integer
    Public Property TransactionDate As DateTime
    Public Property DueDate As DateTime
    Public Property PONumber As String
    Public Property TermID As Integer
    Public Property Memo As String
    Public Property QBInvoiceTemplateID As Integer
    Public Property CreateDate As DateTime
    Public Property UpdateDate As DateTime
    Public Property DetailLines As New List(Of QBInvoiceDetail)

    ''' <summary>
    ''' Returns -1 when there are no detail lines, and then nothing is written. Returns -2 when the
    ''' header insert yields no numeric ID, and 0 on success with the new ID in ReturnDataAsInteger.
    ''' </summary>
    Public Function Create(ByVal ConnectionString As String) As PFDataResponse

        Dim FunctionReturn As New PFDataResponse

        ' OK we will only do all this stuff if there is at least one Detail line on the Invoice
        '
        If DetailLines.Count <= 0 Then
            FunctionReturn.ReturnCode = -1
            FunctionReturn.ErrorMessage = "Must have at least one detail line in the QB Invoice."
            Return FunctionReturn
        End If

        ' Values are positional, so their order must match the QBInvoice column order. Text fields
        ' treat Nothing as empty and double single quotes, and the final NULL leaves the last
        ' column empty. The appended SELECT @@IDENTITY returns the generated ID as a one-cell
        ' table.
        Dim SQL As String = "insert into QBInvoice values (" + ClientID.ToString() + ", '" + TransactionDate.ToString() + "', '" + DueDate.ToString() + "', '" + If(PONumber, String.Empty).Replace("'", "''") + "', " + TermID.ToString() + ", '" + If(Memo, String.Empty).Replace("'", "''") + "', " + QBInvoiceTemplateID.ToString() + ", '" + CreateDate.ToString() + "', '" + UpdateDate.ToString() + "', NULL " + ") SELECT @@IDENTITY "

        Dim SQLHelper As New SQLServerHelper
        Dim Data As DataTable = SQLHelper.GetDataTable(ConnectionString, SQL)

        Dim InvoiceID As Integer

        If IsNumeric(Data(0)(0)) Then
            InvoiceID = CInt(Int(Data(0)(0)))
        Else
            FunctionReturn.ReturnCode = -2
            FunctionReturn.ErrorMessage = "Could not create invoice header."
            Return FunctionReturn
        End If

        For Each QBID As QBInvoiceDetail In DetailLines

            ' Each detail row takes the header's CreateDate and UpdateDate rather than its own,
            ' and is linked to the invoice through the ID just read.
            SQL = "insert into QBInvoiceDetail values (" + InvoiceID.ToString() + ", " + QBID.ItemID.ToString() + ", " + QBID.Units.ToString() + ", '" + If(QBID.Description, String.Empty).Replace("'", "''") + "', " + QBID.Rate.ToString() + ", '" + CreateDate.ToString() + "', '" + UpdateDate.ToString() + "') "
            SQLHelper.ExecuteSQLStatement(ConnectionString, SQL)

        Next

        FunctionReturn.ReturnCode = 0
        FunctionReturn.ReturnDataAsInteger = InvoiceID

        Return FunctionReturn

    End Function

    Public Function GetInvoices(ByVal ConnectionString As String,
                                Optional ByVal ClientID As Integer = QBNullValue,
                                Optional ByVal NotSentToQBOnly As Boolean = True,
                          Optional ByVal FromDate As DateTime = Nothing,
                          Optional ByVal ToDate As DateTime = Nothing) As DataTable

        Dim Helper As New SQLServerHelper

        Dim SQL As String
        ' WHERE 1 = 1 lets each optional condition below be appended with a leading AND. The inner
        ' join to QBInvoiceDetail means an invoice without detail lines is never listed.
        SQL = "Select CO.CompanyID, CO.CompanyName, I.QBInvoiceID, I.ClientID, I.PONumber, I.TransactionDate, I.DueDate, " +
                    "I.CreateDate, I.UpdateDate, I.TermID, I.QBInvoiceTemplateID, I.CreateDateInQB, " +
                    "Sum(ID.Units * ID.Rate) as Amount, I.Memo " +
                    "From QBInvoice I inner join QBInvoiceDetail ID " +
                    "on ID.QBInvoiceID = I.QBInvoiceID inner Join Client CL on I.ClientID = CL.ClientID inner Join Company CO on CO.CompanyID = CL.CompanyID WHERE 1 = 1 "

        ' If I do want to only do Not Sent to QB Invoices, then add a Where
        If NotSentToQBOnly Then
            SQL = SQL + "AND I.CreateDateInQB IS NULL "
        End If

        ' If I set a Client, then give me just that 
        If Not ClientID = QBNullValue Then
            SQL = SQL + "AND I.ClientID = " + ClientID.ToString() + " "
        End If

        ' If I set a From Date
        If Not FromDate = Nothing Then
            SQL = SQL + "AND I.TransactionDate >= '" + FromDate.ToString("yyyy-MM-dd") + "' "
        End If

        ' If I set a To Date
        If Not ToDate = Nothing Then
            SQL = SQL + "AND I.TransactionDate <= '" + ToDate.ToString("yyyy-MM-dd") + "' "
        End If

        ' Grouping on every selected header column gives one row per invoice, with Amount as the
        ' sum of Units times Rate over its lines; for example, lines of 2 x 10.00 and 1 x 5.50
        ' give 25.50.
        SQL = SQL + "Group by CO.CompanyID, CO.CompanyName, I.QBInvoiceID, I.ClientID, I.PONumber, I.TransactionDate, I.DueDate, " +
                    "I.CreateDate, I.UpdateDate, I.TermID, I.QBInvoiceTemplateID, I.CreateDateInQB, I.Memo " +
                    "Order by I.TransactionDate "

        Return Helper.GetDataTable(ConnectionString, SQL)

    End Function

    Public Function MarkAsProcessed(ByVal ConnectionString As String, QBInvoiceID As Integer) As PFDataResponse

        Dim SQLUtils As New SQLServerHelper
        Dim SQL As String = "Update QBInvoice Set CreateDateInQB = '" + DateTime.Now.ToString() + "' Where QBInvoiceID = " + QBInvoiceID.ToString()
        Dim ResponseObject As New PFDataResponse

        Try
            SQLUtils.ExecuteSQLStatement(ConnectionString, SQL)
            ResponseObject.ReturnCode = 0
            ResponseObject.ErrorMessage = String.Empty
        Catch Ex As Exception
            ' On failure the exception's HResult and message are returned instead of being
            ' rethrown, so callers must check ReturnCode.
            ResponseObject.ReturnCode = Ex.HResult
            ResponseObject.ErrorMessage = Ex.Message
        End Try


        Return ResponseObject

    End Function

End Class
