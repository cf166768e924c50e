' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Kernel.Colors

    Public NotInheritable Class ColorConstants

        Private Sub New()
        End Sub

        Public Shared ReadOnly BLACK As New Color(0, 0, 0)
        Public Shared ReadOnly WHITE As New Color(255, 255, 255)
    End Class

End Namespace
