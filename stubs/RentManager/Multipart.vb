' Stand-in for the Rent Manager REST service, written from the program's callers.
' Multipart: splits a multipart/form-data body into its parts (HttpListener has no parser).
Imports System.Text
Imports System.Text.RegularExpressions

Public Class FormPart
    Public Name As String
    ''' <summary>Nothing for a plain field; the file name for a file part.</summary>
    Public FileName As String
    Public Data As Byte()

    ReadOnly Property Text As String
        Get
            Return Encoding.UTF8.GetString(Data)
        End Get
    End Property
End Class

Public Module Multipart
    ''' <summary>The parts of a multipart/form-data body, or Nothing when the content type is not multipart.</summary>
    Public Function Parse(contentType As String, body As Byte()) As List(Of FormPart)
        Dim m = Regex.Match(If(contentType, ""), "^multipart/form-data;.*boundary=""?([^"";]+)""?", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        ' Latin-1 maps each byte to one character, so the file bytes survive the string work.
        Dim latin = Encoding.GetEncoding(28591)
        Dim pieces = latin.GetString(body).Split({"--" & m.Groups(1).Value}, StringSplitOptions.None)
        Dim parts As New List(Of FormPart)
        For i = 1 To pieces.Length - 1
            Dim piece = pieces(i)
            If piece.StartsWith("--") Then Exit For
            If piece.StartsWith(vbCrLf) Then piece = piece.Substring(2)
            Dim split = piece.IndexOf(vbCrLf & vbCrLf, StringComparison.Ordinal)
            If split < 0 Then Continue For
            Dim headers = Encoding.UTF8.GetString(latin.GetBytes(piece.Substring(0, split)))
            Dim content = piece.Substring(split + 4)
            If content.EndsWith(vbCrLf) Then content = content.Substring(0, content.Length - 2)
            Dim name = Regex.Match(headers, "(?<!file)name=""([^""]*)""", RegexOptions.IgnoreCase)
            Dim file = Regex.Match(headers, "filename=""([^""]*)""", RegexOptions.IgnoreCase)
            parts.Add(New FormPart With {.Name = If(name.Success, name.Groups(1).Value, ""),
                                         .FileName = If(file.Success, file.Groups(1).Value, Nothing),
                                         .Data = latin.GetBytes(content)})
        Next
        Return parts
    End Function
End Module
