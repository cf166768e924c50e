' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Kernel.Pdf

    ''' <summary>
    ''' Target file of a new PDF. Nothing is written until the Layout.Document built on it is
    ''' closed.
    ''' </summary>
    Public Class PdfWriter

        Public Sub New(filename As String)
            If String.IsNullOrEmpty(filename) Then Throw New ArgumentException("A file name is required.", NameOf(filename))
            Me.FileName = filename
        End Sub

        Friend ReadOnly Property FileName As String
    End Class

End Namespace
