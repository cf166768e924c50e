''' <summary>
''' One picture of an inspection area item, as read from the InspectionAreaItemAttachments of an
''' item with the Attachment embed.
''' </summary>
Public Class InspectionAreaItemAttachment
    Public Property Attachment As Attachment
End Class
