''' <summary>
''' Supplies prospect status data in three forms: a DataTable of the values the Rent Manager API
''' reports for its prospect-status enumeration, a comma-separated string of status IDs, and the
''' text name of a local ProspectStatus value. ProspectStatusAsString keeps the enum and the private
''' name constants in step, while the other two methods do not use them.
''' </summary>
Public Class ProspectStatuses
    Public Property ProspectStatusID As Integer
    Public Property Name As String


    Private Const ProspectStatusNotSet As String = "NotSet"
    Private Const ProspectStatusProspect As String = "Prospect"
    Private Const ProspectStatusCustomer As String = "Customer"
    Private Const ProspectStatusLostRejected As String = "LostRejected"
    Private Const ProspectStatusLost As String = "Lost"


    Public Enum ProspectStatus

        NotSet = 0
        Prospect = 1
        Customer = 2
        LostRejected = 4
        Lost = 8

    End Enum

    ''' <summary>
    ''' The helper's response is reshaped into a table with ProspectStatusID and ProspectStatusName
    ''' columns, and SortColumn and IncludeNotSet are passed straight through to that conversion.
    ''' </summary>
    Public Function GetProspectStatuses(ByVal RestURL As String, ByVal APIToken As String,
                                     Optional SortColumn As String = "",
                                     Optional IncludeNotSet As Boolean = True) As DataTable
        Dim APIHelper As New RentManagerAPIHelper()
        Dim Response = APIHelper.GetEnumerationValues(RestURL, APIToken, RentManagerAPIHelper.RentManagerEnumerations.eProspectStatus)

        Dim ResponseTable As DataTable = Response.CreateDatatableFromResponse("ProspectStatusID", "ProspectStatusName", SortColumn, IncludeNotSet)


        Return ResponseTable

    End Function

    ''' <summary>
    ''' The list must not be Nothing. IDs 1 and 2 build "1,2," and then "1,2" after the trim, while
    ''' an empty list returns an empty string.
    ''' </summary>
    Public Shared Function ConvertProspectStatusListToString(ByVal ProspectStatusList As List(Of ProspectStatuses)) As String
        Dim ListAsString As String = String.Empty
        For Each ListItem As ProspectStatuses In ProspectStatusList
            ListAsString = ListAsString + ListItem.ProspectStatusID.ToString() + ","
        Next

        If ListAsString.Length > 0 Then
            ListAsString = ListAsString.TrimEnd(","c)
        End If

        Return ListAsString


    End Function

    ''' <summary>
    ''' Only the five declared members map to names; any other value, such as 3, falls to Case Else
    ''' and returns an empty string.
    ''' </summary>
    Public Shared Function ProspectStatusAsString(ByVal Status As ProspectStatus) As String
        Select Case Status
            Case ProspectStatus.NotSet
                Return ProspectStatusNotSet
            Case ProspectStatus.Prospect
                Return ProspectStatusProspect
            Case ProspectStatus.Customer
                Return ProspectStatusCustomer
            Case ProspectStatus.LostRejected
                Return ProspectStatusLostRejected
            Case ProspectStatus.Lost
                Return ProspectStatusLost

            Case Else
                Return String.Empty

        End Select


    End Function

End Class
