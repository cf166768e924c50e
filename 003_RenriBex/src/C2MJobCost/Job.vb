' Holds one job's identity, status, description and status URL, along with its cost figures. It
' reuses the postageCost and productionCost types that cost also holds.
Namespace C2MJobCost
Public Class job
    Public Property id As Integer
    Public Property status As Integer
    Public Property description As String
    Public Property cost As Decimal
    Public Property statusUrl As String
    Public Property totalTax As Decimal
    Public Property comCost As Decimal
    Public Property standardCost As postageCost
    Public Property nonstandardCost As postageCost
    Public Property internationalCost As postageCost
    Public Property productionCost As productionCost
End Class
End Namespace
