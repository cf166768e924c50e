' Groups plain data classes nested inside Tenants: a balance row for a balance-due report, one
' transaction line of a tenant register, and a set of filter options for fetching tenants. None of
' them holds logic; each only carries values that other code sets and reads. Tenants and the
' report classes are Partial, so other declarations can add to them.
Partial Public Class Tenants
    Partial Public Class TenantModelForBalanceDueReport
        Partial Public Class TenantBalanceModel
            Private _CustomerID As Integer
            Private _EntityID As Integer
            Private _SubEntitiesSubEntityID As Integer
            Private _Balance As Decimal

            Public Property CustomerID As Integer
                Get
                    Return _CustomerID
                End Get
                Set(value As Integer)
                    _CustomerID = value
                End Set
            End Property
            Public Property EntityID As Integer
                Get
                    Return _EntityID
                End Get
                Set(value As Integer)
                    _EntityID = value
                End Set
            End Property
            Public Property SubEntitiesSubEntityID As Integer
                Get
                    Return _SubEntitiesSubEntityID
                End Get
                Set(value As Integer)
                    _SubEntitiesSubEntityID = value
                End Set
            End Property
            Public Property Balance As Decimal
                Get
                    Return _Balance
                End Get
                Set(value As Decimal)
                    _Balance = value
                End Set
            End Property
        End Class
    End Class
    Public Class TenantRegisterModel
        Property ID As Integer
        Property PropertyID As Integer
        Property AccountID As Integer
        Property TransactionDate As Date
        Property TransactionType As String
        Property Amount As Decimal
        Property Comment As String
        Property Description As String
        ''' <summary>
        ''' RunningTotal is stored as given; nothing here derives it from Amount.
        ''' </summary>
        Property RunningTotal As Decimal
        Property UnitID As Integer
        Property Reference As String
        Property InvoiceID As Integer
        Property CreateDate As Date
    End Class
    Public Class GetTenantsParameters
        ''' <summary>
        ''' The list properties have no initializer, so each is Nothing until a caller assigns a
        ''' list.
        ''' </summary>
        Public Property PropertyIDs As List(Of Integer)
        ''' <summary>
        ''' Both create-date bounds start at Date.MinValue because Date is a value type and cannot
        ''' be Nothing.
        ''' </summary>
        Public Property FromCreateDate As Date = Date.MinValue
        Public Property ToCreateDate As Date = Date.MinValue
        Public Property TenantIDs As List(Of Integer)
        Public Property TenantDisplayIDs As List(Of Integer)
        Public Property IncludeAddressInfo As Boolean
        Public Property IncludePropertyInfo As Boolean
        Public Property IncludeCashPayUser As Boolean
        Public Property Statuses As List(Of String)
    End Class

End Class
