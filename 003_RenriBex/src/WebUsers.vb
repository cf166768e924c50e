' Represents a web user with a nested list of linked accounts, and either searches for users or
' creates one through RentManagerAPIHelper. GetWebUsers turns a GetWebUserParms into a
' semicolon-separated filter, a comma-separated field list and an optional embed of the accounts,
' then posts them to the search route and returns the typed response. Create serializes the
' current instance, accounts list included, and posts it with a save option that controls the
' registration email. The two methods share no state beyond the object's own properties.
Imports System.Collections.Generic
Imports Newtonsoft.Json

Public Class WebUsers

#Region "Enums"


    ''' <summary>
    ''' Search criteria for GetWebUsers. A null or empty ID list is left out of the filter, as is a
    ''' null or empty email, and when both are set they are joined into one expression.
    ''' </summary>
    Public Class GetWebUserParms

        Public Property WebUserIDs As List(Of Integer)
        Public Property EmailAddress As String

        Public Property IncludeWebUserAccounts As Boolean

    End Class


#End Region 'Enums

#Region "Fields"
    Private _WebUserID As Integer
    Private _UserName As String
    Private _EmailAddress As String
    Private _FirstName As String
    Private _LastName As String
    Private _Name As String
    Private _CreateDate As Date
    Private _FailedLogins As Integer
    Private _IsPasswordReset As Boolean
    Private _IsVerifiedEmail As Boolean
    Private _LastSuccessfulLogin As Date
    Private _LastFailedLogin As Date
    Private _LastLockout As Date
    Private _LastLogout As Date
    Private _UserNameIsVerified As Boolean
    ''' <summary>
    ''' Starts as an empty list, so callers can add accounts without a null check and Create writes
    ''' an empty array. The setter can still replace it with Nothing.
    ''' </summary>
    Private _WebUserAccounts As New List(Of WebUserAccounts)
#End Region 'Fields


#Region "Properties"
    Public Property WebUserID As Integer
        Set(value As Integer)
            _WebUserID = value
        End Set
        Get
            Return _WebUserID
        End Get
    End Property
    Public Property UserName As String
        Set(value As String)
            _UserName = value
        End Set
        Get
            Return _UserName
        End Get
    End Property
    Public Property EmailAddress As String
        Set(value As String)
            _EmailAddress = value
        End Set
        Get
            Return _EmailAddress
        End Get
    End Property
    Public Property FirstName As String
        Set(value As String)
            _FirstName = value
        End Set
        Get
            Return _FirstName
        End Get
    End Property
    Public Property LastName As String
        Set(value As String)
            _LastName = value
        End Set
        Get
            Return _LastName
        End Get
    End Property
    Public Property Name As String
        Set(value As String)
            _Name = value
        End Set
        Get
            Return _Name
        End Get
    End Property
    Public Property CreateDate As Date
        Set(value As Date)
            _CreateDate = value
        End Set
        Get
            Return _CreateDate
        End Get
    End Property
    Public Property FailedLogins As Integer
        Set(value As Integer)
            _FailedLogins = value
        End Set
        Get
            Return _FailedLogins
        End Get
    End Property
    Public Property IsPasswordReset As Boolean
        Set(value As Boolean)
            _IsPasswordReset = value
        End Set
        Get
            Return _IsPasswordReset
        End Get
    End Property
    Public Property IsVerifiedEmail As Boolean
        Set(value As Boolean)
            _IsVerifiedEmail = value
        End Set
        Get
            Return _IsVerifiedEmail
        End Get
    End Property
    Public Property LastSuccessfulLogin As Date
        Set(value As Date)
            _LastSuccessfulLogin = value
        End Set
        Get
            Return _LastSuccessfulLogin
        End Get
    End Property
    Public Property LastFailedLogin As Date
        Set(value As Date)
            _LastFailedLogin = value
        End Set
        Get
            Return _LastFailedLogin
        End Get
    End Property
    Public Property LastLockout As Date
        Set(value As Date)
            _LastLockout = value
        End Set
        Get
            Return _LastLockout
        End Get
    End Property
    Public Property LastLogout As Date
        Set(value As Date)
            _LastLogout = value
        End Set
        Get
            Return _LastLogout
        End Get
    End Property
    Public Property UserNameIsVerified As Boolean
        Set(value As Boolean)
            _UserNameIsVerified = value
        End Set
        Get
            Return _UserNameIsVerified
        End Get
    End Property
    Public Property WebUserAccounts As List(Of WebUserAccounts)
        Set(value As List(Of WebUserAccounts))
            _WebUserAccounts = value
        End Set
        Get
            Return _WebUserAccounts
        End Get
    End Property
#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Passing Nothing for Parms throws on the first check. Any other input produces a request,
    ''' even when neither filter is set.
    ''' </summary>
    Public Function GetWebUsers(RestURL As String, APIToken As String, Parms As GetWebUserParms) As PFDataResponse(Of WebUsers)

        Dim FilterWebUserIDs As String = String.Empty
        Dim FilterEmailAddress As String = String.Empty
        Dim FilterExpression As String
        Dim FieldString As String
        Dim EmbedString As String
        Dim SortString As String

        If Parms.WebUserIDs IsNot Nothing AndAlso Parms.WebUserIDs.Count > 0 Then
            ' Example: IDs 3 and 7 give WebUserID,in,(3,7); where the trailing semicolon separates
            ' clauses.
            FilterWebUserIDs = "WebUserID,in,(" & String.Join(",", Parms.WebUserIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
        End If
        If Parms.EmailAddress IsNot Nothing AndAlso Parms.EmailAddress.Length > 0 Then
            FilterEmailAddress = String.Format("EmailAddress,eq,{0};", Parms.EmailAddress)
        End If

        ' Only the last separator is trimmed. Both filters give
        ' WebUserID,in,(3,7);EmailAddress,eq,x, and neither gives an empty expression.
        FilterExpression = (FilterWebUserIDs & FilterEmailAddress).TrimEnd(";"c)

        ' The trailing comma is always trimmed. It comes after WebUserID when accounts are
        ' excluded, and after the nested account list's closing parenthesis when they are
        ' included.
        FieldString = ("CreateDate,EmailAddress,FailedLogins,FirstName,IsPasswordReset,IsVerifiedEmail,LastFailedLogin,LastLockout,LastLogout,LastName,LastSuccessfulLogin,Name,UserName,UserNameIsVerified,WebUserID," &
                    If(Parms.IncludeWebUserAccounts, "WebUserAccounts(WebUserAccountID,AccountID,DisplayID,Nickname,IsDefault,IsEnabled,CreateDate,AccountType),", String.Empty)
                    ).TrimEnd(","c)

        ' Gives WebUserAccounts when accounts are requested and an empty string otherwise. The
        ' same flag drives this embed and the nested field list above, so the two stay in step.
        EmbedString = If(Parms.IncludeWebUserAccounts, "WebUserAccounts,", String.Empty).TrimEnd(","c)
        SortString = String.Empty

        Dim APIParms As String = "/WebUsers/Search"
        Dim RmApiParms As New RentManagerAPIHelper.GetOptionsModel
        RmApiParms.Embeds = EmbedString
        RmApiParms.FilterExpression = FilterExpression
        RmApiParms.Fields = FieldString
        RmApiParms.PageNumber = -1
        RmApiParms.PageSize = -1

        Dim RMAPI As New RentManagerAPIHelper()
        ' The search is sent as a POST carrying the options model, and the helper's generic
        ' overload returns the PFDataResponse(Of WebUsers) directly.
        Return RMAPI.PostRentManagerData(Of WebUsers)(RestURL, APIToken, APIParms, RmApiParms)

    End Function

    ''' <summary>
    ''' Nothing here checks WebUserID or any other property first, so any instance can be posted,
    ''' including one returned by GetWebUsers.
    ''' </summary>
    Public Function Create(RestURL As String, APIToken As String, Optional SendRegistrationEmail As Boolean = True) As PFDataResponse

        Dim RMAPI As New RentManagerAPIHelper()
        Dim resp As New PFDataResponse
        ' Boolean.ToString yields True or False, so the default gives
        ' /WebUsers?saveOptions=SendRegistrationEmail,True.
        Dim APIParms As String = String.Format("/WebUsers?saveOptions=SendRegistrationEmail,{0}", SendRegistrationEmail.ToString())
        Dim JSONString As String
        Dim JSON As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
        'In Rent Manager, set Date Time Zone Handling to Unspecifed so that Date values are not converted to UTC
        JSON.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified
        ' Every public property is written, including WebUserID, unset Date fields as
        ' Date.MinValue and WebUserAccounts as a nested array.
        JSONString = JsonConvert.SerializeObject(Me, JSON)

        Dim RmAPIResp As RMAPIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, APIParms, JSONString)
        ' The raw RMAPIResponse goes to ProcessRMAPIError with False, the same call
        ' EditViolationStages makes, and the non-generic response is returned.
        resp.ProcessRMAPIError(RmAPIResp, False)
        Return resp

    End Function


#End Region 'Methods

End Class
