' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Imports iText.Kernel.Font
Imports iText.Layout.Properties

Namespace Layout.Element

    ''' <summary>
    ''' A block of text. Line breaks in the text start new lines (a trailing one adds a blank
    ''' line), and long lines wrap at spaces. Without settings it is Helvetica 12, left aligned.
    ''' </summary>
    Public Class Paragraph

        Public Sub New(text As String)
            Me.Text = If(text, String.Empty)
        End Sub

        Friend ReadOnly Property Text As String
        Friend Property FontSize As Single = 12
        Friend Property Alignment As TextAlignment = TextAlignment.LEFT
        Friend Property Font As PdfFont = PdfFont.DefaultFont
        ''' <summary>
        ''' Distance from one line's top to the next line's top; Nothing uses the font's line
        ''' height.
        ''' </summary>
        Friend Property FixedLeading As Single?

        Public Function SetFontSize(fontSize As Single) As Paragraph
            If fontSize <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(fontSize))
            Me.FontSize = fontSize
            Return Me
        End Function

        Public Function SetTextAlignment(alignment As TextAlignment) As Paragraph
            Me.Alignment = alignment
            Return Me
        End Function

        Public Function SetFont(font As PdfFont) As Paragraph
            Me.Font = If(font, PdfFont.DefaultFont)
            Return Me
        End Function

        ''' <summary>
        ''' Sets the distance between the tops of consecutive lines. The first line always takes
        ''' its full height, so a leading of 0 still leaves room for a one-line paragraph.
        ''' </summary>
        Public Function SetFixedLeading(leading As Single) As Paragraph
            If leading < 0 Then Throw New ArgumentOutOfRangeException(NameOf(leading))
            FixedLeading = leading
            Return Me
        End Function
    End Class

End Namespace
