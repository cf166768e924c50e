' Wraps text in a paragraph inside a new cell, appends that cell to the given table, and returns
' the cell so callers can style it.
Imports iText.Layout.Element

Public Class ITextHelper
    Public Function AddCellToTable(ByRef Table As iText.Layout.Element.Table,
                                   ByVal CellText As String,
                                   Optional ByVal FontSize As Single = -1) As iText.Layout.Element.Cell

        Dim newCell As New Cell
        Dim par As New Paragraph(CellText)
        ' A FontSize of -1, the default, leaves the paragraph at the document's default size.
        If FontSize <> -1 Then
            par.SetFontSize(FontSize)
        End If
        newCell.Add(par)
        Table.AddCell(newCell)
        Return newCell
    End Function
End Class
