' Parses a JSON array, converts the value at the Token path of each element to Integer, and
' returns the values with repeats removed.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class JsonHelper
    Public Function GetDistinctIDs(ByVal Json As String, ByVal Token As String,
                                   ByVal t As Type) As List(Of Integer)

        Return JArray.Parse(Json) _
        .Select(Function(tn) Convert.ToInt32(tn.SelectToken(Token))) _
        .Distinct.ToList

    End Function


End Class
