' Holds production unit cost, quantity and subtotal values.
Namespace C2MJobCost
Public Class productionCost
    Public Property productionUnitCost As Decimal
    Public Property quantity As Integer
    Public Property subtotal As Decimal
End Class
End Namespace
