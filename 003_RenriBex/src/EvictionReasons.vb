''' <summary>
''' Holds one eviction reason record and searches for them. GetEvictionReasons builds a filter from
''' the optional IDs and active flag in GetEvictionReasonsParms. It then posts that filter, with a
''' fixed field list, to the /EvictionReasons/Search path through RentManagerAPIHelper.
''' </summary>
Public Class EvictionReasons
  Public Property EvictionReasonID As Integer
  Public Property Name As String
  Public Property Description As String
  Public Property IsActive As Boolean
  Public Property SortOrder As Integer

  Function GetEvictionReasons(ByVal RestURL As String, ByVal APIToken As String, Parms As GetEvictionReasonsParms) As PFDataResponse(Of EvictionReasons)
    Dim evictionreasonidsfilter As String = String.Empty
    ' A null or empty ID list adds no clause, while IDs 3 and 7 give EvictionReasonID,in,(3,7); as
    ' the clause.
    If (Not Parms.EvictionReasonIDs Is Nothing AndAlso Parms.EvictionReasonIDs.Count > 0) Then
      evictionreasonidsfilter = $"EvictionReasonID,in,({String.Join(",", Parms.EvictionReasonIDs.Select(Function(x) x.ToString).ToArray)});"
    End If
    Dim isactivefilter As String = String.Empty
    If Not IsNothing(Parms.IsActive) Then
      isactivefilter = $"IsActive,eq,{Parms.IsActive.ToString()};"
    End If
    ' Each clause ends in a semicolon, so joining them and trimming the last one leaves
    ' IsActive,eq,True on its own, or an empty filter when neither parameter is set.
    Dim filterexpression As String = (evictionreasonidsfilter & isactivefilter).TrimEnd(";"c)
    Dim fields As String = "EvictionReasonID,Name,Description,IsActive,SortOrder,".TrimEnd(","c)
    Dim embeds As String = String.Empty
    Dim apipath As String = "/EvictionReasons/Search"
    Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel() With {.Embeds = embeds, .FilterExpression = filterexpression, .Fields = fields, .PageNumber = -1, .PageSize = -1}
    'return items
    Dim var = New RentManagerAPIHelper
    Return var.PostRentManagerData(Of EvictionReasons)(RestURL, APIToken, apipath, GetOptions)
  End Function
  Public Class GetEvictionReasonsParms
    Public Property EvictionReasonIDs As List(Of Integer)
    Public Property IsActive As System.Nullable(Of Boolean)
  End Class
End Class
