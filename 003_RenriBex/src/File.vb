''' <summary>
''' Holds one stored file's record: its identity, name, description, location, extension, token,
''' download address, creation time and tag text.
''' </summary>
Public Class File
    Public Property FileID As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property IsDepotUsed As Boolean
    Public Property Path As String
    Public Property Extension As String
    Public Property Token As String
    Public Property DownloadURL As String
    Public Property CreateDate As DateTime
    Public Property MetaTag As String
End Class
