''' <summary>
''' Signs a user in to Rent Manager and looks up a user's ID.
''' </summary>
Public Class Security

    ''' <summary>
    ''' Returns the API token for the user at the location, or "" when the service refuses the
    ''' user name, password or location. A failure to reach the service throws.
    ''' </summary>
    Public Function AuthenticateRentManagerUser(RestURL As String, LocationID As Integer, UserName As String, Password As String) As String
        Dim rmAPIHelper As New RentManagerAPIHelper
        Return rmAPIHelper.AuthorizeUser(RestURL, New RentManagerUserAuthorizationModel With {
                                             .UserName = UserName,
                                             .Password = Password,
                                             .LocationID = LocationID})
    End Function

    ''' <summary>
    ''' Returns the UserID of the user with this user name, or RentManagerAPIHelper.RMNullValue
    ''' when there is none.
    ''' </summary>
    Public Function GetUserIDForUserName(RestURL As String, APIToken As String, UserName As String) As Integer
        Dim rmUsers As New Users
        Dim usersResponse As PFDataResponse(Of Users) = rmUsers.GetUsers(RestURL, APIToken, New Users.UserFilterParameters With {
                                                                              .Usernames = New List(Of String) From {UserName}})
        Dim user As Users = usersResponse.ValueListOrEmpty().FirstOrDefault(Function(x) String.Equals(x.Username, UserName, StringComparison.OrdinalIgnoreCase))
        Return If(user Is Nothing, RentManagerAPIHelper.RMNullValue, user.UserID)
    End Function

End Class
