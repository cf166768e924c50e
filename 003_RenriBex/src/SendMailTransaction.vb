' Records mail-sending transactions and their charges, invoices and bills in SQL Server by
' building SQL text and executing it. A caller first creates a transaction row with
' CreateTransaction. The returned Guid is then passed to the nested queue classes, which collect
' items in memory and write them all when Run is called. SaveInvoiceQueue and SaveBillQueue each
' own a detail queue, fill it as parent rows are queued, and run it after writing their own rows,
' so each detail carries its parent's row ID. Every Run writes in chunks, opens a new connection
' for each chunk, and returns True only when the row counts reported by the database match the
' number of queued items.
Imports Microsoft.Data.SqlClient

Public Class SendMailTransaction
    ''' <summary>
    ''' The member names are what reach the database: GetTransactionTypeID matches the value's
    ''' ToString against the Key column, so renaming a member changes which row is found. The
    ''' numeric values are never sent.
    ''' </summary>
    Public Enum SendMailTransactionType
        RentManagerChargeTenant = 1
        RentManagerInvoiceOwner = 2
        RentManagerInvoiceAlvinexClient = 3
    End Enum


    ''' <summary>
    ''' Resolves the table row ID for a transaction type. For example, RentManagerInvoiceOwner
    ''' becomes the text 'RentManagerInvoiceOwner' in the Where clause, and the ID of the matching
    ''' row comes back as an Integer.
    ''' </summary>
    Public Function GetTransactionTypeID(connectionString As String, transactionTypeKey As SendMailTransactionType) As Integer
        Dim m_SQL As String
        Dim sh As New SQLServerHelper

        m_SQL = "Select ID From SendMailTransactionType Where [Key] = '{0}'"

        Try
            Return sh.ExecuteScalar(Of Integer)(connectionString, String.Format(m_SQL, transactionTypeKey.ToString))
        Catch ex As Exception
            ' Any failure in the lookup, including a connection error, surfaces as an
            ' ApplicationException that names the key. The caught exception is not passed along as
            ' the inner exception.
            Throw New ApplicationException(String.Format("Could not load SendMailTransactionType ['{0}'] by Key", transactionTypeKey))
        End Try
    End Function

    ''' <summary>
    ''' Inserts one SendMailTransaction row and returns its client-generated ID, which callers hand
    ''' to CreateCharge and to the queue constructors as the parent key.
    ''' </summary>
    Public Function CreateTransaction(connectionString As String, transactionTypeKey As SendMailTransactionType, sendMailID As Guid) As Guid
        Dim m_SQL As String
        Dim sh As New SQLServerHelper
        Dim newID As Guid = Guid.NewGuid
        ' The type lookup runs before any insert, so a key with no matching row throws and no
        ' transaction row is written.
        Dim transactionTypeID As Integer = GetTransactionTypeID(connectionString, transactionTypeKey)

        ' The {0} slot receives an empty string, so the table name is unchanged. Every insert in
        ' this class uses the same empty-suffix pattern.
        m_SQL = String.Format("Insert Into SendMailTransaction{0} (ID, SendMailID, SendMailTransactionTypeID)
                Values ('{1}', '{2}', '{3}')", "", newID, sendMailID, transactionTypeID)

        sh.ExecuteSQLStatement(connectionString, m_SQL)

        Return newID
    End Function

    ''' <summary>
    ''' Inserts a single charge row at once, outside any queue, and returns its new ID. Text values
    ''' go through PrepareStringForSQL and are then quoted; numeric values are written bare.
    ''' </summary>
    Public Function CreateCharge(connectionString As String, sendMailTransactionID As Guid, c2mJobID As Integer, chargeID As Integer, accountID As Integer, accountType As String, propertyID As Integer, unitID As Integer?, amount As Decimal, comment As String) As Guid
        Dim m_SQL As String
        Dim sh As New SQLServerHelper
        Dim newID As Guid = Guid.NewGuid

        ' A missing unitID becomes the unquoted literal NULL, while a value such as 12 is written
        ' as the bare number 12, so either form fits the same slot.
        m_SQL = String.Format("Insert Into SendMailTransactionCharge{0} ([ID],[SendMailTransactionID],[C2MJobID],[ChargeID],
                        [AccountID],[AccountType],[PropertyID],[UnitID],
                        [Amount],[Comment]
                )
                Values ('{1}', '{2}', {3}, {4},
                    {5}, '{6}', {7}, {8},
                    {9}, '{10}'
                )", "", newID, sendMailTransactionID, c2mJobID, chargeID, accountID, sh.PrepareStringForSQL(accountType), propertyID, If(unitID.HasValue, CObj(unitID.Value), "NULL"), amount, sh.PrepareStringForSQL(comment))

        sh.ExecuteSQLStatement(connectionString, m_SQL)

        Return newID
    End Function


    ''' <summary>
    ''' Buffers charges for one transaction and writes them with a MERGE keyed on C2MJobID. A charge
    ''' whose job ID already exists in SendMailTransactionCharge is skipped rather than inserted a
    ''' second time.
    ''' </summary>
    Public Class SaveChargeQueue

        Private Property Queue As List(Of QueueItem)
        Private Property SendMailTransactionID As Guid
        Private Property ConnectionString As String

        Public Sub New(ConnectionString As String, SendMailTransactionID As Guid)
            Me.ConnectionString = ConnectionString
            Me.SendMailTransactionID = SendMailTransactionID

            _Queue = New List(Of QueueItem)
        End Sub

        ''' <summary>
        ''' Only stores a copy of the charge together with its row ID and job ID. Nothing reaches
        ''' the database until Run.
        ''' </summary>
        Public Sub QueueCharge(Charge As Charge, SendMailTransactionChargeID As Guid, C2MJobID As Integer)
            _Queue.Add(New QueueItem(Charge, SendMailTransactionChargeID, C2MJobID))
        End Sub

        ''' <summary>
        ''' Returns True only when every queued charge ends up as a row carrying its queued ID. The
        ''' chunks share no transaction, so chunks written before a failing one stay in the table.
        ''' </summary>
        Public Function Run() As Boolean
            Dim sh As New SQLServerHelper
            Dim df As New SendMailTransaction

            ' Each chunk is loaded into a table variable and merged into the real table. The
            ' target is then counted by joining on the chunk's IDs, so the count covers only rows
            ' whose IDs came from this chunk. Because the table variable has a primary key, two
            ' queued items with the same SendMailTransactionChargeID in one chunk make the whole
            ' command fail.
            Dim m_SQL As String = "
                Declare @Charges AS Table (
		                ID uniqueidentifier primary key not null,
		                SendMailTransactionID uniqueidentifier,
		                C2MJobID int not null,
		                ChargeID int not null,
		                AccountID int not null,
		                AccountType varchar(50) not null,
		                PropertyID int null,
		                UnitID int null,
		                Amount decimal(10,2) not null,
		                Comment varchar(500) not null,
		                TransactionDate date not null
                );

                INSERT INTO @Charges ([ID],[SendMailTransactionID],[C2MJobID],
                                      [ChargeID],[AccountID],[AccountType],[PropertyID],
                                      [UnitID],[Amount],[Comment],[TransactionDate]) VALUES {0};

                MERGE SendMailTransactionCharge ChargesTarget
                USING @Charges As ChargesSource
                    ON ChargesSource.C2MJobID = ChargesTarget.C2MJobID
                WHEN NOT MATCHED BY TARGET
	                THEN INSERT ([ID],[SendMailTransactionID],[C2MJobID],
                                      [ChargeID],[AccountID],[AccountType],[PropertyID],
                                      [UnitID],[Amount],[Comment],[TransactionDate])
                            VALUES (ChargesSource.[ID],ChargesSource.[SendMailTransactionID],ChargesSource.[C2MJobID],
                                      ChargesSource.[ChargeID],ChargesSource.[AccountID],ChargesSource.[AccountType],ChargesSource.[PropertyID],
                                      ChargesSource.[UnitID],ChargesSource.[Amount],ChargesSource.[Comment],ChargesSource.[TransactionDate]);

                SELECT COUNT(CT.ID) FROM SendMailTransactionCharge CT
                    INNER JOIN @Charges CS on CT.ID = CS.ID;
                "

            Dim results As Integer = 0
            ' Chunks of 1000 match SQL Server's limit of 1000 row value expressions in a single
            ' INSERT ... VALUES list.
            For Each chunk In _Queue.Batch(1000)
                Using m_connection As New SqlConnection(ConnectionString)

                    ' Each item becomes one parenthesised row. The transaction ID comes from the
                    ' queue rather than the item, and a UnitID of -1 is written as NULL. Dates
                    ' pass through SqlDateTime, whose range is narrower than DateTime's, so a date
                    ' outside that range throws here before anything is sent.
                    Dim m_finalSQL As String = String.Format(m_SQL, String.Join(",", chunk.Select(Function(x) String.Format("(
                        '{0}', '{1}', {2}, {3},
                        {4}, '{5}', {6}, {7},
                        {8}, '{9}', '{10}'
                    )", x.SendMailTransactionChargeID, SendMailTransactionID, x.JobID, x.ChargeID, x.AccountID, sh.PrepareStringForSQL(x.AccountType), x.PropertyID, If(x.UnitID = -1, "NULL", x.UnitID), x.Amount, sh.PrepareStringForSQL(x.Comment), New SqlTypes.SqlDateTime(x.TransactionDate).ToSqlString))))

                    m_connection.Open()
                    Dim mScalar As Object = (New SqlCommand(m_finalSQL, m_connection)).ExecuteScalar()
                    ' The scalar is the COUNT from the final SELECT. A Nothing or DBNull result
                    ' adds nothing to the total.
                    If mScalar IsNot DBNull.Value And mScalar IsNot Nothing Then results += CInt(mScalar)
                    m_connection.Close()
                End Using
            Next


            ' Example: 2500 queued charges run as chunks of 1000, 1000 and 500. If three of them
            ' carry a C2MJobID already in the table, the merge skips those three, the counts add
            ' to 2497, and Run returns False even though the other rows were saved.
            Return results = _Queue.Count
        End Function

        ''' <summary>
        ''' Inherits Charge so that Run can read the charge's fields and the two added keys from one
        ''' object. The constructor copies the fields from the source charge one by one.
        ''' </summary>
        Private Class QueueItem
            Inherits Charge

            Public Property SendMailTransactionChargeID As Guid
            Public Property JobID As Integer

            Public Sub New(Charge As Charge, SendMailTransactionChargeID As Guid, C2MJobID As Integer)
                Me.AccountID = Charge.AccountID
                Me.AccountType = Charge.AccountType
                Me.Amount = Charge.Amount
                Me.ChargeID = Charge.ChargeID
                Me.ChargeTypeID = Charge.ChargeTypeID
                Me.Comment = Charge.Comment
                Me.ID = Charge.ID
                Me.PropertyID = Charge.PropertyID
                Me.UnitID = Charge.UnitID
                Me.TransactionDate = Charge.TransactionDate

                Me.SendMailTransactionChargeID = SendMailTransactionChargeID
                Me.JobID = C2MJobID
            End Sub
        End Class
    End Class


    ''' <summary>
    ''' Buffers invoices for one transaction and owns the queue for their detail lines. That detail
    ''' queue is filled as invoices are queued and is run after the invoices are inserted.
    ''' </summary>
    Public Class SaveInvoiceQueue
        Private Property Queue As List(Of QueueItem)
        Private Property SendMailTransactionID As Guid
        Private Property ConnectionString As String
        Private Property InvoiceDetailQueue As SaveInvoiceDetailQueue

        Public Sub New(ConnectionString As String, SendMailTransactionID As Guid)
            Me.ConnectionString = ConnectionString
            Me.SendMailTransactionID = SendMailTransactionID

            _Queue = New List(Of QueueItem)
            InvoiceDetailQueue = New SaveInvoiceDetailQueue(ConnectionString)
        End Sub

        ''' <summary>
        ''' Each detail line's MetaTag is parsed as its C2MJobID. A non-numeric tag throws
        ''' FormatException after the invoice and any earlier details have already been queued,
        ''' leaving the invoice with only part of its details.
        ''' </summary>
        Public Sub QueueInvoice(Invoice As Invoice, SendMailTransactionInvoiceID As Guid)
            _Queue.Add(New QueueItem(Invoice, SendMailTransactionInvoiceID))
            For Each tmpInvoiceDetail In Invoice.InvoiceDetails
                InvoiceDetailQueue.QueueInvoiceDetail(tmpInvoiceDetail, Integer.Parse(tmpInvoiceDetail.MetaTag), SendMailTransactionInvoiceID)
            Next
        End Sub

        ''' <summary>
        ''' Uses plain INSERTs, so unlike the charge queue no existing rows are skipped. The
        ''' affected-row count from ExecuteNonQuery is what gets compared with the queue size.
        ''' </summary>
        Public Function Run() As Boolean
            Dim sh As New SQLServerHelper
            Dim df As New SendMailTransaction

            Dim m_SQL As String = "
                INSERT INTO SendMailTransactionInvoice{0} ([ID],[SendMailTransactionID],[InvoiceID],[PropertyID],[AccountID],
                            [Comment],[DueDate],[InvoiceDate],[TermID],[SubTotal],[TotalAmount]) VALUES {1};
                            "

            Dim results As Integer = 0
            For Each chunk In _Queue.Batch(1000)
                Using m_connection As New SqlConnection(ConnectionString)

                    ' DueDate and InvoiceDate pass through SqlDateTime and are quoted. PropertyID,
                    ' AccountID, TermID and the two amounts are written bare, and the transaction
                    ' ID comes from the queue.
                    Dim m_finalSQL As String = String.Format(m_SQL, "", String.Join(",", chunk.Select(Function(x) String.Format("(
                        '{0}', '{1}', {2}, {3}, {4},
                        '{5}', '{6}', '{7}',
                        {8}, {9}, {10}
                    )", x.SendMailTransactionInvoiceID, SendMailTransactionID, x.InvoiceID, x.PropertyID, x.AccountID,
                       sh.PrepareStringForSQL(x.Comment), New SqlTypes.SqlDateTime(x.DueDate).ToSqlString, New SqlTypes.SqlDateTime(x.InvoiceDate).ToSqlString,
                       x.TermID, x.SubTotal, x.TotalAmount))))

                    m_connection.Open()
                    Dim m_command As New SqlCommand(m_finalSQL, m_connection)
                    results += m_command.ExecuteNonQuery()
                    m_connection.Close()
                End Using
            Next

            ' Both results are computed before they are combined, so the detail queue runs even
            ' when the invoice count fell short.
            Dim saveInvoiceResult = (results = _Queue.Count)
            Dim saveInvoiceDetailResult = InvoiceDetailQueue.Run

            ' Equivalent to saveInvoiceResult AndAlso saveInvoiceDetailResult: the result is True
            ' only when both the invoice count and the detail count matched.
            Return If(saveInvoiceResult, saveInvoiceDetailResult, False)
        End Function

        ''' <summary>
        ''' Pairs a copied Invoice with the row ID that Run writes and that the invoice's detail
        ''' lines reference. The invoice's detail collection is not copied, because QueueInvoice
        ''' hands those lines to the detail queue directly.
        ''' </summary>
        Private Class QueueItem
            Inherits Invoice

            Public Property SendMailTransactionInvoiceID As Guid

            Public Sub New(Invoice As Invoice, SendMailTransactionInvoiceID As Guid)
                Me.AccountID = Invoice.AccountID
                Me.Comment = Invoice.Comment
                Me.DueDate = Invoice.DueDate
                Me.InvoiceDate = Invoice.InvoiceDate
                Me.InvoiceID = Invoice.InvoiceID
                Me.PropertyID = Invoice.PropertyID
                Me.SubTotal = Invoice.SubTotal
                Me.TermID = Invoice.TermID
                Me.TotalAmount = Invoice.TotalAmount

                Me.SendMailTransactionInvoiceID = SendMailTransactionInvoiceID
            End Sub
        End Class
    End Class


    ''' <summary>
    ''' Buffers invoice detail lines. SaveInvoiceQueue creates and fills it, passing the parent
    ''' invoice's row ID, and runs it only after inserting the invoices.
    ''' </summary>
    Public Class SaveInvoiceDetailQueue
        Private Property Queue As List(Of QueueItem)
        Private Property ConnectionString As String

        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString

            _Queue = New List(Of QueueItem)
        End Sub

        ''' <summary>
        ''' The C2MJobID arrives already parsed from the detail's MetaTag by
        ''' SaveInvoiceQueue.QueueInvoice.
        ''' </summary>
        Public Sub QueueInvoiceDetail(InvoiceDetail As InvoiceDetail, C2MJobID As Integer, SendMailTransactionInvoiceID As Guid)
            _Queue.Add(New QueueItem(InvoiceDetail, C2MJobID, SendMailTransactionInvoiceID))
        End Sub

        Public Function Run() As Boolean
            Dim sh As New SQLServerHelper
            Dim df As New SendMailTransaction

            Dim m_SQL As String = "
                INSERT INTO SendMailTransactionInvoiceDetail{0} ([SendMailTransactionInvoiceID],[C2MJobID],[InvoiceDetailID],
                    [PropertyID],[AccountID],[Comment],[InventoryItemID],[ChargeTypeID],
                    [Quantity],[UnitCost]) VALUES {1};
                "

            Dim results As Integer = 0
            For Each chunk In _Queue.Batch(1000)
                Using m_connection As New SqlConnection(ConnectionString)

                    ' Each row carries the SendMailTransactionInvoiceID given when it was queued,
                    ' which ties it to an invoice row written earlier by SaveInvoiceQueue.Run.
                    Dim m_finalSQL As String = String.Format(m_SQL, "", String.Join(",", chunk.Select(Function(x) String.Format("(
                        '{0}', '{1}', {2}, {3}, {4},
                        '{5}', {6}, {7},
                        {8}, {9}
                    )", x.SendMailTransactionInvoiceID, x.C2MJobID, x.InvoiceDetailID, x.PropertyID, x.AccountID,
                       sh.PrepareStringForSQL(x.Comment), x.InventoryItemID, x.ChargeTypeID,
                       x.Quantity, x.UnitCost))))

                    m_connection.Open()
                    Dim m_command As New SqlCommand(m_finalSQL, m_connection)
                    results += m_command.ExecuteNonQuery()
                    m_connection.Close()

                End Using
            Next

            ' Example: 1500 detail lines run as chunks of 1000 and 500. ExecuteNonQuery reports
            ' 1000 and then 500, the sum matches the queue, and Run returns True.
            Return results = _Queue.Count

        End Function

        ''' <summary>
        ''' Holds a copied InvoiceDetail plus the job ID and the parent invoice row ID that the
        ''' insert statement needs.
        ''' </summary>
        Private Class QueueItem
            Inherits InvoiceDetail

            Public Property C2MJobID As Integer
            Public Property SendMailTransactionInvoiceID As Guid

            Public Sub New(InvoiceDetail As InvoiceDetail, C2MJobID As Integer, SendMailTransactionInvoiceID As Guid)
                Me.AccountID = InvoiceDetail.AccountID
                Me.ChargeTypeID = InvoiceDetail.ChargeTypeID
                Me.Comment = InvoiceDetail.Comment
                Me.InventoryItemID = InvoiceDetail.InventoryItemID
                Me.InvoiceID = InvoiceDetail.InvoiceID
                Me.InvoiceDetailID = InvoiceDetail.InvoiceDetailID
                Me.PropertyID = InvoiceDetail.PropertyID
                Me.Quantity = InvoiceDetail.Quantity
                Me.UnitCost = InvoiceDetail.UnitCost

                Me.C2MJobID = C2MJobID
                Me.SendMailTransactionInvoiceID = SendMailTransactionInvoiceID
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Buffers bills for one transaction, each optionally linked to an invoice row. It owns the
    ''' bill detail queue, which is filled per bill and run after the bills are written.
    ''' </summary>
    Public Class SaveBillQueue
        Private Property SendMailTransactionID As Guid
        Private Property Queue As List(Of QueueItem)
        Private Property ConnectionString As String
        Private Property BillDetailQueue As SaveBillDetailQueue

        Public Sub New(ConnectionString As String, SendMailTransactionID As Guid)
            Me.ConnectionString = ConnectionString
            Me.SendMailTransactionID = SendMailTransactionID

            _Queue = New List(Of QueueItem)
            BillDetailQueue = New SaveBillDetailQueue(ConnectionString)
        End Sub

        ''' <summary>
        ''' As in QueueInvoice, each detail's MetaTag is parsed as its C2MJobID. A non-numeric tag
        ''' throws after the bill has already been queued.
        ''' </summary>
        Public Sub QueueBill(Bill As Bill, SendMailTransactionBillID As Guid, SendMailTransactionInvoiceID As Guid?)
            _Queue.Add(New QueueItem(Bill, SendMailTransactionBillID, SendMailTransactionInvoiceID))
            For Each tmpBillDetail In Bill.BillDetails
                BillDetailQueue.QueueBillDetail(tmpBillDetail, Integer.Parse(tmpBillDetail.MetaTag), SendMailTransactionBillID)
            Next
        End Sub

        Public Function Run() As Boolean
            Dim sh As New SQLServerHelper
            Dim df As New SendMailTransaction

            Dim m_SQL As String = "
                INSERT INTO SendMailTransactionBill{0} ([ID],[SendMailTransactionID],[SendMailTransactionInvoiceID],[BillID],
                    [AccountID],[AccountType],[Amount],[Comment],
                    [DueDate],[TransactionDate],[PostDate],
                    [DefaultBankOption],[PayMethod],
                    [TermID],[Reference]) VALUES {1};
                "

            Dim results As Integer = 0
            For Each chunk In _Queue.Batch(1000)
                Using m_connection As New SqlConnection(ConnectionString)

                    ' The optional invoice link is quoted inside the If because its slot {2} is
                    ' bare in the template. A value yields 'guid-text' in quotes, and no value
                    ' yields the unquoted NULL. The bill's own ID fills the BillID column.
                    Dim m_finalSQL As String = String.Format(m_SQL, "", String.Join(",", chunk.Select(Function(x) String.Format("(
                        '{0}', '{1}', {2}, {3},
                        {4}, '{5}', {6}, '{7}',
                        '{8}', '{9}', '{10}',
                        '{11}','{12}',
                        {13}, '{14}'
                    )", x.SendMailTransactionBillID, SendMailTransactionID, If(x.SendMailTransactionInvoiceID.HasValue,
                       String.Format("'{0}'", x.SendMailTransactionInvoiceID), "NULL"), x.ID,
                       x.AccountID, sh.PrepareStringForSQL(x.AccountType), x.Amount, sh.PrepareStringForSQL(x.Comment),
                       New SqlTypes.SqlDateTime(x.DueDate).ToSqlString, New SqlTypes.SqlDateTime(x.TransactionDate).ToSqlString, New SqlTypes.SqlDateTime(x.PostDate).ToSqlString,
                       sh.PrepareStringForSQL(x.DefaultBankOption), sh.PrepareStringForSQL(x.PayMethod),
                       x.TermID, sh.PrepareStringForSQL(x.Reference)))))

                    m_connection.Open()
                    Dim m_command As New SqlCommand(m_finalSQL, m_connection)
                    results += m_command.ExecuteNonQuery()
                    m_connection.Close()
                End Using
            Next

            ' The bill count is compared before the details run.
            Dim saveBillResult = (results = _Queue.Count)
            ' Bill details are written whether or not the bill count matched. The result below is
            ' True only if both counts matched.
            Dim saveBillDetailResult = BillDetailQueue.Run

            Return If(saveBillResult, saveBillDetailResult, False)
        End Function

        ''' <summary>
        ''' Pairs a copied Bill with its new row ID and the optional invoice row ID. The bill's
        ''' detail lines go to the detail queue in QueueBill, not through this item.
        ''' </summary>
        Private Class QueueItem
            Inherits Bill

            Public Property SendMailTransactionInvoiceID As Guid?
            Public Property SendMailTransactionBillID As Guid

            Public Sub New(Bill As Bill, SendMailTransactionBillID As Guid, SendMailTransactionInvoiceID As Guid?)
                Me.AccountID = Bill.AccountID
                Me.AccountType = Bill.AccountType
                Me.Amount = Bill.Amount
                Me.Comment = Bill.Comment
                Me.DefaultBankOption = Bill.DefaultBankOption
                Me.DueDate = Bill.DueDate
                Me.ID = Bill.ID
                Me.PayMethod = Bill.PayMethod
                Me.PostDate = Bill.PostDate
                Me.Reference = Bill.Reference
                Me.TermID = Bill.TermID
                Me.TransactionDate = Bill.TransactionDate

                Me.SendMailTransactionBillID = SendMailTransactionBillID
                Me.SendMailTransactionInvoiceID = SendMailTransactionInvoiceID
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Buffers bill detail lines. SaveBillQueue creates and fills it, passing each bill's row ID,
    ''' and runs it after the bills are inserted.
    ''' </summary>
    Public Class SaveBillDetailQueue
        Private Property Queue As List(Of QueueItem)
        Private Property ConnectionString As String

        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString

            _Queue = New List(Of QueueItem)
        End Sub

        Public Sub QueueBillDetail(BillDetail As BillDetail, C2MJobID As Integer, SendMailTransactionBillID As Guid)
            _Queue.Add(New QueueItem(BillDetail, C2MJobID, SendMailTransactionBillID))
        End Sub

        ''' <summary>
        ''' Writes each chunk with a plain multi-row INSERT and adds up the affected-row counts.
        ''' </summary>
        Public Function Run() As Boolean
            Dim sh As New SQLServerHelper
            Dim df As New SendMailTransaction

            Dim m_SQL As String = "
                INSERT INTO SendMailTransactionBillDetail{0} ([SendMailTransactionBillID],[C2MJobID],[BillDetailID],
                    [Amount],[GLAccountID],[Is1099],
                    [PropertyID],[Comment],[UnitID]) VALUES {1};
                "

            Dim results As Integer = 0
            For Each chunk In _Queue.Batch(1000)
                Using m_connection As New SqlConnection(ConnectionString)

                    ' CStr turns Is1099 into text before it is prepared and quoted. As in the
                    ' charge queue, a UnitID of -1 is written as NULL rather than as the number
                    ' -1.
                    Dim m_finalSQL As String = String.Format(m_SQL, "", String.Join(",", chunk.Select(Function(x) String.Format("(
                        '{0}', '{1}', {2},
                        {3}, {4}, '{5}',
                        {6}, '{7}', {8}
                    )", x.SendMailTransactionBillID, x.C2MJobID, x.BillDetailID,
                       x.Amount, x.GLAccountID, sh.PrepareStringForSQL(CStr(x.Is1099)),
                       x.PropertyID, sh.PrepareStringForSQL(x.Comment), If(x.UnitID = -1, "NULL", x.UnitID)))))

                    m_connection.Open()
                    Dim m_command As New SqlCommand(m_finalSQL, m_connection)
                    results += m_command.ExecuteNonQuery()
                    m_connection.Close()
                End Using
            Next

            ' True only when the summed affected rows equal the number of queued detail lines.
            ' Rows from chunks that succeeded remain even when the result is False.
            Return results = _Queue.Count
        End Function

        ''' <summary>
        ''' Holds a copied BillDetail plus the job ID and parent bill row ID that the insert
        ''' statement reads alongside the detail's own fields.
        ''' </summary>
        Private Class QueueItem
            Inherits BillDetail

            Public Property C2MJobID As Integer
            Public Property SendMailTransactionBillID As Guid

            Public Sub New(BillDetail As BillDetail, C2MJobID As Integer, SendMailTransactionBillID As Guid)
                Me.AccountID = BillDetail.AccountID
                Me.Amount = BillDetail.Amount
                Me.BillDetailID = BillDetail.BillDetailID
                Me.BillID = BillDetail.BillID
                Me.Comment = BillDetail.Comment
                Me.ConcurrencyID = BillDetail.ConcurrencyID
                Me.GLAccountID = BillDetail.GLAccountID
                Me.Is1099 = BillDetail.Is1099
                Me.PropertyID = BillDetail.PropertyID
                Me.UnitID = BillDetail.UnitID

                Me.C2MJobID = C2MJobID
                Me.SendMailTransactionBillID = SendMailTransactionBillID
            End Sub
        End Class
    End Class

End Class
