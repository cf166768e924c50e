' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Layout.Properties

    ''' <summary>
    ''' Alignment of each line of a paragraph. LEFT is what a paragraph has when none is set.
    ''' </summary>
    Public Enum TextAlignment
        LEFT
        CENTER
    End Enum

End Namespace
