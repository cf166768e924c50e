' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Imports PdfSharp.Drawing
Imports iText.Kernel.Font
Imports iText.Kernel.Pdf
Imports iText.Layout.Element
Imports iText.Layout.Properties

Namespace Layout

    ''' <summary>
    ''' Lays blocks out top to bottom, in the order they are added, between 36-point margins on
    ''' the document's pages. A block that does not fit below the previous one goes to the next
    ''' page (added when needed): paragraphs may split between lines, tables between rows, and
    ''' images move whole. Each block is drawn as soon as it is added; Close writes the file.
    ''' </summary>
    Public Class Document

        Private Const Margin As Double = 36
        ''' <summary>
        ''' Space left below every paragraph, table and image.
        ''' </summary>
        Private Const BlockSpacing As Double = 4
        Private Const CellPadding As Double = 2
        Private Const CellBorderWidth As Double = 0.5

        Private ReadOnly _pdfDocument As PdfDocument
        Private ReadOnly _fonts As New Dictionary(Of String, XFont)
        ''' <summary>
        ''' Pictures stay open until the file is saved.
        ''' </summary>
        Private ReadOnly _images As New List(Of XImage)
        Private _pageIndex As Integer = -1
        Private _gfx As XGraphics
        Private _pageWidth As Double
        Private _pageHeight As Double
        ''' <summary>
        ''' Top of the free space on the current page, in points from the page top.
        ''' </summary>
        Private _y As Double
        Private _closed As Boolean

        Public Sub New(pdfDoc As PdfDocument)
            If pdfDoc Is Nothing Then Throw New ArgumentNullException(NameOf(pdfDoc))
            StandInFontResolver.EnsureInstalled()
            _pdfDocument = pdfDoc
        End Sub

        Public Sub Add(element As Paragraph)
            If element Is Nothing Then Throw New ArgumentNullException(NameOf(element))
            EnsurePage()
            Dim layout As ParagraphLayout = LayoutParagraph(element, ContentWidth)
            Dim lineTop As Double = _y
            Dim lastBottom As Double = _y
            For Each line As String In layout.Lines
                If lineTop + layout.LineHeight > ContentBottom AndAlso lineTop > Margin Then
                    NextPage()
                    lineTop = _y
                End If
                DrawLine(line, layout, Margin, lineTop, ContentWidth)
                lastBottom = lineTop + layout.LineHeight
                lineTop += layout.Leading
            Next
            _y = lastBottom + BlockSpacing
        End Sub

        Public Sub Add(element As Table)
            If element Is Nothing Then Throw New ArgumentNullException(NameOf(element))
            EnsurePage()
            Dim widths As Double() = element.ColumnWidths.Select(Function(w) CDbl(w)).ToArray()
            Dim total As Double = widths.Sum()
            If total > ContentWidth Then widths = widths.Select(Function(w) w * ContentWidth / total).ToArray()
            Dim columnCount As Integer = widths.Length
            Dim pen As New XPen(XColors.Black, CellBorderWidth)
            For rowStart As Integer = 0 To element.Cells.Count - 1 Step columnCount
                Dim rowCells As List(Of Cell) = element.Cells.Skip(rowStart).Take(columnCount).ToList()
                Dim cellLayouts As New List(Of List(Of ParagraphLayout))
                Dim rowHeight As Double = 0
                For column As Integer = 0 To rowCells.Count - 1
                    Dim innerWidth As Double = Math.Max(widths(column) - 2 * CellPadding, 1)
                    Dim layouts As List(Of ParagraphLayout) = rowCells(column).Paragraphs.Select(Function(p) LayoutParagraph(p, innerWidth)).ToList()
                    cellLayouts.Add(layouts)
                    rowHeight = Math.Max(rowHeight, layouts.Sum(Function(l) l.Height) + 2 * CellPadding)
                Next
                If _y + rowHeight > ContentBottom AndAlso _y > Margin Then NextPage()
                Dim x As Double = Margin
                For column As Integer = 0 To rowCells.Count - 1
                    _gfx.DrawRectangle(pen, x, _y, widths(column), rowHeight)
                    Dim top As Double = _y + CellPadding
                    For Each layout As ParagraphLayout In cellLayouts(column)
                        Dim lineTop As Double = top
                        For Each line As String In layout.Lines
                            DrawLine(line, layout, x + CellPadding, lineTop, widths(column) - 2 * CellPadding)
                            lineTop += layout.Leading
                        Next
                        top += layout.Height
                    Next
                    x += widths(column)
                Next
                _y += rowHeight
            Next
            _y += BlockSpacing
        End Sub

        Public Sub Add(element As Image)
            If element Is Nothing Then Throw New ArgumentNullException(NameOf(element))
            EnsurePage()
            Dim picture As XImage = XImage.FromStream(New System.IO.MemoryStream(element.Data.Bytes, False))
            _images.Add(picture)
            Dim width As Double = If(element.Width.HasValue, CDbl(element.Width.Value), picture.PointWidth)
            If width > ContentWidth Then width = ContentWidth
            Dim height As Double = width * picture.PixelHeight / Math.Max(picture.PixelWidth, 1)
            If _y + height > ContentBottom AndAlso _y > Margin Then NextPage()
            Dim x As Double = Margin
            If element.BackgroundColor IsNot Nothing Then
                Dim fill As XColor = XColor.FromArgb(element.BackgroundColor.Red, element.BackgroundColor.Green, element.BackgroundColor.Blue)
                _gfx.DrawRectangle(New XSolidBrush(fill), x, _y, width, height)
            End If
            _gfx.DrawImage(picture, x, _y, width, height)
            _y += height + BlockSpacing
        End Sub

        ''' <summary>
        ''' Writes the PDF file of the underlying PdfDocument. Calling it again does nothing.
        ''' </summary>
        Public Sub Close()
            If _closed Then Return
            _closed = True
            If _gfx IsNot Nothing Then
                _gfx.Dispose()
                _gfx = Nothing
            End If
            Try
                _pdfDocument.Close()
            Finally
                For Each picture As XImage In _images
                    picture.Dispose()
                Next
                _images.Clear()
            End Try
        End Sub

        Private ReadOnly Property ContentWidth As Double
            Get
                Return _pageWidth - 2 * Margin
            End Get
        End Property

        Private ReadOnly Property ContentBottom As Double
            Get
                Return _pageHeight - Margin
            End Get
        End Property

        ''' <summary>
        ''' Layout starts on the document's first page, which is added if there is none yet.
        ''' </summary>
        Private Sub EnsurePage()
            If _closed Then Throw New InvalidOperationException("The document is closed.")
            If _gfx Is Nothing Then NextPage()
        End Sub

        Private Sub NextPage()
            If _gfx IsNot Nothing Then _gfx.Dispose()
            _pageIndex += 1
            If _pageIndex >= _pdfDocument.GetNumberOfPages() Then _pdfDocument.AddNewPage()
            Dim page As PdfSharp.Pdf.PdfPage = _pdfDocument.Inner.Pages(_pageIndex)
            _pageWidth = page.Width.Point
            _pageHeight = page.Height.Point
            _gfx = XGraphics.FromPdfPage(page)
            _y = Margin
        End Sub

        Private Sub DrawLine(line As String, layout As ParagraphLayout, left As Double, top As Double, width As Double)
            If line.Length = 0 Then Return
            Dim x As Double = left
            If layout.Alignment = TextAlignment.CENTER Then
                x = left + (width - _gfx.MeasureString(line, layout.Font).Width) / 2
            End If
            _gfx.DrawString(line, layout.Font, XBrushes.Black, x, top, XStringFormats.TopLeft)
        End Sub

        Private Function GetXFont(font As PdfFont, size As Single) As XFont
            Dim key As String = font.FamilyName & "|" & font.IsBold.ToString() & "|" & font.IsItalic.ToString() & "|" & size.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim result As XFont = Nothing
            If Not _fonts.TryGetValue(key, result) Then
                Dim style As XFontStyleEx = XFontStyleEx.Regular
                If font.IsBold Then style = style Or XFontStyleEx.Bold
                If font.IsItalic Then style = style Or XFontStyleEx.Italic
                result = New XFont(font.FamilyName, size, style)
                _fonts.Add(key, result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Breaks the text into lines that fit width: at line breaks first, then at spaces, and
        ''' inside a word only when the word alone is too wide.
        ''' </summary>
        Private Function LayoutParagraph(element As Paragraph, width As Double) As ParagraphLayout
            Dim font As XFont = GetXFont(element.Font, element.FontSize)
            Dim layout As New ParagraphLayout With {
                .Font = font,
                .Alignment = element.Alignment,
                .LineHeight = font.GetHeight()
            }
            layout.Leading = If(element.FixedLeading.HasValue, CDbl(element.FixedLeading.Value), layout.LineHeight)
            For Each rawLine As String In element.Text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
                Dim current As String = String.Empty
                For Each word As String In rawLine.Split(" "c)
                    Dim candidate As String = If(current.Length = 0, word, current & " " & word)
                    If current.Length = 0 OrElse Fits(candidate, font, width) Then
                        current = candidate
                    Else
                        layout.Lines.Add(current)
                        current = word
                    End If
                    ' A single word wider than the line is cut into pieces that fit.
                    While current.Length > 1 AndAlso Not Fits(current, font, width)
                        Dim cut As Integer = current.Length - 1
                        While cut > 1 AndAlso Not Fits(current.Substring(0, cut), font, width)
                            cut -= 1
                        End While
                        layout.Lines.Add(current.Substring(0, cut))
                        current = current.Substring(cut)
                    End While
                Next
                layout.Lines.Add(current)
            Next
            Return layout
        End Function

        Private Function Fits(text As String, font As XFont, width As Double) As Boolean
            Return _gfx.MeasureString(text, font).Width <= width
        End Function

        ''' <summary>
        ''' A paragraph broken into lines for one width. Line i is drawn Leading * i below the
        ''' first; the block is LineHeight tall for its first line plus Leading for each further
        ''' line.
        ''' </summary>
        Private Class ParagraphLayout
            Public Property Font As XFont
            Public Property Alignment As TextAlignment
            Public Property LineHeight As Double
            Public Property Leading As Double
            Public ReadOnly Property Lines As New List(Of String)

            Public ReadOnly Property Height As Double
                Get
                    Return LineHeight + Math.Max(Lines.Count - 1, 0) * Leading + BlockSpacing
                End Get
            End Property
        End Class
    End Class

End Namespace
