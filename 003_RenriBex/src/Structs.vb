''' <summary>
''' Values shared by several classes: the parent types a user-defined field can belong to.
''' </summary>
Public Class Structs
    Public Const SearchType_Asset As String = "Asset"
    Public Const SearchType_Unit As String = "Unit"
End Class
