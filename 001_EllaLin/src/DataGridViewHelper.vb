''' <summary>
''' Grid helpers shared by the tool forms.
''' </summary>
Public Class DataGridViewHelper

    ''' <summary>
    ''' The grid's rows as text for the clipboard: one line per row (the header line first when
    ''' IncludeHeaders), cells as displayed, separated by tabs, in the grid's column order. Hidden
    ''' columns are left out unless IncludeHiddenColumns; SelectedRowsOnly takes just the selected
    ''' rows, in the grid's order.
    ''' </summary>
    Public Function RowsToString(Grid As DataGridView, IncludeHeaders As Boolean, IncludeHiddenColumns As Boolean, SelectedRowsOnly As Boolean) As String
        Dim columns = Grid.Columns.Cast(Of DataGridViewColumn)().
            Where(Function(c) IncludeHiddenColumns OrElse c.Visible).
            OrderBy(Function(c) c.DisplayIndex).ToList()
        Dim lines As New List(Of String)

        If IncludeHeaders Then lines.Add(String.Join(vbTab, columns.Select(Function(c) c.HeaderText)))

        For Each row As DataGridViewRow In Grid.Rows.Cast(Of DataGridViewRow)().OrderBy(Function(r) r.Index)
            If row.IsNewRow OrElse (SelectedRowsOnly AndAlso Not row.Selected) Then Continue For
            lines.Add(String.Join(vbTab, columns.Select(Function(c) Convert.ToString(row.Cells(c.Index).FormattedValue))))
        Next

        Return String.Join(vbCrLf, lines)
    End Function

    Public Sub SetGridSortMode(Grid As DataGridView, SortMode As DataGridViewColumnSortMode)
        For Each column As DataGridViewColumn In Grid.Columns
            column.SortMode = SortMode
        Next
    End Sub

End Class
