' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Kernel.Font

    ''' <summary>
    ''' A font family and style; the size is set on the paragraph. Instances come from
    ''' PdfFontFactory.
    ''' </summary>
    Public Class PdfFont

        Friend Sub New(familyName As String, isBold As Boolean, isItalic As Boolean)
            Me.FamilyName = familyName
            Me.IsBold = isBold
            Me.IsItalic = isItalic
        End Sub

        Friend ReadOnly Property FamilyName As String
        Friend ReadOnly Property IsBold As Boolean
        Friend ReadOnly Property IsItalic As Boolean

        ''' <summary>
        ''' Helvetica, the font a paragraph uses when none is set.
        ''' </summary>
        Friend Shared ReadOnly Property DefaultFont As New PdfFont("Helvetica", False, False)
    End Class

End Namespace
