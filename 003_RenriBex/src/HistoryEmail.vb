''' <summary>
''' Email subclass of History: the constructor sets HistoryType to "Email" through the overridden
''' property, and RMAPIEndPointName always reports the fixed endpoint name "HistoryEmails".
''' </summary>
Public Class HistoryEmail
    Inherits History
    Private _RMAPIEndPointName As String = "HistoryEmails"
    Private _HistoryType As String

    Public Sub New()
        HistoryType = "Email"
    End Sub

    Public Overrides ReadOnly Property RMAPIEndPointName As String
        Get
            Return _RMAPIEndPointName
        End Get
    End Property
    Public Overrides Property HistoryType As String
        Get
            Return _HistoryType
        End Get
        Set(value As String)
            _HistoryType = value
        End Set
    End Property

End Class
