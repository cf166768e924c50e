''' <summary>
''' Holds the metadata of one stored file, from its name, path and extension to a token and download
''' URL, with no behaviour of its own.
''' </summary>
Public Class Attachment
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
