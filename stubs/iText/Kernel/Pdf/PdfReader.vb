' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Namespace Kernel.Pdf

    ''' <summary>
    ''' Source of an existing PDF. The stream is read when a PdfDocument is made from this
    ''' reader, and Dispose closes it.
    ''' </summary>
    Public Class PdfReader
        Implements IDisposable

        Private _stream As System.IO.Stream

        Public Sub New(stream As System.IO.Stream)
            If stream Is Nothing Then Throw New ArgumentNullException(NameOf(stream))
            _stream = stream
        End Sub

        Friend ReadOnly Property Stream As System.IO.Stream
            Get
                If _stream Is Nothing Then Throw New ObjectDisposedException(NameOf(PdfReader))
                Return _stream
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If _stream IsNot Nothing Then
                _stream.Dispose()
                _stream = Nothing
            End If
        End Sub
    End Class

End Namespace
