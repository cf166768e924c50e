' Holds a string key and value with no logic of its own; both stay Nothing until set, for example
' by a deserializer.
Imports Newtonsoft.Json

Public Class KeyValuePairModel
    Private _Key As String
    Private _Value As String

    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property
End Class
