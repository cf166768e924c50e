' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Layout.Element

    ''' <summary>
    ''' One table cell: its paragraphs are stacked top to bottom inside a thin black border.
    ''' </summary>
    Public Class Cell

        Friend ReadOnly Property Paragraphs As New List(Of Paragraph)

        Public Function Add(element As Paragraph) As Cell
            If element Is Nothing Then Throw New ArgumentNullException(NameOf(element))
            Paragraphs.Add(element)
            Return Me
        End Function
    End Class

End Namespace
