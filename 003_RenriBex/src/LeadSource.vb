''' <summary>
''' Models a prospect lead source and fetches lead sources from the REST API. GetLeadSources turns a
''' LeadSourcesFilterParms into a semicolon-separated filter expression. It packs that expression
''' with a fixed field list into a GetOptionsModel and POSTs it to "/LeadSources/GetByPost" through
''' RentManagerAPIHelper, which returns typed results.
''' </summary>
Public Class LeadSource
    Private _ProspectLeadSourceID As Integer
    Private _Description As String
    Private _IsActive As Boolean

    Public Property ProspectLeadSourceID() As Integer
        Get
            Return _ProspectLeadSourceID
        End Get
        Set(ByVal value As Integer)
            _ProspectLeadSourceID = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            _IsActive = value
        End Set
    End Property

    ''' <summary>
    ''' Filter must not be Nothing, because both of its properties are read directly.
    ''' </summary>
    Public Function GetLeadSources(ByVal RestURL As String,
                           ByVal APIToken As String,
                           ByVal Filter As LeadSourcesFilterParms) As PFDataResponse(Of LeadSource)

        Dim FilterString As String = String.Empty
        ' Adds the ID clause only for a non-empty list. IDs {3, 7} give
        ' "ProspectLeadSourceID,in,(3,7);".
        If (Filter.ProspectLeadSourceIDs IsNot Nothing AndAlso Filter.ProspectLeadSourceIDs.Count > 0) Then
            FilterString = "ProspectLeadSourceID,in,(" & String.Join(",", (From x In Filter.ProspectLeadSourceIDs
                                                                          Select s = x.ToString).ToArray) & ");"
        End If

        Dim HasDepositFilter As String = String.Empty
        ' An IsActive with no value counts as Nothing here, so that clause is skipped. True gives
        ' "IsActive,eq,True;" from Boolean.ToString.
        If Not IsNothing(Filter.IsActive) Then
            HasDepositFilter = "IsActive,eq," & Filter.IsActive.ToString() & ";"
        End If

        ' Drops the final separator. Both clauses give
        ' "ProspectLeadSourceID,in,(3,7);IsActive,eq,True"; neither gives an empty filter.
        Dim sFilterString As String = (FilterString & HasDepositFilter).TrimEnd(";"c)

        Dim SelectedFields As String = "ProspectLeadSourceID,Description,IsActive,"
        Dim Fields As String = SelectedFields.TrimEnd(","c)

        Dim Embeds As String = String.Empty
        Dim ActionURL As String = "/LeadSources/GetByPost"

        Dim rmgp As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = Embeds,
            .Filters = sFilterString,
            .Fields = Fields,
            .PageNumber = -1,
            .PageSize = -1
        }

        Dim rmapi As New RentManagerAPIHelper
        Return rmapi.PostRentManagerData(Of LeadSource)(RestURL, APIToken, ActionURL, rmgp)

    End Function

    ''' <summary>
    ''' Both criteria are optional: a Nothing or empty ID list, or an IsActive with no value, adds
    ''' no clause.
    ''' </summary>
    Public Class LeadSourcesFilterParms
        Private _ProspectLeadSourceIDs As List(Of Integer)
        Private _IsActive As Nullable(Of Boolean)
        Public Property ProspectLeadSourceIDs As List(Of Integer)
            Get
                Return _ProspectLeadSourceIDs
            End Get
            Set(value As List(Of Integer))
                _ProspectLeadSourceIDs = value
            End Set
        End Property
        Public Property IsActive As Nullable(Of Boolean)
            Get
                Return _IsActive
            End Get
            Set(value As Nullable(Of Boolean))
                _IsActive = value
            End Set
        End Property
    End Class

End Class
