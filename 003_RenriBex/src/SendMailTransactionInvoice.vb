''' <summary>
''' Declares an empty class that has no members, state or behavior of its own.
''' </summary>
Public Class SendMailTransactionInvoice


End Class
