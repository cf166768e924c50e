' Holds a cost breakdown made of a status and description, standard, nonstandard and international
' postage costs, a production cost and handling fees.
Namespace C2MJobCost
Public Class cost
    Public Property status As Integer
    Public Property description As String
    Public Property standardCost As postageCost
    Public Property nonstandardCost As postageCost
    Public Property internationalCost As postageCost
    Public Property productionCost As productionCost
    Public Property handlingFees As Decimal
End Class
End Namespace
