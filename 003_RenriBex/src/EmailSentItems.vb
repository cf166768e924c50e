''' <summary>
''' Models sent email records and queries them through RentManagerAPIHelper. GetEmailSentItems turns
''' a GetEmailSentItemsParms into three strings (a semicolon-separated filter, a field list and an
''' embed list) and posts them to /EmailSentItems/Search with PostRentManagerData. Recipients and
''' the creating user are requested only when the matching Include flags are set. Their field and
''' embed names match the ToEmailContacts and CreateUser properties, whose recipient entries are
''' EmailSentItemRecipientModel objects.
''' </summary>
Public Class EmailSentItems
    Public Property EmailSentItemID As Integer
    Public Property FromAddress As String
    Public Property Subject As String
    Public Property EmailSentDate As Date
    Public Property MessageBody As String
    Public Property DisplayName As String
    Public Property IsOutgoing As Boolean
    Public Property IsHTML As Boolean
    Public Property ToEmailContacts As List(Of EmailSentItemRecipientModel)
    Public Property CreateUser As Users

    Public Class GetEmailSentItemsParms
        Public Property EmailSentItemIDs As List(Of Integer)
        Public Property ToEmailContactsParentTypes As List(Of String)
        Public Property ToEmailContactsParentIDs As List(Of Integer)
        ''' <summary>
        ''' Nothing for a Date is Date.MinValue, which GetEmailSentItems treats as "no bound", so an
        ''' unset date adds no filter.
        ''' </summary>
        Public Property FromEmailSentDate As Date = Nothing
        Public Property ToEmailSentDate As Date = Nothing

        Public Property IncludeToEmailContacts As Boolean
        Public Property IncludeCreateUser As Boolean
    End Class

    Public Function GetEmailSentItems(ByVal RestURL As String, ByVal APIToken As String, ByVal Parms As GetEmailSentItemsParms) As PFDataResponse(Of EmailSentItems)

        Dim EmailSentItemsFilterExpression As String = String.Empty
        If Parms.EmailSentItemIDs IsNot Nothing AndAlso Parms.EmailSentItemIDs.Count > 0 Then
            ' IDs {3,7} produce "EmailSentItemID,in,(3,7);". A null or empty list adds no
            ' condition.
            EmailSentItemsFilterExpression = $"EmailSentItemID,in,({String.Join(",", Parms.EmailSentItemIDs.Select(Function(x) x.ToString).ToArray())});"
        End If

        Dim FromEmailSentDateFilterExpression As String = String.Empty
        If Parms.FromEmailSentDate <> Nothing Then
            FromEmailSentDateFilterExpression = $"EmailSentDate,ge,{Parms.FromEmailSentDate.ToString("yyyy-MM-dd")};"
        End If

        Dim ToEmailSentDateFilterExpression As String = String.Empty
        If Parms.ToEmailSentDate <> Nothing Then
            ' The end date is inclusive: a ToEmailSentDate of day D becomes "lt D+1", so items
            ' sent at any time on D still match. Date.MaxValue would make AddDays throw
            ' ArgumentOutOfRangeException.
            ToEmailSentDateFilterExpression = $"EmailSentDate,lt,{Parms.ToEmailSentDate.AddDays(1).ToString("yyyy-MM-dd")};"
        End If

        Dim ToEmailContactsParentTypeFilterExpression As String = String.Empty
        If Parms.ToEmailContactsParentTypes IsNot Nothing AndAlso Parms.ToEmailContactsParentTypes.Count > 0 Then
            ' Type names are inserted as given, without quoting or escaping.
            ToEmailContactsParentTypeFilterExpression = $"ToEmailContacts.ParentType,in,({String.Join(",", Parms.ToEmailContactsParentTypes.Select(Function(x) x).ToArray())});"
        End If

        Dim ToEmailContactsParentIDFilterExpression As String = String.Empty
        If Parms.ToEmailContactsParentIDs IsNot Nothing AndAlso Parms.ToEmailContactsParentIDs.Count > 0 Then
            ToEmailContactsParentIDFilterExpression = $"ToEmailContacts.ParentID,in,({String.Join(",", Parms.ToEmailContactsParentIDs.Select(Function(x) x.ToString).ToArray())});"
        End If

        ' Each set condition ends in ";", so trimming the last one leaves them joined by
        ' semicolons. With IDs {3,7} and a from date set, the result is
        ' "EmailSentItemID,in,(3,7);EmailSentDate,ge,yyyy-MM-dd". No parameters give an empty
        ' filter.
        Dim FilterExpression As String = $"{EmailSentItemsFilterExpression}{FromEmailSentDateFilterExpression}{ToEmailSentDateFilterExpression}{ToEmailContactsParentTypeFilterExpression}{ToEmailContactsParentIDFilterExpression}".TrimEnd(";"c)

        ' The eight scalar fields are always requested, and each related object adds a
        ' parenthesized sub-field list. The trailing comma left by the last part, or by IsHTML
        ' when neither flag is set, is trimmed.
        Dim Fields As String = $"EmailSentItemID,FromAddress,Subject,EmailSentDate,MessageBody,DisplayName,IsOutgoing,IsHTML,{If(Parms.IncludeToEmailContacts, "ToEmailContacts(EmailSentItemRecipientID,EmailSentItemID,ParentType,ParentID,EmailAddress,IsTo,IsCc,IsBcc),", String.Empty)}{If(Parms.IncludeCreateUser, "CreateUser(UserID,Username,Lastname,Firstname,Email),", String.Empty)}".TrimEnd(","c)

        ' Embeds must name the same related objects listed in Fields, so both are driven by the
        ' same two flags.
        Dim Embeds As String = $"{If(Parms.IncludeToEmailContacts, "ToEmailContacts,", String.Empty)}{If(Parms.IncludeCreateUser, "CreateUser,", String.Empty)}".TrimEnd(","c)

        Dim EndPoint As String = $"/EmailSentItems/Search"

        Dim GetOptions As New RentManagerAPIHelper.GetOptionsModel() With {.Embeds = Embeds, .FilterExpression = FilterExpression, .Fields = Fields, .PageNumber = -1, .PageSize = -1}

        Dim api As New RentManagerAPIHelper()
        Dim resp As PFDataResponse(Of EmailSentItems) = api.PostRentManagerData(Of EmailSentItems)(RestURL, APIToken, EndPoint, GetOptions)

        Return resp

    End Function


    Public Class EmailSentItemRecipientModel
        Public Property EmailSentItemRecipientID As String
        Public Property EmailSentItemID As String
        Public Property ParentType As String
        Public Property ParentID As Integer
        Public Property ParentName As String
        Public Property EmailAddress As String
        Public Property IsTo As Boolean
        Public Property IsCc As Boolean
        Public Property IsBcc As Boolean
    End Class

End Class
