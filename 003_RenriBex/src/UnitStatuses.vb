''' <summary>
''' Records a unit holding one status type from a start date to an end date.
''' </summary>
Public Class UnitStatuses
    Public Property UnitStatusID As Integer
    Public Property UnitStatusTypeID As Integer
    Public Property UnitID As Integer
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property UnitStatusType As UnitStatusTypes
End Class
