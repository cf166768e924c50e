''' <summary>
''' Defines a kind of unit status with its availability and vacancy flags.
''' </summary>
Public Class UnitStatusTypes
    Public Property UnitStatusTypeID As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property IsAvailable As Boolean
    Public Property IsVacant As Boolean
End Class
