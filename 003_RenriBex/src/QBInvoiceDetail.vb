''' <summary>
''' Holds one invoice line and reads all lines of a given invoice back as a DataTable.
''' </summary>
Public Class QBInvoiceDetail
    Public Property InvoiceDetailID As Integer
    Public Property InvoiceID As Integer
    Public Property ItemID As Integer
    Public Property Units As Integer
    Public Property Description As String
    Public Property Rate As Decimal
    Public Property CreateDate As DateTime
    Public Property UpdateDate As DateTime

    Public Function GetInvoiceDetailsForInvoice(ByVal ConnectionString As String, ByVal InvoiceID As Integer) As DataTable

        Dim Helper As New SQLServerHelper
        Dim SQL As String

        ' Amount is computed per row as Units times Rate, the same product GetInvoices sums per
        ' invoice, and an invoice with no lines gives an empty table.
        SQL = "select ID.QBInvoiceDetailID, ID.QBInvoiceID, ID.ItemID, ID.Units, ID.Rate, (ID.Units * ID.Rate) as Amount, ID.Description, ID.CreateDate, ID.UpdateDate FROM QBInvoiceDetail ID WHERE ID.QBInvoiceID = " + InvoiceID.ToString()

        Return Helper.GetDataTable(ConnectionString, SQL)

    End Function

End Class
