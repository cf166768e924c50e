' Models a lease renewal, with its parent lease and user-defined values, and looks up renewals for
' a set of leases. GetLeaseRenewalsForLeases turns the lease list into an "in" filter on
' ParentLeaseID, asks only for renewal and parent IDs, and sends a GET through
' RentManagerAPIHelper. The result comes back as a PFDataResponse whose error state is set by
' ProcessRMAPIError.
Imports Newtonsoft
Imports Newtonsoft.Json

Public Class LeaseRenew
    Private _LeaseRenewalID As Integer
    Private _ParentLeaseID As Integer
    Private _UnitID As Integer
    Private _LeaseTermID As Integer
    Private _SignDate As Date
    Private _StartDate As Date
    Private _EndDate As Date
    Private _CreateDate As Date
    ''' <summary>
    ''' ParentLease and UserDefinedValues start as new instances, so on a fresh object they are
    ''' non-Nothing until a caller assigns Nothing.
    ''' </summary>
    Private _ParentLease As New Leases
    Private _UserDefinedValues As New List(Of UserDefinedFields)
    Public Property LeaseRenewalID() As Integer
        Get
            Return _LeaseRenewalID
        End Get
        Set(ByVal value As Integer)
            _LeaseRenewalID = value
        End Set
    End Property
    Public Property ParentLeaseID() As Integer
        Get
            Return _ParentLeaseID
        End Get
        Set(ByVal value As Integer)
            _ParentLeaseID = value
        End Set
    End Property
    Public Property UnitID() As Integer
        Get
            Return _UnitID
        End Get
        Set(ByVal value As Integer)
            _UnitID = value
        End Set
    End Property
    Public Property LeaseTermID() As Integer
        Get
            Return _LeaseTermID
        End Get
        Set(ByVal value As Integer)
            _LeaseTermID = value
        End Set
    End Property
    Public Property SignDate() As Date
        Get
            Return _SignDate
        End Get
        Set(ByVal value As Date)
            _SignDate = value
        End Set
    End Property
    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal value As Date)
            _StartDate = value
        End Set
    End Property
    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal value As Date)
            _EndDate = value
        End Set
    End Property
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            _CreateDate = value
        End Set
    End Property
    Public Property ParentLease() As Leases
        Get
            Return _ParentLease
        End Get
        Set(ByVal value As Leases)
            _ParentLease = value
        End Set
    End Property
    Public Property UserDefinedValues As List(Of UserDefinedFields)
        Get
            Return _UserDefinedValues
        End Get
        Set(value As List(Of UserDefinedFields))
            _UserDefinedValues = value
        End Set
    End Property
    ''' <summary>
    ''' Only LeaseRenewalID and ParentLeaseID are requested, so the other renewal fields are not
    ''' part of the request.
    ''' </summary>
    Public Function GetLeaseRenewalsForLeases(ByVal RestURL As String,
                                 ByVal APIToken As String,
                                 ByVal LeaseList As List(Of Leases)) As PFDataResponse


        Dim rmapi As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        Dim dt As New DataTable

        ' The text from Leases.ConvertLeaseListToString goes inside the parentheses of the "in"
        ' clause. If it returns "10,11", the path is
        ' "/LeaseRenewals/Search?filterExpression=ParentLeaseID,in,(10,11)&fields=LeaseRenewalID,ParentLeaseID".
        Dim ActionURL As String = "/LeaseRenewals/Search?filterExpression=ParentLeaseID,in,(" & RenriBex.Leases.ConvertLeaseListToString(LeaseList) & ")&fields=LeaseRenewalID,ParentLeaseID"

        ' This untyped GetRentManagerData overload returns the raw RMAPIResponse rather than typed
        ' results.
        Dim rmresult As RMAPIResponse = rmapi.GetRentManagerData(RestURL, APIToken, ActionURL)
        ' The returned response carries what ProcessRMAPIError sets from rmresult.
        response.ProcessRMAPIError(rmresult, False)
        Return response
    End Function
End Class
