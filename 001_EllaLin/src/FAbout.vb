''' <summary>
''' Shows the program's title, version and description.
''' </summary>
Public Class FAbout

    Private Sub FAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "About " & My.Application.Info.Title
        LblTitle.Text = My.Application.Info.Title
        LblVersion.Text = $"Version: {My.Application.Info.Version.ToString}"
        LblDescription.Text = My.Application.Info.Description
    End Sub

End Class
