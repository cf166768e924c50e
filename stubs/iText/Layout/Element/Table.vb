' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Layout.Element

    ''' <summary>
    ''' Cells fill the columns left to right, a new row starting after every column count cells.
    ''' Columns wider in total than the space between the margins are narrowed in proportion.
    ''' </summary>
    Public Class Table

        ''' <param name="pointColumnWidths">One width per column, in points.</param>
        Public Sub New(pointColumnWidths As Single())
            If pointColumnWidths Is Nothing OrElse pointColumnWidths.Length = 0 Then Throw New ArgumentException("At least one column width is required.", NameOf(pointColumnWidths))
            If pointColumnWidths.Any(Function(w) w <= 0) Then Throw New ArgumentOutOfRangeException(NameOf(pointColumnWidths), "Column widths must be positive.")
            ColumnWidths = CType(pointColumnWidths.Clone(), Single())
        End Sub

        Friend ReadOnly Property ColumnWidths As Single()
        Friend ReadOnly Property Cells As New List(Of Cell)

        Public Function AddCell(cell As Cell) As Table
            If cell Is Nothing Then Throw New ArgumentNullException(NameOf(cell))
            Cells.Add(cell)
            Return Me
        End Function
    End Class

End Namespace
