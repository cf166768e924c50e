' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Kernel.Colors

    ''' <summary>
    ''' An RGB colour; instances come from ColorConstants.
    ''' </summary>
    Public Class Color

        Friend Sub New(red As Integer, green As Integer, blue As Integer)
            Me.Red = red
            Me.Green = green
            Me.Blue = blue
        End Sub

        Friend ReadOnly Property Red As Integer
        Friend ReadOnly Property Green As Integer
        Friend ReadOnly Property Blue As Integer
    End Class

End Namespace
