' Reads rows of the C2MJob table, optionally filtered by application, client, job IDs and a
' creation-date range. The two public GetJobs overloads take either a connection string or
' DbBridgeConnectionParams. Each forwards to one private method with Nothing in the other slot,
' and that method builds the SQL text from a GetJobsParms and hands it to
' DataProvider.GetDataTable. GetJobsParms starts with defaults that each mean "no filter", so a
' caller sets only the criteria it wants. The job properties mirror the selected columns, but
' GetJobs returns a DataTable and does not fill them.
Imports RenriBex.DataGeneral.DbBridge

Namespace C2MJobFromSQL

Public Class job


    Private _C2MJobID As Integer

    Public Property C2MJobID() As Integer
        Get
            Return Me._C2MJobID
        End Get
        Set(ByVal Value As Integer)
            Me._C2MJobID = Value
        End Set
    End Property

    Private _ExternalRecipientID As String

    Public Property ExternalRecipientID() As String
        Get
            Return Me._ExternalRecipientID
        End Get
        Set(ByVal Value As String)
            Me._ExternalRecipientID = Value
        End Set
    End Property

    Private _ApplicationID As Integer

    Public Property ApplicationID() As Integer
        Get
            Return Me._ApplicationID
        End Get
        Set(ByVal Value As Integer)
            Me._ApplicationID = Value
        End Set
    End Property

    Private _SendMailSourceID As Integer

    Public Property SendMailSourceID() As Integer
        Get
            Return Me._SendMailSourceID
        End Get
        Set(ByVal Value As Integer)
            Me._SendMailSourceID = Value
        End Set
    End Property

    Private _SendMailID As Guid

    Public Property SendMailID() As Guid
        Get
            Return Me._SendMailID
        End Get
        Set(ByVal Value As Guid)
            Me._SendMailID = Value
        End Set
    End Property

    Private _CreatedOn As Date

    Public Property CreatedOn() As Date
        Get
            Return Me._CreatedOn
        End Get
        Set(ByVal Value As Date)
            Me._CreatedOn = Value
        End Set
    End Property

    Private _UserID As String

    Public Property UserID() As String
        Get
            Return Me._UserID
        End Get
        Set(ByVal Value As String)
            Me._UserID = Value
        End Set
    End Property

    Private _ClientID As Integer

    Public Property ClientID() As Integer
        Get
            Return Me._ClientID
        End Get
        Set(ByVal Value As Integer)
            Me._ClientID = Value
        End Set
    End Property

    Private _RecipientID As Guid

    Public Property RecipientID() As Guid
        Get
            Return Me._RecipientID
        End Get
        Set(ByVal Value As Guid)
            Me._RecipientID = Value
        End Set
    End Property

    ''' <summary>
    ''' Connection-string form; the bridge parameters go through as Nothing.
    ''' </summary>
    Public Function GetJobs(ByVal ConnectionString As String, ByVal Parms As GetJobsParms) As DataTable

        Return GetJobs(ConnectionString, Nothing, Parms)

    End Function

    Public Function GetJobs(ByVal BridgeParams As DbBridgeConnectionParams, ByVal Parms As GetJobsParms) As DataTable
        Return GetJobs(Nothing, BridgeParams, Parms)

    End Function

    ''' <summary>
    ''' Builds the query from Parms. An ApplicationID or ClientID of -1 adds no filter, and a JobIDs
    ''' list that is Nothing or empty adds none either. Otherwise the IDs are joined into an In
    ''' list, so {3, 7} becomes "In (3,7)". Rows come back ordered by CreatedOn.
    ''' </summary>
    Private Function GetJobs(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal Parms As GetJobsParms) As DataTable

        Dim myProvider As New DataProvider
        ' Where 1 = 1 lets each optional filter start with And, in any combination. The date
        ' filters compare CreatedOn, shifted by TimeZoneOffset hours, against day boundaries
        ' formatted yyyy-MM-dd, so any time on the start date is dropped. The end bound is the day
        ' after CreatedOnEndDate, compared with <, so the whole end day is included. With an
        ' offset of -5, a job stored at 03:00 counts as 22:00 on the previous day. The default
        ' start equals #12:00:00 AM# and the default end is Date.MaxValue, so either one left
        ' unset skips its filter.
        Dim sql As String = "
                Select
                    J.C2MJobID, J.ExternalRecipientID, J.ApplicationID, J.SendMailSourceID, J.SendMailID,
                    J.CreatedOn, J.UserID, J.ClientID, J.RecipientID
                From
                    C2MJob J
                Where 1 = 1" _
                & If(Parms.ApplicationID <> -1, "And J.ApplicationID = " & Parms.ApplicationID.ToString() + " ", String.Empty) _
                & If(Parms.JobIDs IsNot Nothing AndAlso Parms.JobIDs.Count > 0, "And J.C2MJobID In (" & String.Join(",", Parms.JobIDs) & ") ", String.Empty) _
                & If(Parms.ClientID <> -1, "And J.ClientID = " & Parms.ClientID.ToString() + " ", String.Empty) _
                & If(Parms.CreatedOnStartDate <> #12:00:00 AM#, "And DateAdd(hh, " & Parms.TimeZoneOffset & ", J.CreatedOn) >= '" & Parms.CreatedOnStartDate.ToString("yyyy-MM-dd") & "' ", String.Empty) _
                & If(Parms.CreatedOnEndDate <> Date.MaxValue, "and DateAdd(hh, " & Parms.TimeZoneOffset & ", J.CreatedOn) < '" & DateAdd(DateInterval.Day, 1, Parms.CreatedOnEndDate).ToString("yyyy-MM-dd") & "' ", String.Empty) _
                & "Order By J.CreatedOn "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    ''' <summary>
    ''' Filter settings for GetJobs; each default is the value GetJobs treats as "no filter".
    ''' </summary>
    Public Class GetJobsParms

        Private _JobIDs As List(Of Integer)
        Public Property JobIDs As List(Of Integer)
            Get
                Return _JobIDs
            End Get
            Set(value As List(Of Integer))
                _JobIDs = value
            End Set
        End Property

        ''' <summary>
        ''' -1 leaves clients unfiltered; any other value, 0 included, becomes a filter.
        ''' </summary>
        Private _ClientID As Integer = -1
        Public Property ClientID As Integer
            Get
                Return _ClientID
            End Get
            Set(value As Integer)
                _ClientID = value
            End Set
        End Property

        ''' <summary>
        ''' Same -1 convention as ClientID, applied to ApplicationID.
        ''' </summary>
        Private _ApplicationID As Integer = -1
        Public Property ApplicationID As Integer
            Get
                Return _ApplicationID
            End Get
            Set(value As Integer)
                _ApplicationID = value
            End Set
        End Property

        Private _CreatedOnStartDate As Date = Nothing
        Public Property CreatedOnStartDate As Date
            Get
                Return _CreatedOnStartDate
            End Get
            Set(value As Date)
                _CreatedOnStartDate = value
            End Set
        End Property

        Private _CreatedOnEndDate As Date = Date.MaxValue
        Public Property CreatedOnEndDate As Date
            Get
                Return _CreatedOnEndDate
            End Get
            Set(value As Date)
                _CreatedOnEndDate = value
            End Set
        End Property

        ''' <summary>
        ''' Hours added to the stored CreatedOn before the date comparison; 0 compares the stored
        ''' times unchanged.
        ''' </summary>
        Private _TimeZoneOffset As Integer = 0
        Public Property TimeZoneOffset As Integer
            Get
                Return _TimeZoneOffset
            End Get
            Set(value As Integer)
                _TimeZoneOffset = value
            End Set
        End Property

    End Class

End Class

End Namespace
