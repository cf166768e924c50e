' Holds one postage line: its name, unit cost, quantity, handling fee and subtotal.
Namespace C2MJobCost
Public Class postageCost
    Public Property postageName As String
    Public Property postageUnitCost As Decimal
    Public Property quantity As Integer
    Public Property handlingFee As Decimal
    Public Property subtotal As Decimal
End Class
End Namespace
