' Stand-in for Microsoft Word's interop types (Word is not to be had here): only the members that
' FExportAttachmentsFromTenants calls. Saving as PDF hands the work on to LibreOffice
' ("soffice --headless --convert-to pdf"), which must be installed for it.

Public Enum WdSaveFormat
    wdFormatDocument = 0
    wdFormatPDF = 17
End Enum

Public Class Application
    Public ReadOnly Property Documents As New Documents

    Public Sub Quit()
    End Sub
End Class

Public Class Documents
    Public Function Open(FileName As String, Optional ConfirmConversions As Boolean = False, Optional [ReadOnly] As Boolean = False) As Document
        If Not IO.File.Exists(FileName) Then Throw New IO.FileNotFoundException("The document could not be opened.", FileName)
        Return New Document(FileName)
    End Function
End Class

Public Class Document
    Private ReadOnly _fullName As String

    Friend Sub New(FullName As String)
        _fullName = FullName
    End Sub

    ''' <summary>
    ''' Writes the document as FileName in the given format; only wdFormatPDF is supported.
    ''' </summary>
    Public Sub SaveAs2(FileName As String, FileFormat As WdSaveFormat)
        If FileFormat <> WdSaveFormat.wdFormatPDF Then Throw New NotSupportedException("Only wdFormatPDF can be saved.")

        Dim workFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(workFolder)
        Try
            Dim startInfo As New ProcessStartInfo("soffice", $"--headless --convert-to pdf --outdir ""{workFolder}"" ""{_fullName}""") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
            Using conversion As Process = Process.Start(startInfo)
                conversion.StandardOutput.ReadToEnd()
                conversion.StandardError.ReadToEnd()
                conversion.WaitForExit()
            End Using
            Dim converted As String = IO.Path.Combine(workFolder, IO.Path.GetFileNameWithoutExtension(_fullName) & ".pdf")
            If Not IO.File.Exists(converted) Then Throw New IO.IOException("The document could not be saved as PDF.")
            If IO.File.Exists(FileName) Then IO.File.Delete(FileName)
            IO.File.Move(converted, FileName)
        Finally
            IO.Directory.Delete(workFolder, True)
        End Try
    End Sub

    Public Sub Close()
    End Sub
End Class
