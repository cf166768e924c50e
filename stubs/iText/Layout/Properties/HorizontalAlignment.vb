' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Layout.Properties

    ''' <summary>
    ''' Where a block narrower than the page sits between the margins.
    ''' </summary>
    Public Enum HorizontalAlignment
        LEFT
    End Enum

End Namespace
