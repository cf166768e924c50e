Public Class FProcessingResults
    Private Sub DgvProcessingResults_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DgvProcessingResults.RowsAdded
        With DgvProcessingResults.Rows(e.RowIndex)
            ' Anything other than the success constant, including an empty result, is styled as a
            ' failure.
            If .Cells("Result").Value = EllaLinGlobal.PFSettings.Constants.APIResultSuccess Then
                .DefaultCellStyle.BackColor = Color.LightGreen
                ' Otherwise the grid's default highlight hides the result colour on selected rows.
                .DefaultCellStyle.SelectionBackColor = Color.Green
            Else
                .DefaultCellStyle.BackColor = Color.Red
                .DefaultCellStyle.SelectionBackColor = Color.DarkRed
                .DefaultCellStyle.ForeColor = Color.White
            End If
        End With
    End Sub

    ' Under Mono, Rows.Add raises RowsAdded before the values are set and CellValueChanged after
    ' each of them, so the row is styled again from a fresh style once its values are there.
    Private Sub DgvProcessingResults_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DgvProcessingResults.CellValueChanged
        DgvProcessingResults.Rows(e.RowIndex).DefaultCellStyle = New DataGridViewCellStyle
        DgvProcessingResults_RowsAdded(sender, New DataGridViewRowsAddedEventArgs(e.RowIndex, 1))
    End Sub

    Private Sub CbClose_Click(sender As Object, e As EventArgs) Handles CbClose.Click
        Me.Close()
    End Sub
End Class
