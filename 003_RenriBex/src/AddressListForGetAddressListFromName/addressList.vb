' These three classes form a read-only-shaped tree of plain data holders with no behaviour of
' their own. An addressLists object carries a status, a count and a collection of list entries,
' and each list carries its identity, last update time, mapping id and one statistics object of
' per-category counters. Every class has a public parameterless constructor and public read/write
' properties, which is what XmlSerializer and similar serializers need in order to fill them.
Namespace AddressListForGetAddressListFromName

    ''' <summary>
    ''' Top of the tree; count is stored as given and is not kept in step with lists.Count by
    ''' anything here.
    ''' </summary>
    Public Class addressLists
        Private _status As Integer
        Private _count As Integer
        ''' <summary>
        ''' Starts as Nothing, so lists stays Nothing until a caller or serializer assigns it; check
        ''' before iterating.
        ''' </summary>
        Private _lists As List(Of list)

        Public Property status As Integer
            Get
                Return _status
            End Get
            Set(ByVal value As Integer)
                _status = value
            End Set
        End Property

        Public Property count As Integer
            Get
                Return _count
            End Get
            Set(ByVal value As Integer)
                _count = value
            End Set
        End Property

        Public Property lists As List(Of list)
            Get
                Return _lists
            End Get
            Set(ByVal value As List(Of list))
                _lists = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Inside this namespace a bare list means this class, while List(Of ...) still resolves to the
    ''' generic collection because VB treats names with different type-parameter counts as distinct
    ''' types.
    ''' </summary>
    Public Class list

        Private _name As String
        Private _id As Integer
        ''' <summary>
        ''' Left unset, this holds Date.MinValue rather than Nothing, since Date is a value type.
        ''' </summary>
        Private _lastUpdated As Date
        Private _mappingId As Integer
        ''' <summary>
        ''' Nothing until assigned, so reading statistics.total on a fresh list throws
        ''' NullReferenceException.
        ''' </summary>
        Private _statistics As statistics

        Public Property name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property id As Integer
            Get
                Return _id
            End Get
            Set(ByVal value As Integer)
                _id = value
            End Set
        End Property

        Public Property lastUpdated As Date
            Get
                Return _lastUpdated
            End Get
            Set(ByVal value As Date)
                _lastUpdated = value
            End Set
        End Property
        Public Property mappingId As Integer
            Get
                Return _mappingId
            End Get
            Set(ByVal value As Integer)
                _mappingId = value
            End Set
        End Property
        Public Property statistics As statistics
            Get
                Return _statistics
            End Get
            Set(ByVal value As statistics)
                _statistics = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Each counter is an independent Integer defaulting to 0; total is not computed from the other
    ''' fields, so a holder can carry counts that do not add up.
    ''' </summary>
    Public Class statistics

        Private _total As Integer
        Private _standard As Integer
        Private _nonstandard As Integer
        Private _international As Integer
        Private _guaranteedDelivery As Integer
        Private _notGuaranteedDelivery As Integer
        Private _noService As Integer
        Private _nonmailable As Integer

        Public Property total As Integer
            Get
                Return _total
            End Get
            Set(ByVal value As Integer)
                _total = value
            End Set
        End Property
        Public Property standard As Integer
            Get
                Return _standard
            End Get
            Set(ByVal value As Integer)
                _standard = value
            End Set
        End Property
        Public Property nonstandard As Integer
            Get
                Return _nonstandard
            End Get
            Set(ByVal value As Integer)
                _nonstandard = value
            End Set
        End Property
        Public Property international As Integer
            Get
                Return _international
            End Get
            Set(ByVal value As Integer)
                _international = value
            End Set
        End Property
        Public Property guaranteedDelivery As Integer
            Get
                Return _guaranteedDelivery
            End Get
            Set(ByVal value As Integer)
                _guaranteedDelivery = value
            End Set
        End Property
        Public Property notGuaranteedDelivery As Integer
            Get
                Return _notGuaranteedDelivery
            End Get
            Set(ByVal value As Integer)
                _notGuaranteedDelivery = value
            End Set
        End Property
        Public Property noService As Integer
            Get
                Return _noService
            End Get
            Set(ByVal value As Integer)
                _noService = value
            End Set
        End Property
        Public Property nonmailable As Integer
            Get
                Return _nonmailable
            End Get
            Set(ByVal value As Integer)
                _nonmailable = value
            End Set
        End Property

    End Class

End Namespace
