''' <summary>
''' Plain data holder for one account linked to a web user, with each property backed by a private
''' field and no logic of its own. WebUsers keeps a list of these. GetWebUsers requests them as an
''' embedded field list whose names match these properties, and Create serializes them back out as
''' part of the parent user.
''' </summary>
Public Class WebUserAccounts

#Region "Fields"
    Private _WebUserAccountID As Integer
    ''' <summary>
    ''' WebUserID is the only property not named in the embedded field list that GetWebUsers
    ''' requests, so that search does not ask for it.
    ''' </summary>
    Private _WebUserID As Integer
    Private _AccountID As Integer
    Private _DisplayID As Integer
    Private _Nickname As String
    Private _IsDefault As Boolean
    Private _IsEnabled As Boolean
    ''' <summary>
    ''' CreateDate is a Date value type, so it is Date.MinValue until set, and that value is what
    ''' serialization writes for an unset date.
    ''' </summary>
    Private _CreateDate As Date
    Private _AccountType As String
#End Region 'Fields


#Region "Properties"
    Public Property WebUserAccountID As Integer
        Set(value As Integer)
            _WebUserAccountID = value
        End Set
        Get
            Return _WebUserAccountID
        End Get
    End Property
    Public Property WebUserID As Integer
        Set(value As Integer)
            _WebUserID = value
        End Set
        Get
            Return _WebUserID
        End Get
    End Property
    Public Property AccountID As Integer
        Set(value As Integer)
            _AccountID = value
        End Set
        Get
            Return _AccountID
        End Get
    End Property
    Public Property DisplayID As Integer
        Set(value As Integer)
            _DisplayID = value
        End Set
        Get
            Return _DisplayID
        End Get
    End Property
    Public Property Nickname As String
        Set(value As String)
            _Nickname = value
        End Set
        Get
            Return _Nickname
        End Get
    End Property
    Public Property IsDefault As Boolean
        Set(value As Boolean)
            _IsDefault = value
        End Set
        Get
            Return _IsDefault
        End Get
    End Property
    Public Property IsEnabled As Boolean
        Set(value As Boolean)
            _IsEnabled = value
        End Set
        Get
            Return _IsEnabled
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
    Public Property AccountType As String
        Set(value As String)
            _AccountType = value
        End Set
        Get
            Return _AccountType
        End Get
    End Property
#End Region 'Properties

End Class
