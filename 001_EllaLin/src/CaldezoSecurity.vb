Imports Newtonsoft.Json
Imports RenriBex

''' <summary>
''' The signed-in user: token, credentials for refreshing it, and the user's privileges, which are
''' kept in Rent Manager as the user's user-defined values, one field per privilege named as the
''' privilege, holding "True" or "False".
''' </summary>
Public Class CaldezoSecurity
    Inherits RenriBex.Security

    Public Property APIToken As String
    Public Property UsingPartnerToken As Boolean
    Public Property CurrentUserName As String
    Public Property CurrentPassword As String
    Public Property CurrentUserID As Integer
    Public Property UserPrivileges As New UserPrivilegeModel

    Public Async Function AuthenticateRentManagerUserAsync(RestURL As String, LocationID As Integer, UserName As String, Password As String) As Task(Of String)
        Dim rmAPIHelper As New RentManagerAPIHelper
        Return Await rmAPIHelper.AuthorizeUserAsync(RestURL, New RentManagerUserAuthorizationModel With {
                                                        .UserName = UserName,
                                                        .Password = Password,
                                                        .LocationID = LocationID})
    End Function

    ''' <summary>
    ''' Reads the privileges of CurrentUserID into UserPrivileges. A privilege with no field or no
    ''' stored value is False.
    ''' </summary>
    Public Function LoadPrivileges(RestURL As String, APIToken As String) As PFDataResponse
        UserPrivileges = New UserPrivilegeModel
        Dim fieldsResponse As PFDataResponse(Of UserDefinedFields) = GetPrivilegeFields(RestURL, APIToken)
        If fieldsResponse.ReturnCode <> 0 Then Return fieldsResponse

        Dim rmUsers As New Users
        For Each field As UserDefinedFields In fieldsResponse.ValueListOrEmpty()
            Dim valueResponse As PFDataResponse = rmUsers.GetUserDefinedValue(RestURL, APIToken, CurrentUserID, field.UserDefinedFieldID)
            If valueResponse.ReturnCode <> 0 Then Return valueResponse
            Dim values = JsonConvert.DeserializeObject(Of List(Of UserDefinedFields.UserDefinedValue))(valueResponse.ReturnDataAsJSON)
            Dim stored As UserDefinedFields.UserDefinedValue = values?.FirstOrDefault()
            PrivilegeProperty(field.Name).SetValue(UserPrivileges, stored IsNot Nothing AndAlso String.Equals(stored.Value, "True", StringComparison.OrdinalIgnoreCase))
        Next
        Return fieldsResponse
    End Function

    ''' <summary>
    ''' Stores UserPrivileges as the privileges of the user, updating the values the user has and
    ''' adding the others.
    ''' </summary>
    Public Function SavePrivileges(RestURL As String, APIToken As String, UserID As Integer) As PFDataResponse
        Dim fieldsResponse As PFDataResponse(Of UserDefinedFields) = GetPrivilegeFields(RestURL, APIToken)
        If fieldsResponse.ReturnCode <> 0 Then Return fieldsResponse
        Dim missing = PrivilegeProperties().Select(Function(p) p.Name).Except(fieldsResponse.ValueListOrEmpty().Select(Function(f) f.Name)).ToList()
        If missing.Count > 0 Then
            Return New PFDataResponse With {.ReturnCode = PFDataResponse.ReturnCodes.ParameterNotValid,
                                            .ErrorMessage = "Rent Manager has no user-defined field for: " & String.Join(", ", missing)}
        End If

        Dim rmUsers As New Users
        Dim udvs As New List(Of UserDefinedFields.UserDefinedValue)
        For Each field As UserDefinedFields In fieldsResponse.ValueListOrEmpty()
            Dim valueResponse As PFDataResponse = rmUsers.GetUserDefinedValue(RestURL, APIToken, UserID, field.UserDefinedFieldID)
            If valueResponse.ReturnCode <> 0 Then Return valueResponse
            Dim stored As UserDefinedFields.UserDefinedValue = JsonConvert.DeserializeObject(Of List(Of UserDefinedFields.UserDefinedValue))(valueResponse.ReturnDataAsJSON)?.FirstOrDefault()
            udvs.Add(New UserDefinedFields.UserDefinedValue With {
                     .UserDefinedFieldID = field.UserDefinedFieldID,
                     .UserDefinedValueID = If(stored Is Nothing, RentManagerAPIHelper.RMNullValue, stored.UserDefinedValueID),
                     .ParentID = UserID,
                     .Value = CBool(PrivilegeProperty(field.Name).GetValue(UserPrivileges)).ToString()})
        Next
        Return rmUsers.SetUserDefinedValues(RestURL, APIToken, udvs)
    End Function

    ''' <summary>
    ''' The user fields named as a privilege.
    ''' </summary>
    Private Function GetPrivilegeFields(RestURL As String, APIToken As String) As PFDataResponse(Of UserDefinedFields)
        Dim response As PFDataResponse(Of UserDefinedFields) = New UserDefinedFields().GetUserDefinedFields(RestURL, APIToken, New UserDefinedFields.GetUserDefinedFieldParams With {.ParentType = "User"})
        response.ValueList = response.ValueListOrEmpty().Where(Function(f) PrivilegeProperty(f.Name) IsNot Nothing).ToList()
        Return response
    End Function

    Private Shared Function PrivilegeProperties() As Reflection.PropertyInfo()
        Return GetType(UserPrivilegeModel).GetProperties()
    End Function

    Private Shared Function PrivilegeProperty(Name As String) As Reflection.PropertyInfo
        Return PrivilegeProperties().FirstOrDefault(Function(p) p.Name = Name)
    End Function

End Class
