''' <summary>
''' Holds a user name, password and location ID as one credential set.
''' </summary>
Public Class RentManagerUserAuthorizationModel
    Public Property UserName As String
    Public Property Password As String
    Public Property LocationID As Integer
End Class
