''' <summary>
''' Plain data record with four auto-implemented properties; unset integer IDs read as zero and
''' Description as Nothing.
''' </summary>
Public Class ServiceIssueCheckListItem

    Public Property CheckListItemID As Int32
    Public Property Description As String
    Public Property EntityKeyID As Int32
    Public Property AssignedToUserID As Int32

End Class
