' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Kernel.Font

    Public NotInheritable Class PdfFontFactory

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Takes a standard PDF font name such as "Helvetica", "Helvetica-Bold" or
        ''' "Helvetica-BoldOblique": the part before "-" is the family, and "Bold" and
        ''' "Oblique"/"Italic" after it set the style. The glyphs come from the font files that
        ''' StandInFontResolver finds.
        ''' </summary>
        Public Shared Function CreateFont(fontProgram As String) As PdfFont
            If String.IsNullOrWhiteSpace(fontProgram) Then Return PdfFont.DefaultFont
            Dim parts As String() = fontProgram.Split("-"c)
            Dim style As String = If(parts.Length > 1, parts(1), String.Empty)
            Return New PdfFont(parts(0),
                               style.IndexOf("Bold", StringComparison.OrdinalIgnoreCase) >= 0,
                               style.IndexOf("Oblique", StringComparison.OrdinalIgnoreCase) >= 0 OrElse style.IndexOf("Italic", StringComparison.OrdinalIgnoreCase) >= 0)
        End Function
    End Class

End Namespace
