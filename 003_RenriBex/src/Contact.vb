''' <summary>
''' A contact of a tenant, prospect, owner or vendor, with its phone numbers and user-defined
''' values when they are embedded.
''' </summary>
Public Class Contact
    Public Property ContactID As Integer
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Email As String
    Public Property ParentID As Integer
    Public Property ParentType As String
    Public Property PhoneNumbers As New List(Of Object)
    Public Property UserDefinedValues As New List(Of UserDefinedFields.UserDefinedValue)

    Public Class GetContactsFilterParms
        Public Property ParentIDs As List(Of Integer)
        Public Property ParentTypes As List(Of RentManagerAPIHelper.EntityType)
        Public Property UserDefinedFieldIDs As List(Of Integer)
        Public Property IncludeUserDefinedValues As Boolean
    End Class

    ''' <summary>
    ''' Searches contacts by parent ID and parent type (EntityTypeTenant is sent as "Tenant"), and
    ''' by having a value for one of the user-defined fields. A list that is Nothing or empty adds
    ''' no clause.
    ''' </summary>
    Public Function GetContacts(RestURL As String, APIToken As String, Filter As GetContactsFilterParms) As PFDataResponse(Of Contact)
        Dim filterText As String = String.Empty
        If Filter.ParentIDs IsNot Nothing AndAlso Filter.ParentIDs.Count > 0 Then
            filterText &= "ParentID,in,(" & String.Join(",", Filter.ParentIDs) & ");"
        End If
        If Filter.ParentTypes IsNot Nothing AndAlso Filter.ParentTypes.Count > 0 Then
            filterText &= "ParentType,in,(" & String.Join(",", Filter.ParentTypes.Select(Function(x) x.ToString().Replace("EntityType", String.Empty))) & ");"
        End If
        If Filter.UserDefinedFieldIDs IsNot Nothing AndAlso Filter.UserDefinedFieldIDs.Count > 0 Then
            filterText &= "UserDefinedValues.UserDefinedFieldID,in,(" & String.Join(",", Filter.UserDefinedFieldIDs) & ");"
        End If

        Dim rmOptions As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = If(Filter.IncludeUserDefinedValues, "UserDefinedValues", String.Empty),
            .Fields = "ContactID,FirstName,LastName,Email,ParentID,ParentType" &
                      If(Filter.IncludeUserDefinedValues, ",UserDefinedValues(UserDefinedFieldID,UserDefinedValueID,ParentID,Name,Value)", String.Empty),
            .FilterExpression = filterText.TrimEnd(";"c),
            .PageNumber = -1,
            .PageSize = -1}

        Dim rmAPIHelper As New RentManagerAPIHelper
        Return rmAPIHelper.PostRentManagerData(Of Contact)(RestURL, APIToken, "/Contacts/Search", rmOptions)
    End Function
End Class
