' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace IO.Image

    ''' <summary>
    ''' The encoded bytes of a JPEG, PNG or BMP image; instances come from ImageDataFactory.
    ''' </summary>
    Public Class ImageData

        Friend Sub New(bytes As Byte())
            Me.Bytes = bytes
        End Sub

        Friend ReadOnly Property Bytes As Byte()
    End Class

End Namespace
