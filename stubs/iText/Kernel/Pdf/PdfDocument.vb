' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Imports PdfSharp.Pdf.IO

Namespace Kernel.Pdf

    ''' <summary>
    ''' A PDF being read (made from a PdfReader) or written (made from a PdfWriter). Either way it
    ''' wraps a PDFsharp document.
    ''' </summary>
    Public Class PdfDocument

        Private ReadOnly _writer As PdfWriter

        ''' <summary>
        ''' Opens the reader's PDF for reading; page count and pages come from it.
        ''' </summary>
        Public Sub New(reader As PdfReader)
            If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))
            Inner = PdfSharp.Pdf.IO.PdfReader.Open(reader.Stream, PdfDocumentOpenMode.Import)
        End Sub

        ''' <summary>
        ''' Starts an empty PDF that is saved to the writer's file when the Layout.Document built
        ''' on it is closed.
        ''' </summary>
        Public Sub New(writer As PdfWriter)
            If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))
            _writer = writer
            Inner = New PdfSharp.Pdf.PdfDocument()
        End Sub

        Friend ReadOnly Property Inner As PdfSharp.Pdf.PdfDocument

        Public Function GetNumberOfPages() As Integer
            Return Inner.PageCount
        End Function

        ''' <summary>
        ''' Appends a blank page (PDFsharp's default size, A4) at the end.
        ''' </summary>
        Public Sub AddNewPage()
            If _writer Is Nothing Then Throw New InvalidOperationException("Pages can only be added to a document made from a PdfWriter.")
            Inner.AddPage()
        End Sub

        ''' <summary>
        ''' Saves to the writer's file (a document with no page gets one blank page, since an
        ''' empty PDF cannot be saved) and releases the PDFsharp document.
        ''' </summary>
        Friend Sub Close()
            If _writer IsNot Nothing Then
                If Inner.PageCount = 0 Then Inner.AddPage()
                Inner.Save(_writer.FileName)
            End If
            Inner.Dispose()
        End Sub
    End Class

End Namespace
