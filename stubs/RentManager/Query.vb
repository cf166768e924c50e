' Stand-in for the Rent Manager REST service, written from the program's callers.
' Query: the filter grammar (Field,op,value terms, ";" for AND, "(a|b)" for OR), the fields and
' embeds lists, ordering, and the projection of stored records into answers.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

''' <summary>The options of a list or search request (query string or GetOptionsModel body).</summary>
Public Class ListOptions
    Public Filters As String
    Public FilterExpression As String
    Public Fields As String
    Public Embeds As String
    Public OrderingOptions As String
    Public PageSize As Integer
    Public PageNumber As Integer
End Class

''' <summary>A node of a fields or embeds list: "A.B,A(C,D)" gives A with children B, C and D.</summary>
Public Class FieldNode
    ''' <summary>True when the whole object is asked for ("A" alone).</summary>
    Public All As Boolean
    Public ReadOnly Children As New Dictionary(Of String, FieldNode)(StringComparer.OrdinalIgnoreCase)

    Function Child(name As String) As FieldNode
        Dim node As FieldNode = Nothing
        If Not Children.TryGetValue(name, node) Then
            node = New FieldNode
            Children(name) = node
        End If
        Return node
    End Function
End Class

Public Class Query
    Private ReadOnly _store As DataStore

    Sub New(store As DataStore)
        _store = store
    End Sub

    ''' <summary>Splits at sep where not inside parentheses.</summary>
    Public Shared Function SplitTop(text As String, sep As Char) As List(Of String)
        Dim parts As New List(Of String)
        Dim depth = 0, start = 0
        For i = 0 To text.Length - 1
            Select Case text(i)
                Case "("c : depth += 1
                Case ")"c : depth -= 1
                Case sep
                    If depth = 0 Then
                        parts.Add(text.Substring(start, i - start))
                        start = i + 1
                    End If
            End Select
        Next
        If depth <> 0 Then Throw New ApiException(400, $"Unbalanced parentheses in '{text}'.")
        parts.Add(text.Substring(start))
        Return parts
    End Function

#Region "Paths"
    Private Class PathInfo
        Public ReadOnly Steps As New List(Of Tuple(Of Resource, Relation))
        Public Final As Resource
        ''' <summary>The field at the end of the path; Nothing when the path ends at a related object.</summary>
        Public FieldName As String
    End Class

    ''' <summary>Resolves "Field", "Relation.Field" or "Relation" (case-insensitive) from res.</summary>
    Private Function ResolvePath(res As Resource, path As String) As PathInfo
        Dim info As New PathInfo
        Dim segments = path.Split("."c)
        Dim current = res
        For i = 0 To segments.Length - 1
            Dim segment = segments(i).Trim()
            Dim rel = current.Relation(segment)
            Dim field = If(i = segments.Length - 1, current.FieldName(segment), Nothing)
            If field IsNot Nothing Then
                info.FieldName = field
            ElseIf rel IsNot Nothing Then
                info.Steps.Add(Tuple.Create(current, rel))
                current = _store.Resources(rel.Target)
            Else
                Throw New ApiException(400, $"{current.Name} has no field '{segment}' (in '{path}').")
            End If
        Next
        info.Final = current
        Return info
    End Function

    Private Function Values(info As PathInfo, row As JObject) As List(Of JToken)
        Dim rows As New List(Of JObject) From {row}
        For Each stp In info.Steps
            rows = rows.SelectMany(Function(r) _store.Related(stp.Item1, r, stp.Item2)).ToList()
        Next
        If info.FieldName Is Nothing Then Return rows.Cast(Of JToken).ToList()
        Return rows.Select(Function(r) r(info.FieldName)).ToList()
    End Function
#End Region

#Region "Filters"
    ''' <summary>Parses a filter expression into a test; an empty expression passes every record.</summary>
    Function ParseFilter(expression As String, res As Resource) As Func(Of JObject, Boolean)
        Dim tests As New List(Of Func(Of JObject, Boolean))
        For Each part In SplitTop(If(expression, ""), ";"c)
            Dim term = part.Trim()
            If term = "" Then Continue For
            If term.StartsWith("(") Then
                If Not term.EndsWith(")") Then Throw New ApiException(400, $"Cannot read the filter group '{term}'.")
                Dim alternatives = SplitTop(term.Substring(1, term.Length - 2), "|"c).Select(Function(a) ParseFilter(a, res)).ToList()
                tests.Add(Function(r) alternatives.Any(Function(t) t(r)))
            Else
                tests.Add(ParseTerm(term, res))
            End If
        Next
        Return Function(r) tests.All(Function(t) t(r))
    End Function

    Private Class Operand
        Public Value As Object
        Public DateOnly As Boolean
    End Class

    Private Function ParseTerm(term As String, res As Resource) As Func(Of JObject, Boolean)
        Dim i1 = term.IndexOf(","c)
        Dim i2 = If(i1 < 0, -1, term.IndexOf(","c, i1 + 1))
        If i2 < 0 Then Throw New ApiException(400, $"Cannot read the filter '{term}': expected Field,operator,value.")
        Dim path = term.Substring(0, i1).Trim()
        Dim op = term.Substring(i1 + 1, i2 - i1 - 1).Trim().ToLowerInvariant()
        Dim raw = term.Substring(i2 + 1).Trim()
        Dim info = ResolvePath(res, path)

        If op = "hv" Then
            Dim wanted As Boolean
            Try
                wanted = DataStore.ParseBool(raw)
            Catch ex As FormatException
                Throw New ApiException(400, $"hv needs true or false, not '{raw}'.")
            End Try
            Return Function(r) Values(info, r).Any(AddressOf DataStore.HasValue) = wanted
        End If
        If Not {"eq", "ne", "gt", "ge", "lt", "le", "len", "gen", "in", "bt"}.Contains(op) Then
            Throw New ApiException(400, $"Unknown filter operator '{op}' in '{term}'.")
        End If
        If info.FieldName Is Nothing Then Throw New ApiException(400, $"'{path}' is an object; only hv can test it.")

        Dim texts As List(Of String)
        If op = "in" OrElse op = "bt" Then
            If Not (raw.StartsWith("(") AndAlso raw.EndsWith(")")) Then Throw New ApiException(400, $"'{op}' needs a list in parentheses in '{term}'.")
            Dim inner = raw.Substring(1, raw.Length - 2)
            texts = If(inner.Trim() = "", New List(Of String), inner.Split(","c).Select(Function(s) s.Trim()).ToList())
            If op = "bt" AndAlso texts.Count <> 2 Then Throw New ApiException(400, $"'bt' needs two values in '{term}'.")
        Else
            texts = New List(Of String) From {raw}
        End If
        Dim kind = KindOf(info.Final, info.FieldName)
        Dim operands = texts.Select(Function(t) MakeOperand(kind, info.FieldName, t)).ToList()

        Return Function(r)
                   Dim found = Values(info, r)
                   If op = "ne" Then Return Not found.Any(Function(v) Compare(kind, v, operands(0)) = 0)
                   If (op = "len" OrElse op = "gen") AndAlso Not found.Any(AddressOf DataStore.HasValue) Then Return True
                   Return found.Any(Function(v) Matches(op, kind, v, operands))
               End Function
    End Function

    Private Shared Function KindOf(res As Resource, field As String) As String
        If DataStore.IsDateField(field) Then Return "date"
        Select Case res.Defaults(field).Type
            Case JTokenType.Boolean : Return "bool"
            Case JTokenType.Integer, JTokenType.Float : Return "number"
            Case Else : Return "string"
        End Select
    End Function

    Private Shared Function MakeOperand(kind As String, field As String, text As String) As Operand
        Try
            Select Case kind
                Case "date"
                    Dim d As Date
                    If Not DataStore.ParseDate(text, d) Then Throw New FormatException()
                    Return New Operand With {.Value = d, .DateOnly = Not text.Contains(":")}
                Case "bool" : Return New Operand With {.Value = DataStore.ParseBool(text)}
                Case "number" : Return New Operand With {.Value = Decimal.Parse(text, NumberStyles.Any, CultureInfo.InvariantCulture)}
            End Select
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Throw New ApiException(400, $"'{text}' is not a valid value for {field}.")
        End Try
        Dim n As Integer
        If DataStore.EnumFields.Contains(field) AndAlso Integer.TryParse(text, n) AndAlso DataStore.EntityNames.ContainsKey(n) Then
            Return New Operand With {.Value = DataStore.EntityNames(n)}
        End If
        Return New Operand With {.Value = text}
    End Function

    ''' <summary>Compares a stored value with an operand; Nothing when the stored value is empty.</summary>
    Private Shared Function Compare(kind As String, stored As JToken, operand As Operand) As Integer?
        If Not DataStore.HasValue(stored) Then Return Nothing
        Select Case kind
            Case "date"
                Dim d = CDate(stored)
                If operand.DateOnly Then d = d.Date
                Return d.CompareTo(CDate(operand.Value))
            Case "bool" : Return CBool(stored).CompareTo(CBool(operand.Value))
            Case "number" : Return CDec(stored).CompareTo(CDec(operand.Value))
            Case Else : Return String.Compare(CStr(stored), CStr(operand.Value), StringComparison.OrdinalIgnoreCase)
        End Select
    End Function

    Private Shared Function Matches(op As String, kind As String, stored As JToken, operands As List(Of Operand)) As Boolean
        If op = "in" Then Return operands.Any(Function(o) Compare(kind, stored, o) = 0)
        Dim c = Compare(kind, stored, operands(0))
        If Not c.HasValue Then Return False
        Select Case op
            Case "eq" : Return c = 0
            Case "gt" : Return c > 0
            Case "ge", "gen" : Return c >= 0
            Case "lt" : Return c < 0
            Case "le", "len" : Return c <= 0
            Case "bt"
                Dim upper = Compare(kind, stored, operands(1))
                Return c >= 0 AndAlso upper.HasValue AndAlso upper <= 0
        End Select
        Return False
    End Function
#End Region

#Region "Fields, embeds, ordering"
    ''' <summary>Parses a fields list ("A,B.C,D(E,F)") and checks it against res; Nothing when empty.</summary>
    Function ParseFields(text As String, res As Resource) As FieldNode
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        Dim root As New FieldNode
        AddFields(root, text)
        CheckFields(root, res)
        Return root
    End Function

    Private Sub AddFields(node As FieldNode, text As String)
        For Each part In SplitTop(text, ","c)
            Dim item = part.Trim()
            If item = "" Then Continue For
            Dim paren = item.IndexOf("("c)
            If paren >= 0 Then
                If Not item.EndsWith(")") Then Throw New ApiException(400, $"Cannot read the field list item '{item}'.")
                AddFields(Walk(node, item.Substring(0, paren)), item.Substring(paren + 1, item.Length - paren - 2))
            Else
                Walk(node, item).All = True
            End If
        Next
    End Sub

    Private Shared Function Walk(node As FieldNode, dotted As String) As FieldNode
        For Each segment In dotted.Split("."c)
            node = node.Child(segment.Trim())
        Next
        Return node
    End Function

    Private Sub CheckFields(node As FieldNode, res As Resource)
        For Each entry In node.Children
            If res.FieldName(entry.Key) IsNot Nothing Then
                If entry.Value.Children.Count > 0 Then Throw New ApiException(400, $"{res.Name}.{entry.Key} is not an object.")
            ElseIf res.Relation(entry.Key) IsNot Nothing Then
                CheckFields(entry.Value, _store.Resources(res.Relation(entry.Key).Target))
            Else
                Throw New ApiException(400, $"{res.Name} has no field '{entry.Key}'.")
            End If
        Next
    End Sub

    ''' <summary>Parses an embeds list ("A.B,C") of related objects of res; Nothing when empty.</summary>
    Function ParseEmbeds(text As String, res As Resource) As FieldNode
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        Dim root As New FieldNode
        For Each part In text.Split(","c)
            If part.Trim() = "" Then Continue For
            Dim node = root, current = res
            For Each segment In part.Trim().Split("."c)
                Dim rel = current.Relation(segment.Trim())
                If rel Is Nothing Then Throw New ApiException(400, $"{current.Name} has no related object '{segment.Trim()}' to embed.")
                node = node.Child(rel.Name)
                current = _store.Resources(rel.Target)
            Next
        Next
        Return root
    End Function

    ''' <summary>Orders by "Field[ desc]" items separated by commas, then by key.</summary>
    Function Order(res As Resource, rows As IEnumerable(Of JObject), text As String) As List(Of JObject)
        Dim keys As New List(Of Tuple(Of String, Boolean))
        For Each part In If(text, "").Split(","c)
            Dim words = part.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Continue For
            Dim field = res.FieldName(words(0))
            If field Is Nothing Then Throw New ApiException(400, $"Cannot order {res.Name} by '{words(0)}'.")
            keys.Add(Tuple.Create(field, words.Length > 1 AndAlso words(1).StartsWith("desc", StringComparison.OrdinalIgnoreCase)))
        Next
        Dim comparer As New TokenComparer
        Dim ordered As IOrderedEnumerable(Of JObject) = Nothing
        For Each k In keys
            Dim name = k.Item1
            If ordered Is Nothing Then
                ordered = If(k.Item2, rows.OrderByDescending(Function(r) r(name), comparer), rows.OrderBy(Function(r) r(name), comparer))
            Else
                ordered = If(k.Item2, ordered.ThenByDescending(Function(r) r(name), comparer), ordered.ThenBy(Function(r) r(name), comparer))
            End If
        Next
        If ordered Is Nothing Then Return rows.OrderBy(Function(r) res.IdOf(r)).ToList()
        Return ordered.ThenBy(Function(r) res.IdOf(r)).ToList()
    End Function

    Private Class TokenComparer
        Implements IComparer(Of JToken)
        Public Function Compare(x As JToken, y As JToken) As Integer Implements IComparer(Of JToken).Compare
            Dim hx = x IsNot Nothing AndAlso x.Type <> JTokenType.Null, hy = y IsNot Nothing AndAlso y.Type <> JTokenType.Null
            If Not hx OrElse Not hy Then Return hx.CompareTo(hy)
            Select Case x.Type
                Case JTokenType.Date : Return CDate(x).CompareTo(CDate(y))
                Case JTokenType.Integer, JTokenType.Float : Return CDec(x).CompareTo(CDec(y))
                Case JTokenType.Boolean : Return CBool(x).CompareTo(CBool(y))
                Case Else : Return String.Compare(CStr(x), CStr(y), StringComparison.OrdinalIgnoreCase)
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The answer for one record: the asked-for fields (all when fields is Nothing) and, of the
    ''' related objects, only the embedded ones that the fields list names (or all embedded ones).
    ''' </summary>
    Function Project(res As Resource, row As JObject, fields As FieldNode, embeds As FieldNode) As JObject
        Dim result As New JObject
        Dim everything = fields Is Nothing OrElse fields.All
        For Each p In res.Defaults.Properties
            If p.Name.StartsWith("_") Then Continue For
            If everything OrElse fields.Children.ContainsKey(p.Name) Then result.Add(p.Name, row(p.Name))
        Next
        If embeds Is Nothing Then Return result
        For Each entry In embeds.Children
            Dim rel = res.Relation(entry.Key)
            Dim subFields As FieldNode = Nothing
            If Not everything AndAlso Not fields.Children.TryGetValue(rel.Name, subFields) Then Continue For
            If subFields IsNot Nothing AndAlso subFields.All Then subFields = Nothing
            Dim target = _store.Resources(rel.Target)
            Dim related = _store.Related(res, row, rel)
            If rel.Many Then
                result.Add(rel.Name, New JArray(related.Select(Function(r) Project(target, r, subFields, entry.Value))))
            Else
                result.Add(rel.Name, If(related.Count = 0, JValue.CreateNull(), Project(target, related(0), subFields, entry.Value)))
            End If
        Next
        Return result
    End Function
#End Region
End Class
