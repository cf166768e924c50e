''' <summary>
''' Queries the C2MInvoice table for invoice rows, filtered by billing state and an optional
''' order-date range taken from a GetC2MInvoicesParams object. The public overloads take a
''' connection string or DbBridgeConnectionParams and pass Nothing for the other to a private
''' worker. That worker turns the parameters into WHERE conditions and returns the result of
''' DataProvider.GetDataTable.
''' </summary>
Public Class C2MInvoice
    Public Enum BillStatus
        Both
        Billed
        NotBilled
    End Enum

    Public Class GetC2MInvoicesParams
        ''' <summary>
        ''' MinValue and MaxValue act as "no bound" markers: leaving either date at its default
        ''' omits that date condition from the query.
        ''' </summary>
        Public Property OrderDateStart As DateTime = DateTime.MinValue
        Public Property OrderDateEnd As DateTime = DateTime.MaxValue
        Public Property Status As BillStatus = BillStatus.Both
    End Class

    ''' <summary>
    ''' The property names differ from the columns GetC2MInvoices selects, for example InvoiceNumber
    ''' versus C2MInvoiceNumber and ProductionCosts versus ProductionCost, so they do not line up
    ''' with those columns by name.
    ''' </summary>
    Public Class C2MInvoiceModel
        Public Property InvoiceNumber() As Double
        Public Property JobID() As Integer
        Public Property OrderDate() As DateTime
        Public Property MailDate() As DateTime
        Public Property ProductionCosts() As Decimal
        Public Property PostageCosts() As Decimal
        Public Property OrderTotal() As Decimal
        Public Property Tax() As Decimal
        Public Property OrderTotalIncludingTax() As Decimal

    End Class

    Public Function GetC2MInvoices(ByVal ConnectionString As String, ByVal InvoiceParams As GetC2MInvoicesParams) As DataTable
        Return GetC2MInvoices(ConnectionString, Nothing, InvoiceParams)
    End Function

    Public Function GetC2MInvoices(ByVal BridgeParams As DbBridgeConnectionParams, ByVal InvoiceParams As GetC2MInvoicesParams) As DataTable
        Return GetC2MInvoices(Nothing, BridgeParams, InvoiceParams)
    End Function

    Private Function GetC2MInvoices(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal InvoiceParams As GetC2MInvoicesParams) As DataTable
        Dim O As New DataProvider
        Dim S As String
        Dim BillFilter As String

        ' Billed keeps rows that have a RentManagerBillDetailID, NotBilled keeps rows where it is
        ' NULL, and Both adds no condition. InvoiceParams must not be Nothing, or reading Status
        ' throws a NullReferenceException.
        Select Case InvoiceParams.Status
            Case BillStatus.Both
                BillFilter = String.Empty
            Case BillStatus.Billed
                BillFilter = "And I.RentManagerBillDetailID IS NOT NULL "
            Case BillStatus.NotBilled
                BillFilter = "And I.RentManagerBillDetailID IS NULL "
            Case Else
                BillFilter = String.Empty
        End Select


        ' Where 1 = 1 lets each optional filter begin with "And". Dates are written as yyyy-MM-dd,
        ' so any time of day in the parameters is dropped before the >= and <= comparisons.
        S = "SELECT I.C2MInvoiceNumber, I.C2MJobID, I.ProductionCost, I.PostageCost, I.OrderTotal, I.Tax, I.OrderTotalIncludingTax, I.OrderDate, I.MailDate, I.RentManagerBillDetailID " &
            "From C2MInvoice I " &
            "Where 1 = 1 " & BillFilter & If(InvoiceParams.OrderDateStart <> DateTime.MinValue, "And I.OrderDate >= '" & InvoiceParams.OrderDateStart.ToString("yyyy-MM-dd") & "' ", String.Empty) &
            If(InvoiceParams.OrderDateEnd <> DateTime.MaxValue, "And I.OrderDate <= '" & InvoiceParams.OrderDateEnd.ToString("yyyy-MM-dd") & "' ", String.Empty)

        Return O.GetDataTable(ConnectionString, BridgeParams, S)
    End Function
End Class
