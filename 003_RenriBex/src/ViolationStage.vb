' Holds one stage of a violation as a flat set of property-backed fields, and posts a batch of
' such stages to the REST service. EditViolationStages takes a violation ID, a list of stages and
' the names of the fields to save. It serializes the list to JSON, builds the route from the ID
' and the field names, and hands both to RentManagerAPIHelper. The RMAPIResponse that comes back
' is folded into a PFDataResponse for the caller. The instance the method is called on adds
' nothing to the request, so any ViolationStage object can serve as the entry point.
Imports System.Collections.Generic
Imports Newtonsoft.Json

Public Class ViolationStage

#Region "Fields"
    ''' <summary>
    ''' These fields are plain value holders with no validation. The Date fields default to
    ''' Date.MinValue, and Json.NET writes every public property, so an unset date is still sent in
    ''' the body.
    ''' </summary>
    Private _ViolationStageID As Integer
    Private _ViolationID As Integer
    Private _Name As String
    Private _StageNumber As Integer
    Private _Amount As Decimal
    Private _StageDate As Date
    Private _StateInitiatedDate As Date
    Private _DueDate As Date
    Private _LetterTemplateID As Integer
    Private _ChargeTypeID As Integer
    Private _IsCurrentStage As Boolean
    Private _IsCommunicationSent As Boolean
#End Region 'Fields


#Region "Properties"
    Public Property ViolationStageID As Integer
        Set(value As Integer)
            _ViolationStageID = value
        End Set
        Get
            Return _ViolationStageID
        End Get
    End Property
    Public Property ViolationID As Integer
        Set(value As Integer)
            _ViolationID = value
        End Set
        Get
            Return _ViolationID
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
    Public Property StageNumber As Integer
        Set(value As Integer)
            _StageNumber = value
        End Set
        Get
            Return _StageNumber
        End Get
    End Property
    Public Property Amount As Decimal
        Set(value As Decimal)
            _Amount = value
        End Set
        Get
            Return _Amount
        End Get
    End Property
    Public Property StageDate As Date
        Set(value As Date)
            _StageDate = value
        End Set
        Get
            Return _StageDate
        End Get
    End Property
    Public Property StateInitiatedDate As Date
        Set(value As Date)
            _StateInitiatedDate = value
        End Set
        Get
            Return _StateInitiatedDate
        End Get
    End Property
    Public Property DueDate As Date
        Set(value As Date)
            _DueDate = value
        End Set
        Get
            Return _DueDate
        End Get
    End Property
    Public Property LetterTemplateID As Integer
        Set(value As Integer)
            _LetterTemplateID = value
        End Set
        Get
            Return _LetterTemplateID
        End Get
    End Property
    Public Property ChargeTypeID As Integer
        Set(value As Integer)
            _ChargeTypeID = value
        End Set
        Get
            Return _ChargeTypeID
        End Get
    End Property
    Public Property IsCurrentStage As Boolean
        Set(value As Boolean)
            _IsCurrentStage = value
        End Set
        Get
            Return _IsCurrentStage
        End Get
    End Property
    Public Property IsCommunicationSent As Boolean
        Set(value As Boolean)
            _IsCommunicationSent = value
        End Set
        Get
            Return _IsCommunicationSent
        End Get
    End Property
#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' The ViolationID parameter shadows the property of the same name, so the route always uses
    ''' the argument and never Me.ViolationID. A null FieldsToSave throws at the ToArray call before
    ''' any request is made.
    ''' </summary>
    Public Function EditViolationStages(RestURL As String, APIToken As String, ViolationID As Integer, ViolationStages As List(Of ViolationStage), FieldsToSave As List(Of String)) As PFDataResponse
        Dim resp As New PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper()

        Dim JSONString As String
        Dim JSON As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
        'In Rent Manager, set Date Time Zone Handling to Unspecifed so that Date values are not converted to UTC
        JSON.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified
        ' The whole list is serialized as one JSON array, so every stage in the batch travels in a
        ' single request body.
        JSONString = Newtonsoft.Json.JsonConvert.SerializeObject(ViolationStages, JSON)

        ' Example: ViolationID 42 with fields Amount and DueDate gives
        ' /Violations/42/ViolationStages?fields=Amount,DueDate. An empty field list leaves fields=
        ' with nothing after it.
        Dim APIParms As String = String.Format("/Violations/{0}/ViolationStages?fields={1}", ViolationID, String.Join(",", FieldsToSave.ToArray()))
        Dim RmAPIResp As RMAPIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, APIParms, JSONString)

        resp.ProcessRMAPIError(RmAPIResp, False)
        Return resp

    End Function


#End Region 'Methods

End Class
