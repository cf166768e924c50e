''' <summary>
''' Two numbered query kinds: execute SQL (0) or get a data table (1).
''' </summary>
Public Enum QueryType
    ExecuteSql = 0
    GetDataTable = 1
End Enum
