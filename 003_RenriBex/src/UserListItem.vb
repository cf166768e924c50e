''' <summary>
''' Holds a user's ID, username, first and last names, and a separate Name.
''' </summary>
Public Class UserListItem

    Public Property UserID As Integer
    Public Property Username As String
    Public Property Lastname As String
    Public Property Firstname As String

    Public Property Name As String
End Class
