' Describes history types and finds which ones apply to a given entity type. GetHistoryTypes reads
' the history-type enumeration through EnumerationInformation. It then walks each entry's
' EntityTypes object and keeps the entry when one of its keys equals the filter's EntityTypeValue
' as text. The nested enum names four numeric type values.
Imports Newtonsoft.Json.Linq

Public Class HistoryType
    Public Property Value As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property EntityTypes As List(Of EntityType)

    Public Enum HistoryTypes
        Note = 1
        [Call] = 7
        Visit = 8
        Email = 9
    End Enum
    Public Function GetHistoryTypes(ByVal RestURL As String, ByVal APIToken As String, Filter As HistoryType.GetHistoryTypesFilterParms) As List(Of HistoryType)
        Dim EnumInfo As New EnumerationInformation
        Dim OutputData As PFDataResponse = EnumInfo.GetEnumerationInformation(RestURL, APIToken, RentManagerAPIHelper.RentManagerEnumerations.eHistoryType)
        Dim HistoryTypes As New List(Of HistoryType)
        If OutputData.ReturnCode = 0 And Not String.IsNullOrEmpty(OutputData.ReturnDataAsJSON) Then
            Dim ResponseJSON As JArray = JArray.Parse(OutputData.ReturnDataAsJSON)
            Dim jobj As JObject
            For Each jobj In ResponseJSON
                ' Entries whose EntityTypes has no values are skipped, so they never match any
                ' filter.
                If jobj("EntityTypes").HasValues Then
                    Dim EntityTypes As JObject = jobj("EntityTypes")
                    For Each EntityType As KeyValuePair(Of String, JToken) In EntityTypes
                        ' Keys are compared as strings, so a filter value of 3 matches the key
                        ' "3". Exit For stops after the first match, so each type is added at most
                        ' once.
                        If EntityType.Key = CInt(Filter.EntityTypeValue).ToString Then
                            HistoryTypes.Add(New HistoryType With {.Value = jobj("Value"), .Name = jobj("Name"), .Description = jobj("Description")})
                            Exit For
                        End If
                    Next

                End If
            Next
        End If
        Return HistoryTypes
    End Function
    Public Class GetHistoryTypesFilterParms
        Public Property EntityTypeValue As Integer
    End Class
End Class
