''' <summary>
''' Plain data holder pairing a history ID and file ID with the File object.
''' </summary>
Public Class HistoryAttachment
    Public Property HistoryAttachmentID As Integer
    Public Property HistoryID As Integer
    Public Property FileID As Integer

    Public Property File As File

End Class
