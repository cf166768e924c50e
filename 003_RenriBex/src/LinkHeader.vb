''' <summary>
''' The paging links of a response, read from its Link header (for example
''' &lt;https://host/Tenants?pagenumber=2&gt;; rel="next", &lt;…&gt;; rel="last"), and the total record
''' count from its x-total-results header. NextLink is Nothing on the last page.
''' </summary>
Public Class LinkHeader
    Public Property FirstLink As String
    Public Property PrevLink As String
    Public Property NextLink As String
    Public Property LastLink As String
    Public Property TotalRecords As Integer

    Public Shared Function LinksFromHeader(LinkHeaderText As String, TotalRecords As Integer) As LinkHeader
        Dim links As New LinkHeader With {.TotalRecords = TotalRecords}
        If String.IsNullOrEmpty(LinkHeaderText) Then Return links

        For Each part As String In LinkHeaderText.Split(","c)
            Dim pieces As String() = part.Split(";"c)
            If pieces.Length < 2 Then Continue For
            Dim url As String = pieces(0).Trim().TrimStart("<"c).TrimEnd(">"c)
            For Each attribute As String In pieces.Skip(1)
                Dim nameValue As String() = attribute.Split("="c)
                If nameValue.Length <> 2 OrElse nameValue(0).Trim().ToLower() <> "rel" Then Continue For
                Select Case nameValue(1).Trim().Trim(""""c).ToLower()
                    Case "first" : links.FirstLink = url
                    Case "prev", "previous" : links.PrevLink = url
                    Case "next" : links.NextLink = url
                    Case "last" : links.LastLink = url
                End Select
            Next
        Next
        Return links
    End Function
End Class
