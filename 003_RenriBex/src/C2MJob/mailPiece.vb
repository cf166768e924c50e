' Holds one mail piece's tracking record as plain strings: bar code, address, status, timestamp
' and status location. tracking.vb copies these five properties into the matching columns of the
' DataTable it returns.
Namespace C2MJob
''' <summary>
''' Every value, timestamp included, is kept as text exactly as set, with no parsing or checking.
''' </summary>
Public Class mailPiece

    Private _barCode As String
    Public Property barCode As String
        Get
            Return _barCode
        End Get
        Set(value As String)
            _barCode = value
        End Set
    End Property

    Private _address As String
    Public Property address As String
        Get
            Return _address
        End Get
        Set(value As String)
            _address = value
        End Set
    End Property

    Private _status As String
    Public Property status As String
        Get
            Return _status
        End Get
        Set(value As String)
            _status = value
        End Set
    End Property

    Private _dateTime As String
    Public Property dateTime As String
        Get
            Return _dateTime
        End Get
        Set(value As String)
            _dateTime = value
        End Set
    End Property

    Private _statusLocation As String
    Public Property statusLocation As String
        Get
            Return _statusLocation
        End Get
        Set(value As String)
            _statusLocation = value
        End Set
    End Property
End Class
End Namespace
