' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Imports iText.IO.Image
Imports iText.Kernel.Colors
Imports iText.Layout.Properties

Namespace Layout.Element

    ''' <summary>
    ''' A picture placed at the left margin. Without SetWidth it keeps its own size (narrowed to
    ''' the page when wider); the height always follows the picture's proportions.
    ''' </summary>
    Public Class Image

        Public Sub New(img As ImageData)
            If img Is Nothing Then Throw New ArgumentNullException(NameOf(img))
            Data = img
        End Sub

        Friend ReadOnly Property Data As ImageData
        Friend Property BackgroundColor As Color
        ''' <summary>
        ''' Width in points; Nothing keeps the picture's own width.
        ''' </summary>
        Friend Property Width As Single?
        Friend Property Alignment As HorizontalAlignment = HorizontalAlignment.LEFT

        ''' <summary>
        ''' The colour fills the picture's box first, so it shows through transparent parts.
        ''' </summary>
        Public Function SetBackgroundColor(backgroundColor As Color) As Image
            Me.BackgroundColor = backgroundColor
            Return Me
        End Function

        Public Function SetWidth(width As Single) As Image
            If width <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(width))
            Me.Width = width
            Return Me
        End Function

        Public Function SetHorizontalAlignment(horizontalAlignment As HorizontalAlignment) As Image
            Alignment = horizontalAlignment
            Return Me
        End Function
    End Class

End Namespace
