''' <summary>
''' Holds an integer value with its name and description text.
''' </summary>
Public Class EntityType
    Public Property Value As Integer
    Public Property Name As String
    Public Property Description As String
End Class
