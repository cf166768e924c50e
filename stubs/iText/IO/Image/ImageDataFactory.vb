' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace IO.Image

    Public NotInheritable Class ImageDataFactory

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The bytes are copied, so the caller may reuse its buffer. They are decoded when the
        ''' image is added to a document.
        ''' </summary>
        Public Shared Function Create(bytes As Byte()) As ImageData
            If bytes Is Nothing OrElse bytes.Length = 0 Then Throw New ArgumentException("Image bytes are required.", NameOf(bytes))
            Return New ImageData(CType(bytes.Clone(), Byte()))
        End Function
    End Class

End Namespace
