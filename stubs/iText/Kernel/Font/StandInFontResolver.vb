' Stand-in for the iText 7 API, which the package registry does not serve: only the members
' RenriBex calls. The PDF work is handed on to PDFsharp.

Imports PdfSharp.Fonts

Namespace Kernel.Font

    ''' <summary>
    ''' PDFsharp's core build finds no fonts by itself outside Windows. This resolver answers every
    ''' family (the stand-in's fonts are all Helvetica) with DejaVu Sans from
    ''' /usr/share/fonts/truetype/dejavu, or with Arial from the Windows font folder when DejaVu is
    ''' absent. It is installed only when the application has set no font resolver of its own.
    ''' </summary>
    Friend Class StandInFontResolver
        Implements IFontResolver

        Private Shared ReadOnly SyncRoot As New Object
        Private Shared _installed As Boolean

        ''' <summary>
        ''' Face name → candidate files, the first existing one wins.
        ''' </summary>
        Private Shared ReadOnly FaceFiles As New Dictionary(Of String, String()) From {
            {"StandIn-Regular", {"/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", WindowsFont("arial.ttf")}},
            {"StandIn-Bold", {"/usr/share/fonts/truetype/dejavu/DejaVuSans-Bold.ttf", WindowsFont("arialbd.ttf")}},
            {"StandIn-Italic", {"/usr/share/fonts/truetype/dejavu/DejaVuSans-Oblique.ttf", WindowsFont("ariali.ttf")}},
            {"StandIn-BoldItalic", {"/usr/share/fonts/truetype/dejavu/DejaVuSans-BoldOblique.ttf", WindowsFont("arialbi.ttf")}}
        }

        Private Shared Function WindowsFont(fileName As String) As String
            Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), fileName)
        End Function

        ''' <summary>
        ''' Safe to call before every font use: the resolver is set once, and never over one the
        ''' application set itself.
        ''' </summary>
        Friend Shared Sub EnsureInstalled()
            SyncLock SyncRoot
                If _installed Then Return
                If GlobalFontSettings.FontResolver Is Nothing AndAlso GlobalFontSettings.FallbackFontResolver Is Nothing Then
                    GlobalFontSettings.FontResolver = New StandInFontResolver()
                End If
                _installed = True
            End SyncLock
        End Sub

        Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim face As String = "StandIn-" & If(isBold, If(isItalic, "BoldItalic", "Bold"), If(isItalic, "Italic", "Regular"))
            Return New FontResolverInfo(face)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Dim candidates As String() = Nothing
            If FaceFiles.TryGetValue(faceName, candidates) Then
                For Each candidate As String In candidates
                    If System.IO.File.Exists(candidate) Then Return System.IO.File.ReadAllBytes(candidate)
                Next
            End If
            Throw New System.IO.FileNotFoundException("No font file found for " & faceName & ". Install the DejaVu fonts (fonts-dejavu-core) or set a PDFsharp font resolver.")
        End Function
    End Class

End Namespace
