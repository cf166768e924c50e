''' <summary>
''' Ties one file, by FileID and its File record, to an entity named by EntityType and EntityKeyID.
''' </summary>
Public Class FileAttachment
    Public Property FileAttachmentID As Integer
    Public Property FileID As Integer
    Public Property Description As String
    Public Property EntityType As String
    Public Property EntityKeyID As Integer
    Public Property File As File
End Class
