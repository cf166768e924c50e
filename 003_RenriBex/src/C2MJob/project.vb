' Groups a named project with its list of job objects; the list is handed out by reference and
' stays Nothing until something assigns it.
Namespace C2MJob

Public Class project

    Private _name As String
    Public Property name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Private _jobs As List(Of job)
    Public Property jobs As List(Of job)
        Get
            Return _jobs
        End Get
        Set(value As List(Of job))
            _jobs = value
        End Set
    End Property
End Class

End Namespace
