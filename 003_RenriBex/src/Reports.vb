''' <summary>
''' Data describing a report
''' </summary>
Public Class Reports

    Public Enum eReport
        ''' <summary>
        ''' Null is -1 and NotSet is 0, so a ReportID that was never assigned reads as NotSet, not
        ''' Null.
        ''' </summary>
        Null = -1
        NotSet = 0
        Statement85x11 = 284
    End Enum

    Public Property ReportID As eReport

    Public Property ReportCategoryID As Integer

    Public Property Name As String
    Public Property Description As String

End Class
