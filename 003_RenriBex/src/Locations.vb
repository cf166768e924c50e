Imports Newtonsoft.Json.Linq

''' <summary>
''' The Rent Manager locations (databases) a token can reach, as tables with the columns
''' LocationID and LocationFriendlyName (the friendly name, or the name when it has none).
''' </summary>
Public Class Locations

    Private Const LocationFields As String = "fields=LocationID,Name,FriendlyName"

    ''' <summary>
    ''' Every location. A failed call gives an empty table.
    ''' </summary>
    Public Function GetLocations(RestURL As String, APIToken As String) As DataTable
        Dim rmAPIHelper As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        response.ProcessRMAPIError(rmAPIHelper.GetRentManagerData(RestURL, APIToken, "/Locations?" & LocationFields), False)

        Dim dt As DataTable = CreateLocationsDatatable()
        If response.ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(response.ReturnDataAsJSON) Then
            For Each jo As JObject In JArray.Parse(response.ReturnDataAsJSON)
                AddLocationRow(dt, jo)
            Next
        End If
        Return dt
    End Function

    ''' <summary>
    ''' The one location the token is bound to. A failed call gives an empty table.
    ''' </summary>
    Public Function GetCurrentLocation(RestURL As String, APIToken As String) As DataTable
        Dim rmAPIHelper As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        response.ProcessRMAPIError(rmAPIHelper.GetRentManagerData(RestURL, APIToken, "/Current/Location?" & LocationFields), False)

        Dim dt As DataTable = CreateLocationsDatatable()
        If response.ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(response.ReturnDataAsJSON) Then
            AddLocationRow(dt, JObject.Parse(response.ReturnDataAsJSON))
        End If
        Return dt
    End Function

    Private Shared Function CreateLocationsDatatable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("LocationID", GetType(Integer))
        dt.Columns.Add("LocationFriendlyName", GetType(String))
        Return dt
    End Function

    Private Shared Sub AddLocationRow(dt As DataTable, jo As JObject)
        Dim friendlyName As String = CStr(jo("FriendlyName"))
        dt.Rows.Add(CInt(jo("LocationID")), If(String.IsNullOrEmpty(friendlyName), CStr(jo("Name")), friendlyName))
    End Sub

End Class
