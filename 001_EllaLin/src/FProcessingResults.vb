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

    Private Sub CbClose_Click(sender As Object, e As EventArgs) Handles CbClose.Click
        Me.Close()
    End Sub
End Class
