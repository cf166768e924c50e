''' <summary>
''' Models one detail line of a check, with Property and Unit objects that a check search can fill
''' through its embeds.
''' </summary>
Public Class CheckDetails

    Public Property CheckID As Integer
    Public Property CheckDetailID As Integer
    Public Property GLAccountID As Integer

    Public Property PropertyID As Integer
    Public Property [Property] As Properties
    Public Property UnitID As Integer
    Public Property Unit As Units
    Public Property Is1099 As Boolean
    Public Property Amount As Decimal
    Public Property Comment As String

End Class
