''' <summary>
''' Holds one client's GL account link, with a vendor ID and a flag for a property management
''' company credit card, as four plain properties with no database code of their own.
''' </summary>
Public Class ClientGLAccount

#Region "Properties"

    ''' <summary>
    ''' Unset fields stay at their defaults, 0 for the IDs and False for the flag.
    ''' </summary>
    Private _ClientID As Integer
    Private _GLAccountID As Integer
    Private _VendorID As Integer
    Private _IsPropertyManagementCompanyCreditCard As Boolean

    Public Property ClientID() As Integer
        Get
            Return _ClientID
        End Get
        Set(ByVal Value As Integer)
            _ClientID = Value
        End Set
    End Property
    Public Property GLAccountID() As Integer
        Get
            Return _GLAccountID
        End Get
        Set(ByVal Value As Integer)
            _GLAccountID = Value
        End Set
    End Property
    Public Property VendorID() As Integer
        Get
            Return _VendorID
        End Get
        Set(ByVal Value As Integer)
            _VendorID = Value
        End Set
    End Property

    Public Property IsPropertyManagementCompanyCreditCard() As Boolean
        Get
            Return _IsPropertyManagementCompanyCreditCard
        End Get
        Set(ByVal Value As Boolean)
            _IsPropertyManagementCompanyCreditCard = Value
        End Set
    End Property
#End Region


End Class
