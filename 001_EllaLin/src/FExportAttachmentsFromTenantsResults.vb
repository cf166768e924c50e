''' <summary>
''' Results form whose close button closes the window and whose menu item copies the grid's rows to
''' the clipboard as text, converted by DataGridViewHelper.RowsToString.
''' </summary>
Public Class FExportAttachmentsFromTenantsResults
    Private Sub CbClose_Click(sender As Object, e As EventArgs) Handles CbClose.Click
        Close()
    End Sub

    Private Sub TsmiCopyRowsToClipboard_Click(sender As Object, e As EventArgs) Handles TsmiCopyRowsToClipboard.Click
        Dim DataGridViewHelper As New DataGridViewHelper
        ' The whole grid is turned into a single string first, so the clipboard is set once with
        ' one block of text.
        Dim ClipboardText As String = DataGridViewHelper.RowsToString(DgvResults, True, False, False)
        Clipboard.SetText(ClipboardText)
    End Sub
End Class
