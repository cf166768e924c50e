''' <summary>
''' Describes a unit type and provides a remote search for unit types, plus a shared helper that
''' joins unit type IDs into a comma-separated string.
''' </summary>
Public Class UnitTypes
    Public Property UnitTypeID As Integer
    Public Property Name As String
    Public Property IsOtherRentableItem As Boolean

    Public Function GetUnitTypes(ByVal RestURL As String, ByVal APIToken As String, Optional ByVal IncludeOtherRentableItems As Boolean = False) As PFDataResponse
        Dim objRM As New RentManagerAPIHelper
        Dim objResponse As New PFDataResponse
        Dim dt As New System.Data.DataTable
        ' When other rentable items are excluded, a filter is added that ends in & so that fields
        ' follows it; otherwise only ? comes before fields.
        Dim strURL As String = "/UnitTypes/Search" & If(IncludeOtherRentableItems = False, "?filterExpression=IsOtherRentableItem,eq,false&", "?") & "fields=UnitTypeID,Name,IsOtherRentableItem"
        Dim objRMResponse As RMAPIResponse = objRM.GetRentManagerData(RestURL, APIToken, strURL)

        objResponse.ProcessRMAPIError(objRMResponse, False)

        Return objResponse
    End Function

    ''' <summary>
    ''' For example, IDs 3 and 7 build "3,7," and are trimmed to "3,7"; an empty list gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function ConvertUnitTypeListToString(ByVal UnitTypeList As List(Of UnitTypes)) As String
        Dim result As String = String.Empty
        Dim objUT As UnitTypes

        For Each objUT In UnitTypeList
            result &= objUT.UnitTypeID.ToString & ","
        Next

        If result.Length > 0 Then
            result = result.TrimEnd(",")
        End If

        Return result
    End Function
End Class
