Imports Newtonsoft.Json.Linq

''' <summary>
''' Turns lists and JSON into DataTables for grids and combo boxes.
''' </summary>
Public Class DataStructureHelper

    ''' <summary>
    ''' One column per public property of T, typed as the property (a Nullable as its underlying
    ''' type), and one row per item; Nothing becomes DBNull.
    ''' </summary>
    Public Function ListToDataTable(Of T)(List As IList(Of T)) As DataTable
        Dim dt As New DataTable(GetType(T).Name)
        Dim props = GetType(T).GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).
            Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0).ToList()
        For Each p In props
            dt.Columns.Add(p.Name, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType))
        Next
        For Each item As T In List
            dt.Rows.Add(props.Select(Function(p) If(p.GetValue(item), DBNull.Value)).ToArray())
        Next
        Return dt
    End Function

    ''' <summary>
    ''' The sum of the column's values; DBNull counts as nothing.
    ''' </summary>
    Public Function GetColumnSum(Table As DataTable, ColumnName As String) As Decimal
        Return Table.AsEnumerable().Where(Function(r) Not IsDBNull(r(ColumnName))).Sum(Function(r) Convert.ToDecimal(r(ColumnName)))
    End Function

    ''' <summary>
    ''' One column per property name found in the JSON objects and one row per object; a nested
    ''' object or array is kept as its JSON text. Rows go into Table when one is given, whose
    ''' columns take the values as their own types.
    ''' </summary>
    Public Function LINQResultToDataTable(Query As IEnumerable(Of JToken), Optional Table As DataTable = Nothing) As DataTable
        Dim dt As DataTable = If(Table, New DataTable)
        For Each jo As JObject In Query.OfType(Of JObject)()
            Dim row As DataRow = dt.NewRow
            For Each jp As JProperty In jo.Properties()
                If Not dt.Columns.Contains(jp.Name) Then dt.Columns.Add(jp.Name, GetType(Object))
                Dim jv As JValue = TryCast(jp.Value, JValue)
                row(jp.Name) = If(jv IsNot Nothing, If(jv.Value, DBNull.Value), jp.Value.ToString())
            Next
            dt.Rows.Add(row)
        Next
        Return dt
    End Function

End Class
