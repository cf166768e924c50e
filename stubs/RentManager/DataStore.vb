' Stand-in for the Rent Manager REST service, written from the program's callers.
' DataStore: the resources held in memory, loaded from the data file, with their relations,
' the values derived from other resources, and the planned-then-committed saves.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>An error answered to the client as an RMAPIError body with this HTTP status.</summary>
Public Class ApiException
    Inherits Exception
    Public ReadOnly Property Status As Integer
    Sub New(status As Integer, message As String)
        MyBase.New(message)
        Me.Status = status
    End Sub
End Class

''' <summary>
''' A link from one resource to another. One: the local field holds the target's key.
''' Many: the target's field holds the local key.
''' </summary>
Public Class Relation
    Public Name As String
    Public Target As String
    Public Field As String
    Public Many As Boolean
    Public Required As Boolean
End Class

''' <summary>One collection of records, e.g. "Tenants" or "Units/UserDefinedValues".</summary>
Public Class Resource
    Public Name As String
    Public Key As String
    ''' <summary>Every public field with its default value; the key comes first.</summary>
    Public Defaults As New JObject
    Public Relations As New Dictionary(Of String, Relation)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>For user-defined values: the ParentType their fields must have.</summary>
    Public ParentType As String
    Public ReadOnly Rows As New List(Of JObject)
    Private ReadOnly _byId As New Dictionary(Of Integer, JObject)
    Private ReadOnly _names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Sub SetSchema(key As String, defaults As JObject)
        Me.Key = key
        Me.Defaults = New JObject From {New JProperty(key, 0)}
        For Each p In defaults.Properties
            If p.Name <> key Then Me.Defaults.Add(p.Name, p.Value)
        Next
        _names.Clear()
        For Each p In Me.Defaults.Properties
            If Not p.Name.StartsWith("_") Then _names(p.Name) = p.Name
        Next
    End Sub

    ''' <summary>The field's own spelling, or Nothing when the resource has no such public field.</summary>
    Function FieldName(name As String) As String
        Dim found As String = Nothing
        Return If(_names.TryGetValue(If(name, ""), found), found, Nothing)
    End Function

    Function Relation(name As String) As Relation
        Dim found As Relation = Nothing
        Return If(Relations.TryGetValue(If(name, ""), found), found, Nothing)
    End Function

    ReadOnly Property FieldNames As IEnumerable(Of String)
        Get
            Return _names.Values
        End Get
    End Property

    Function Find(id As Integer) As JObject
        Dim row As JObject = Nothing
        Return If(_byId.TryGetValue(id, row), row, Nothing)
    End Function

    Function IdOf(row As JObject) As Integer
        Return DataStore.ToInt(row(Key))
    End Function

    Sub Add(row As JObject)
        Rows.Add(row)
        _byId(IdOf(row)) = row
    End Sub

    Sub Remove(row As JObject)
        Rows.Remove(row)
        _byId.Remove(IdOf(row))
    End Sub

    Sub ReplaceAll(rowsToKeep As IEnumerable(Of JObject))
        Dim list = rowsToKeep.ToList()
        Rows.Clear()
        _byId.Clear()
        For Each r In list
            Add(r)
        Next
    End Sub

    Function NextId() As Integer
        Return If(_byId.Count = 0, 1, Math.Max(_byId.Keys.Max(), 0) + 1)
    End Function

    Function NewRow() As JObject
        Return CType(Defaults.DeepClone(), JObject)
    End Function
End Class

Public Class DataStore
    ''' <summary>Numeric forms of the entity types used by EntityType and ParentType fields.</summary>
    Public Shared ReadOnly EntityNames As New Dictionary(Of Integer, String) From {
        {1, "Tenant"}, {2, "Prospect"}, {3, "Property"}, {4, "Unit"}, {5, "UnitType"},
        {6, "Vendor"}, {7, "Owner"}, {8, "Contact"}, {10, "User"}}
    Public Shared ReadOnly EnumFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"EntityType", "ParentType"}

    Public ReadOnly Resources As New Dictionary(Of String, Resource)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly FileContents As New Dictionary(Of Integer, Byte())
    Public PartnerToken As String
    ''' <summary>Base of the download links given to files, e.g. http://127.0.0.1:5000.</summary>
    Public BaseUrl As String = ""

    Private Shared ReadOnly ReadSettings As New JsonSerializerSettings With {
        .DateParseHandling = DateParseHandling.None, .FloatParseHandling = FloatParseHandling.Decimal}

    Public Shared Function ParseJson(text As String) As JToken
        Try
            Return JsonConvert.DeserializeObject(Of JToken)(text, ReadSettings)
        Catch ex As JsonException
            Throw New ApiException(400, "The request body is not valid JSON: " & ex.Message)
        End Try
    End Function

    Sub New(dataFile As String)
        Dim root = CType(ParseJson(File.ReadAllText(dataFile)), JObject)
        PartnerToken = CStr(root("PartnerToken"))
        For Each p In CType(root("Resources"), JObject).Properties
            Dim spec = CType(p.Value, JObject)
            Dim res As New Resource With {.Name = p.Name, .ParentType = CStr(spec("ParentType"))}
            Dim defaults = If(TryCast(spec("Defaults"), JObject), New JObject)
            For Each d In defaults.Properties.ToList()
                d.Value = ResolveLiteral(d.Name, d.Value)
            Next
            res.SetSchema(CStr(spec("Key")), defaults)
            Dim relations = TryCast(spec("Relations"), JObject)
            If relations IsNot Nothing Then
                For Each r In relations.Properties
                    res.Relations(r.Name) = ParseRelation(r.Name, CStr(r.Value))
                Next
            End If
            Resources(res.Name) = res
        Next
        For Each p In CType(root("Resources"), JObject).Properties
            Dim res = Resources(p.Name)
            Dim rows = TryCast(p.Value("Rows"), JArray)
            If rows Is Nothing Then Continue For
            For Each item As JObject In rows
                Dim row = res.NewRow()
                For Each f In item.Properties
                    If f.Name = "_Content" OrElse f.Name = "_ContentBase64" Then Continue For
                    If f.Name.StartsWith("_") Then
                        row(f.Name) = f.Value
                    Else
                        Dim name = res.FieldName(f.Name)
                        If name Is Nothing Then Throw New InvalidDataException($"{res.Name}: unknown field '{f.Name}' in the data file")
                        row(name) = Convert(res, name, ResolveLiteral(name, f.Value))
                    End If
                Next
                res.Add(row)
                If item("_Content") IsNot Nothing Then FileContents(res.IdOf(row)) = Text.Encoding.UTF8.GetBytes(CStr(item("_Content")))
                If item("_ContentBase64") IsNot Nothing Then FileContents(res.IdOf(row)) = System.Convert.FromBase64String(CStr(item("_ContentBase64")))
            Next
        Next
        For Each res In Resources.Values
            For Each rel In res.Relations.Values
                If Not Resources.ContainsKey(rel.Target) Then Throw New InvalidDataException($"{res.Name}.{rel.Name}: unknown resource '{rel.Target}'")
            Next
        Next
        Derive()
    End Sub

    Function Resource(name As String) As Resource
        Dim found As Resource = Nothing
        Return If(Resources.TryGetValue(name, found), found, Nothing)
    End Function

    ''' <summary>"Units(UnitID)" is a one-relation through the local UnitID; "Leases[TenantID]" a
    ''' many-relation through the target's TenantID; a trailing "!" makes it required on saves.</summary>
    Private Shared Function ParseRelation(name As String, text As String) As Relation
        Dim m = Regex.Match(text, "^\s*([\w/]+)\s*([\(\[])\s*(\w+)\s*[\)\]]\s*(!?)\s*$")
        If Not m.Success Then Throw New InvalidDataException($"Relation {name}: cannot read '{text}'")
        Return New Relation With {.Name = name, .Target = m.Groups(1).Value, .Many = m.Groups(2).Value = "[",
                                  .Field = m.Groups(3).Value, .Required = m.Groups(4).Value = "!"}
    End Function

#Region "Values"
    Public Shared Function IsDateField(name As String) As Boolean
        Return name.EndsWith("Date", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function ToInt(t As JToken) As Integer
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return 0
        Dim n As Decimal
        If Decimal.TryParse(CStr(t), NumberStyles.Any, CultureInfo.InvariantCulture, n) Then Return CInt(Math.Truncate(n))
        Return 0
    End Function

    Public Shared Function HasValue(t As JToken) As Boolean
        If t Is Nothing Then Return False
        Select Case t.Type
            Case JTokenType.Null, JTokenType.Undefined : Return False
            Case JTokenType.String : Return CStr(t) <> ""
            Case JTokenType.Date : Return CDate(t) <> Date.MinValue
            Case JTokenType.Array : Return t.HasValues
            Case Else : Return True
        End Select
    End Function

    ''' <summary>
    ''' Date literals of the data file: "yyyy-MM-dd[THH:mm:ss]" or a token relative to today:
    ''' "@today", "@today-3" (days), "@m+0/1" (day 1 of this month), "@m-1/15" (the 15th of last
    ''' month; the day is capped at the month's end), each with an optional "T10:30:00" suffix.
    ''' </summary>
    Private Shared Function ResolveLiteral(field As String, value As JToken) As JToken
        If value.Type <> JTokenType.String OrElse Not IsDateField(field) Then Return value
        Dim text = CStr(value)
        If Not text.StartsWith("@") Then Return value
        Dim m = Regex.Match(text, "^@(today|m)([+-]\d+)?(?:/(\d{1,2}))?(?:T(\d\d):(\d\d)(?::(\d\d))?)?$")
        If Not m.Success Then Throw New InvalidDataException($"Cannot read the date token '{text}'")
        Dim offset = If(m.Groups(2).Success, Integer.Parse(m.Groups(2).Value), 0)
        Dim d As Date
        If m.Groups(1).Value = "today" Then
            d = Date.Today.AddDays(offset)
        Else
            Dim first = New Date(Date.Today.Year, Date.Today.Month, 1).AddMonths(offset)
            Dim day = If(m.Groups(3).Success, Integer.Parse(m.Groups(3).Value), 1)
            d = first.AddDays(Math.Min(day, Date.DaysInMonth(first.Year, first.Month)) - 1)
        End If
        If m.Groups(4).Success Then
            d = d.Add(New TimeSpan(Integer.Parse(m.Groups(4).Value), Integer.Parse(m.Groups(5).Value), If(m.Groups(6).Success, Integer.Parse(m.Groups(6).Value), 0)))
        End If
        Return New JValue(d)
    End Function

    Public Shared Function ParseDate(text As String, ByRef result As Date) As Boolean
        Dim formats = {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt", "yyyy/M/d"}
        If Date.TryParseExact(text.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return True
        Return Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
    End Function

    ''' <summary>Converts a value to the type of the field's default (dates by the field's name).</summary>
    Public Shared Function Convert(res As Resource, field As String, value As JToken) As JToken
        Dim def = res.Defaults(field)
        If value Is Nothing OrElse value.Type = JTokenType.Null Then
            If def IsNot Nothing AndAlso def.Type = JTokenType.String Then Return New JValue("")
            Return JValue.CreateNull()
        End If
        If TypeOf value Is JContainer Then Throw New ApiException(400, $"{res.Name}.{field} must be a plain value.")
        Dim text = CStr(value)
        Try
            If IsDateField(field) Then
                Dim d As Date
                If value.Type = JTokenType.Date Then
                    d = CDate(value)
                ElseIf text = "" Then
                    Return JValue.CreateNull()
                ElseIf Not ParseDate(text, d) Then
                    Throw New FormatException()
                End If
                If d = Date.MinValue Then Return JValue.CreateNull()
                Return New JValue(New Date(d.Year, d.Month, d.Day, d.Hour, d.Minute, d.Second))
            End If
            If EnumFields.Contains(field) Then
                Dim n As Integer
                If Integer.TryParse(text, n) AndAlso EntityNames.ContainsKey(n) Then Return New JValue(EntityNames(n))
                Return New JValue(text)
            End If
            Select Case If(def Is Nothing, JTokenType.String, def.Type)
                Case JTokenType.Integer : Return New JValue(CInt(Decimal.Parse(text, NumberStyles.Any, CultureInfo.InvariantCulture)))
                Case JTokenType.Float : Return New JValue(Decimal.Parse(text, NumberStyles.Any, CultureInfo.InvariantCulture))
                Case JTokenType.Boolean : Return New JValue(ParseBool(text))
                Case Else : Return New JValue(text)
            End Select
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Throw New ApiException(400, $"'{text}' is not a valid value for {res.Name}.{field}.")
        End Try
    End Function

    Public Shared Function ParseBool(text As String) As Boolean
        Select Case text.Trim().ToLowerInvariant()
            Case "true", "1" : Return True
            Case "false", "0" : Return False
        End Select
        Throw New FormatException()
    End Function
#End Region

#Region "Relations"
    ''' <summary>The rows a relation of a row points to (none, one, or many).</summary>
    Function Related(res As Resource, row As JObject, rel As Relation) As List(Of JObject)
        Dim target = Resources(rel.Target)
        If rel.Many Then
            Dim id = res.IdOf(row)
            Return target.Rows.Where(Function(r) ToInt(r(rel.Field)) = id).ToList()
        End If
        Dim one = target.Find(ToInt(row(rel.Field)))
        Return If(one Is Nothing, New List(Of JObject), New List(Of JObject) From {one})
    End Function
#End Region

#Region "Derived values"
    ''' <summary>Recomputes the values that come from other records. Called after loading and after every write.</summary>
    Sub Derive()
        Dim tenants = Resource("Tenants"), leases = Resource("Leases"), units = Resource("Units")
        ' Balance: charges less credits and payments of the tenant's customer account.
        If tenants IsNot Nothing Then
            Dim balance As New Dictionary(Of Integer, Decimal)
            For Each entry In {Tuple.Create("Charges", 1D), Tuple.Create("Credits", -1D), Tuple.Create("Payments", -1D)}
                Dim ledger = Resource(entry.Item1)
                If ledger Is Nothing Then Continue For
                For Each r In ledger.Rows
                    If Not String.Equals(CStr(r("AccountType")), "Customer", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim id = ToInt(r("AccountID"))
                    balance(id) = If(balance.ContainsKey(id), balance(id), 0D) + entry.Item2 * CDec(r("Amount"))
                Next
            Next
            For Each t In tenants.Rows
                Dim id = tenants.IdOf(t)
                t("Balance") = If(balance.ContainsKey(id), balance(id), 0D)
            Next
        End If
        ' The occupancy history of units is their leases.
        Dim occupancy = Resource("OccupancyStatusHistory")
        If occupancy IsNot Nothing AndAlso leases IsNot Nothing Then
            Dim list As New List(Of JObject)
            For Each l In leases.Rows
                Dim row = occupancy.NewRow()
                row(occupancy.Key) = leases.IdOf(l)
                row("UnitID") = l("UnitID")
                row("TenantID") = l("TenantID")
                row("StartDate") = l("MoveInDate")
                row("EndDate") = l("MoveOutDate")
                Dim startDate = If(HasValue(l("MoveInDate")), CDate(l("MoveInDate")), Date.MinValue)
                Dim ended = HasValue(l("MoveOutDate")) AndAlso CDate(l("MoveOutDate")) < Date.Today
                row("OccupancyType") = If(ended, 4, If(startDate > Date.Today, 6, 5))
                list.Add(row)
            Next
            occupancy.ReplaceAll(list)
            If units IsNot Nothing Then
                For Each u In units.Rows
                    Dim id = units.IdOf(u)
                    u("IsVacant") = Not list.Any(Function(o) ToInt(o("UnitID")) = id AndAlso ToInt(o("OccupancyType")) = 5)
                Next
            End If
        End If
        ' Recurring charges of tenants carry the tenant; every one carries its unit's property.
        Dim recurring = Resource("RecurringCharges")
        If recurring IsNot Nothing Then
            For Each r In recurring.Rows
                r("TenantID") = If(CStr(r("EntityType")) = "Tenant", ToInt(r("EntityKeyID")), 0)
                Dim unit = If(units Is Nothing, Nothing, units.Find(ToInt(r("UnitID"))))
                If unit IsNot Nothing Then r("PropertyID") = unit("PropertyID")
            Next
        End If
        For Each name In {"Charges", "Credits", "Payments"}
            Dim ledger = Resource(name)
            If ledger IsNot Nothing AndAlso ledger.FieldName("ID") IsNot Nothing AndAlso ledger.Key <> "ID" Then
                For Each r In ledger.Rows
                    r("ID") = r(ledger.Key)
                Next
            End If
        Next
        ' Check lines carry their check's date; a check's amount is the sum of its lines.
        Dim checks = Resource("Checks"), details = Resource("CheckDetails")
        If checks IsNot Nothing AndAlso details IsNot Nothing Then
            For Each c In checks.Rows
                Dim id = checks.IdOf(c)
                Dim lines = details.Rows.Where(Function(d) ToInt(d("CheckID")) = id).ToList()
                If lines.Count > 0 Then c("Amount") = lines.Sum(Function(d) CDec(d("Amount")))
                For Each d In lines
                    d("TransactionDate") = c("TransactionDate")
                Next
            Next
        End If
        ' An asset's current location is its latest location record.
        Dim assets = Resource("Assets"), locations = Resource("AssetLocationHistory")
        If assets IsNot Nothing AndAlso locations IsNot Nothing Then
            For Each a In assets.Rows
                Dim id = assets.IdOf(a)
                Dim latest = locations.Rows.Where(Function(l) ToInt(l("AssetID")) = id).
                    OrderByDescending(Function(l) If(HasValue(l("StartDate")), CDate(l("StartDate")), Date.MinValue)).FirstOrDefault()
                a("CurrentAssetLocationHistoryID") = If(latest Is Nothing, 0, locations.IdOf(latest))
            Next
        End If
        ' User-defined values carry their field's name and their numeric value.
        Dim fields = Resource("UserDefinedFields")
        For Each res In Resources.Values.Where(Function(r) r.ParentType IsNot Nothing)
            For Each v In res.Rows
                Dim field = If(fields Is Nothing, Nothing, fields.Find(ToInt(v("UserDefinedFieldID"))))
                v("Name") = If(field Is Nothing, "", field("Name"))
                Dim n As Decimal
                v("NumericValue") = If(Decimal.TryParse(CStr(v("Value")), NumberStyles.Number, CultureInfo.InvariantCulture, n), New JValue(n), JValue.CreateNull())
            Next
        Next
        Dim notes = Resource("HistoryNotes"), attachments = Resource("HistoryAttachments")
        If notes IsNot Nothing AndAlso attachments IsNot Nothing Then
            Dim withFiles = New HashSet(Of Integer)(attachments.Rows.Select(Function(a) ToInt(a("HistoryID"))))
            For Each n In notes.Rows
                n("HasAttachment") = withFiles.Contains(notes.IdOf(n))
            Next
        End If
        Dim files = Resource("Files")
        If files IsNot Nothing Then
            For Each f In files.Rows
                f("DownloadURL") = $"{BaseUrl}/Files/{files.IdOf(f)}/Download"
            Next
        End If
    End Sub
#End Region

#Region "Saving"
    ''' <summary>One record to save: the stored record it replaces (Nothing for a new one), its new values, its children.</summary>
    Public Class PlannedRow
        Public Existing As JObject
        Public Row As JObject
        Public ReadOnly Children As New List(Of Tuple(Of Relation, List(Of PlannedRow)))
    End Class

    ''' <summary>
    ''' Checks a posted array and works out what saving it changes, without changing anything.
    ''' A key of 0 or less makes a new record; an existing key updates that record (with
    ''' onlyFields, just those fields); an unknown key is a 404. Arrays under a many-relation
    ''' (e.g. a check's CheckDetails) are saved as that record's children.
    ''' </summary>
    Function Plan(res As Resource, items As JArray, onlyFields As ICollection(Of String), Optional parentField As String = Nothing) As List(Of PlannedRow)
        Dim plans As New List(Of PlannedRow)
        For Each token In items
            Dim item = TryCast(token, JObject)
            If item Is Nothing Then Throw New ApiException(400, $"Each {res.Name} record must be a JSON object.")
            Dim keyProp = item.Properties.FirstOrDefault(Function(p) String.Equals(p.Name, res.Key, StringComparison.OrdinalIgnoreCase))
            Dim id = If(keyProp Is Nothing, 0, ToInt(keyProp.Value))
            Dim existing = If(id > 0, res.Find(id), Nothing)
            If id > 0 AndAlso existing Is Nothing Then Throw New ApiException(404, $"{res.Name} record {id} was not found.")
            Dim planned As New PlannedRow With {.Existing = existing, .Row = If(existing IsNot Nothing, CType(existing.DeepClone(), JObject), res.NewRow())}
            For Each p In item.Properties
                Dim name = res.FieldName(p.Name)
                If name Is Nothing OrElse name = res.Key Then Continue For
                If existing IsNot Nothing AndAlso onlyFields IsNot Nothing AndAlso Not onlyFields.Contains(name) Then Continue For
                ' A new record keeps the default of a field sent as null.
                If existing Is Nothing AndAlso p.Value.Type = JTokenType.Null Then Continue For
                planned.Row(name) = Convert(res, name, p.Value)
            Next
            If res.ParentType IsNot Nothing AndAlso existing Is Nothing Then
                ' A value of a field for a parent that already has one replaces it.
                Dim same = res.Rows.FirstOrDefault(Function(r) ToInt(r("UserDefinedFieldID")) = ToInt(planned.Row("UserDefinedFieldID")) AndAlso ToInt(r("ParentID")) = ToInt(planned.Row("ParentID")))
                If same IsNot Nothing Then
                    planned.Existing = same
                    planned.Row(res.Key) = same(res.Key)
                End If
            End If
            Validate(res, planned.Row, parentField)
            For Each rel In res.Relations.Values.Where(Function(r) r.Many)
                Dim children = TryCast(item.Properties.FirstOrDefault(Function(p) String.Equals(p.Name, rel.Name, StringComparison.OrdinalIgnoreCase))?.Value, JArray)
                If children IsNot Nothing AndAlso children.Count > 0 Then
                    planned.Children.Add(Tuple.Create(rel, Plan(Resources(rel.Target), children, Nothing, rel.Field)))
                End If
            Next
            plans.Add(planned)
        Next
        Return plans
    End Function

    Private Sub Validate(res As Resource, row As JObject, parentField As String)
        For Each rel In res.Relations.Values.Where(Function(r) Not r.Many AndAlso r.Field <> parentField)
            Dim fk = ToInt(row(rel.Field))
            If fk > 0 AndAlso Resources(rel.Target).Find(fk) Is Nothing Then
                Throw New ApiException(400, $"{res.Name}: {rel.Field} {fk} does not exist.")
            End If
            If rel.Required AndAlso fk <= 0 Then Throw New ApiException(400, $"{res.Name}: {rel.Field} is required (got {fk}).")
        Next
        If res.ParentType IsNot Nothing Then
            Dim field = Resource("UserDefinedFields").Find(ToInt(row("UserDefinedFieldID")))
            If field Is Nothing OrElse Not String.Equals(CStr(field("ParentType")), res.ParentType, StringComparison.OrdinalIgnoreCase) Then
                Throw New ApiException(400, $"User-defined field {ToInt(row("UserDefinedFieldID"))} belongs to {field?("ParentType")} records, not to {res.ParentType} records.")
            End If
        End If
    End Sub

    ''' <summary>Applies planned rows: new records get the next key. Returns the stored records.</summary>
    Function Commit(res As Resource, plans As List(Of PlannedRow), Optional parentField As String = Nothing, Optional parentId As Integer = 0) As List(Of JObject)
        Dim saved As New List(Of JObject)
        For Each planned In plans
            If parentField IsNot Nothing Then planned.Row(parentField) = parentId
            Dim row As JObject
            If planned.Existing Is Nothing Then
                planned.Row(res.Key) = res.NextId()
                res.Add(planned.Row)
                row = planned.Row
            Else
                For Each p In planned.Row.Properties
                    planned.Existing(p.Name) = p.Value
                Next
                row = planned.Existing
            End If
            For Each child In planned.Children
                Commit(Resources(child.Item1.Target), child.Item2, child.Item1.Field, res.IdOf(row))
            Next
            saved.Add(row)
        Next
        Return saved
    End Function
#End Region
End Class
