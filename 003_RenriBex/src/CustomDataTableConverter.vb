Public Class CustomDataTableConverter
    Inherits Newtonsoft.Json.JsonConverter

    Public Overrides Function CanConvert(ByVal objectType As Type) As Boolean
        Return objectType Is GetType(DataTable)
    End Function

    Public Overrides Sub WriteJson(ByVal writer As Newtonsoft.Json.JsonWriter, ByVal value As Object, ByVal serializer As Newtonsoft.Json.JsonSerializer)
        ' Convert the DataTable to JSON with column types
        Dim dataTable As DataTable = DirectCast(value, DataTable)
        ' The first element of the array is a schema object that maps each column name to its
        ' assembly-qualified type name, and one object per row follows it. For example:
        ' [{"ID":"System.Int32, ..."},{"ID":5}].
        Dim schema As New Newtonsoft.Json.Linq.JObject()
        For Each column As DataColumn In dataTable.Columns
            schema.Add(column.ColumnName, column.DataType.AssemblyQualifiedName)
        Next

        Dim json As New Newtonsoft.Json.Linq.JArray()
        json.Add(schema)

        For Each row As DataRow In dataTable.Rows
            Dim obj As New Newtonsoft.Json.Linq.JObject()
            For Each column As DataColumn In dataTable.Columns
                obj.Add(column.ColumnName, Newtonsoft.Json.Linq.JToken.FromObject(row(column)))
            Next
            json.Add(obj)
        Next

        json.WriteTo(writer)
    End Sub

    Public Overrides Function ReadJson(ByVal reader As Newtonsoft.Json.JsonReader, ByVal objectType As Type, ByVal existingValue As Object, ByVal serializer As Newtonsoft.Json.JsonSerializer) As Object
        If reader.TokenType = Newtonsoft.Json.JsonToken.Null Then
            Return Nothing
        End If
        Dim json As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Load(reader)
        Dim schema As Newtonsoft.Json.Linq.JObject = DirectCast(json.First, Newtonsoft.Json.Linq.JObject)

        Dim dataTable As New DataTable()
        For Each column As Newtonsoft.Json.Linq.JProperty In schema.Properties()
            ' Passing True makes an unresolvable type name fail the whole read instead of
            ' producing a column with no type.
            dataTable.Columns.Add(column.Name, Type.GetType(CStr(column.Value), True))
        Next

        ' Skip(1) passes over the schema object read above.
        For Each obj As Newtonsoft.Json.Linq.JObject In json.Skip(1)
            Dim row As DataRow = dataTable.NewRow()
            For Each column As DataColumn In dataTable.Columns
                ' Null tokens are not assigned, so the cell keeps DBNull.
                If obj(column.ColumnName).Type <> Newtonsoft.Json.Linq.JTokenType.Null Then

                    ' Each value is converted to the column's recorded type, so Int32 and Decimal
                    ' columns come back typed rather than as JSON numbers.
                    row(column) = obj(column.ColumnName).ToObject(column.DataType)
                End If
            Next
            dataTable.Rows.Add(row)
        Next

        Return dataTable
    End Function
End Class
