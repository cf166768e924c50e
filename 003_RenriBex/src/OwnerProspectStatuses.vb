' Holds an owner prospect status as an ID and a name, reads the status list through the API
' helper's enumeration lookup, and joins status IDs into comma-separated text for the "in" filter
' built in OwnerProspects.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class OwnerProspectStatuses

#Region "Class Level Variables"

    Private _OwnerProspectStatusID As Integer
    Private _Name As String

#End Region

#Region "Properties"

    Public Property OwnerProspectStatusID As Integer
        Get
            Return _OwnerProspectStatusID
        End Get
        Set(value As Integer)
            _OwnerProspectStatusID = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' The columns are named OwnerProspectStatusID and OwnerProspectStatusName. SortColumn and
    ''' IncludeNotSet pass unchanged to CreateDatatableFromResponse, which builds the table.
    ''' </summary>
    Public Function GetOwnerProspectStatuses(RestURL As String, APIToken As String, Optional SortColumn As String = "", Optional IncludeNotSet As Boolean = True) As DataTable

        Dim RestAPIHelper As New RentManagerAPIHelper

        Return RestAPIHelper.GetEnumerationValues(RestURL, APIToken, RentManagerAPIHelper.RentManagerEnumerations.eOwnerProspectStatus) _
                              .CreateDatatableFromResponse("OwnerProspectStatusID", "OwnerProspectStatusName", SortColumn, IncludeNotSet)
    End Function

    ''' <summary>
    ''' Works the same way as the lead source converter: IDs 1 and 4 give "1,4", and an empty list
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function ConvertOwnerProspectStatusListToString(OwnerProspectStatusList As List(Of OwnerProspectStatuses)) As String
        Dim OProspectStatusID As String = String.Empty

        For Each OPS As OwnerProspectStatuses In OwnerProspectStatusList
            OProspectStatusID += OPS.OwnerProspectStatusID.ToString & ","
        Next

        If OProspectStatusID.Length > 0 Then
            OProspectStatusID = OProspectStatusID.TrimEnd(",")
        End If

        Return OProspectStatusID
    End Function

#End Region

End Class
