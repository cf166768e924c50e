' Models a journal entry with its detail lines and posts a batch of entries to the REST API. The
' caller fills Journal objects, including each Details list of JournalDetail lines, then calls
' CreateJournals. CreateJournals serializes the whole list as one JSON array and sends it in a
' single POST through RentManagerAPIHelper. CreateJournals reads no state from the instance it is
' called on; the result is whatever PFDataResponse.ProcessRMAPIError records from the API reply.
Imports System.Security.AccessControl
Imports Newtonsoft
Imports Newtonsoft.Json

Public Class Journal
    Private _JournalID As Integer
    Private _Basis As RentManagerAPIHelper.Basis
    Private _Reference As String
    Private _TransactionDate As DateTime
    Private _Amount As Decimal
    Private _Comment As String
    ''' <summary>
    ''' Not initialised, so Details is Nothing until set and is then serialized as a JSON null.
    ''' </summary>
    Private _Details As List(Of JournalDetail)
    Public Property JournalID As Integer
        Get
            Return _JournalID
        End Get
        Set(value As Integer)
            _JournalID = value
        End Set
    End Property
    Public Property Basis As RentManagerAPIHelper.Basis
        Get
            Return _Basis
        End Get
        Set(value As RentManagerAPIHelper.Basis)
            _Basis = value
        End Set
    End Property
    Public Property Reference As String
        Get
            Return _Reference
        End Get
        Set(value As String)
            _Reference = value
        End Set
    End Property
    Public Property TransactionDate As Date
        Get
            Return _TransactionDate
        End Get
        Set(value As Date)
            _TransactionDate = value
        End Set
    End Property
    Public Property Amount As Decimal
        Get
            Return _Amount
        End Get
        Set(value As Decimal)
            _Amount = value
        End Set
    End Property
    Public Property Comment As String
        Get
            Return _Comment
        End Get
        Set(value As String)
            _Comment = value
        End Set
    End Property
    Public Property Details As List(Of JournalDetail)
        Get
            Return _Details
        End Get
        Set(value As List(Of JournalDetail))
            _Details = value
        End Set
    End Property
    ''' <summary>
    ''' Sends every journal in one request. ReturnJournalDetails only adds "?embeds=Details" to the
    ''' path, giving "/Journals?embeds=Details". An empty list serializes to "[]" and is still
    ''' posted.
    ''' </summary>
    Public Function CreateJournals(ByVal RestURL As String,
                         ByVal APIToken As String,
                         ByVal Journals As List(Of Journal),
                         Optional ReturnJournalDetails As Boolean = False) As PFDataResponse
        Dim rmapi As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        Dim EmbedString As String = If(ReturnJournalDetails, "?embeds=Details", "")
        Dim ActionURL As String = "/Journals" & EmbedString
        Dim JsonSerializationSettings As New JsonSerializerSettings
        ' With Unspecified, Newtonsoft writes DateTime values without a time-zone offset and
        ' without converting them. A local TransactionDate at midnight therefore goes out as that
        ' same date and time, with no shift into another day.
        JsonSerializationSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified

        ' Property names serialize as declared. An entry looks like
        ' {"JournalID":0,"Basis":...,"Reference":...,"Details":[{"JournalDetailID":0,...}]}.
        Dim json As String = JsonConvert.SerializeObject(Journals, JsonSerializationSettings)

        ' The JSON string is the request body; the reply comes back as an RMAPIResponse.
        Dim rmresult As RMAPIResponse = rmapi.PostRentManagerData(RestURL, APIToken, ActionURL, json)
        ' Copies any error from rmresult into the returned response. The meaning of the False
        ' argument lies in PFDataResponse.
        response.ProcessRMAPIError(rmresult, False)
        Return response

    End Function
    ''' <summary>
    ''' One line of a journal, serialized inside its parent's Details array. From outside it is
    ''' referenced as Journal.JournalDetail.
    ''' </summary>
    Public Class JournalDetail
        Private _JournalDetailID As Integer
        Private _JournalID As Integer
        Private _TransactionDate As DateTime
        Private _PropertyID As Integer
        Private _UnitID As Integer
        Private _Amount As Decimal
        Private _Comment As String
        Private _GLAccountID As Integer
        Public Property JournalDetailID As Integer
            Get
                Return _JournalDetailID
            End Get
            Set(value As Integer)
                _JournalDetailID = value
            End Set
        End Property
        Public Property JournalID As Integer
            Get
                Return _JournalID
            End Get
            Set(value As Integer)
                _JournalID = value
            End Set
        End Property
        Public Property TransactionDate As Date
            Get
                Return _TransactionDate
            End Get
            Set(value As Date)
                _TransactionDate = value
            End Set
        End Property
        Public Property PropertyID As Integer
            Get
                Return _PropertyID
            End Get
            Set(value As Integer)
                _PropertyID = value
            End Set
        End Property
        Public Property UnitID As Integer
            Get
                Return _UnitID
            End Get
            Set(value As Integer)
                _UnitID = value
            End Set
        End Property
        Public Property Amount As Decimal
            Get
                Return _Amount
            End Get
            Set(value As Decimal)
                _Amount = value
            End Set
        End Property
        Public Property Comment As String
            Get
                Return _Comment
            End Get
            Set(value As String)
                _Comment = value
            End Set
        End Property
        Public Property GLAccountID As Integer
            Get
                Return _GLAccountID
            End Get
            Set(value As Integer)
                _GLAccountID = value
            End Set
        End Property
    End Class
End Class
