Imports Newtonsoft.Json.Linq

''' <summary>
''' An owner account, as embedded in payments and invoices, and the owner lookups of properties.
''' </summary>
Public Class Owners
    Public Property OwnerID As Integer
    Public Property Name As String

    ''' <summary>
    ''' The report that gives each property's available cash for an owner.
    ''' </summary>
    Private Const AvailableCashReportID As Integer = 143

    ''' <summary>
    ''' One row (OwnerID, Name) when the property has a primary owner; none otherwise.
    ''' </summary>
    Public Function GetPrimaryOwnerForProperty(RestURL As String, APIToken As String, PropertyID As Integer) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("OwnerID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))

        Dim rmAPIHelper As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        response.ProcessRMAPIError(rmAPIHelper.GetRentManagerData(RestURL, APIToken,
            "/Properties?filters=PropertyID,eq," & PropertyID.ToString & "&fields=PropertyID,PrimaryOwner.OwnerID,PrimaryOwner.Name&embeds=PrimaryOwner"), False)

        If response.ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(response.ReturnDataAsJSON) Then
            For Each jo As JObject In JArray.Parse(response.ReturnDataAsJSON)
                Dim owner As JObject = TryCast(jo("PrimaryOwner"), JObject)
                If owner IsNot Nothing AndAlso owner("OwnerID") IsNot Nothing Then
                    dt.Rows.Add(CInt(owner("OwnerID")), CStr(owner("Name")))
                End If
            Next
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Runs the available cash report for the owner over the dates; the answer comes back in the
    ''' form ReturnType names (JSON in ReturnDataAsJSON).
    ''' </summary>
    Public Function GetAvailableCashBalanceReport(RestURL As String, APIToken As String, FromDate As Date, ToDate As Date,
                                                  UseOpenPayables As Boolean, UseSecurityDeposits As Boolean, UseReserve As Boolean,
                                                  ReturnType As RentManagerAPIHelper.GetOptionsReturnType, OwnerID As Integer,
                                                  IsSummary As Boolean) As PFDataResponse
        Dim rmAPIHelper As New RentManagerAPIHelper
        Dim response As New PFDataResponse
        Dim relativePath As String = "/Reports/" & AvailableCashReportID.ToString & "/RunReport?parameters=" &
            "OwnerIDs,(" & OwnerID.ToString & ");" &
            "StartDate," & FromDate.ToString("yyyy-MM-dd") & ";" &
            "EndDate," & ToDate.ToString("yyyy-MM-dd") & ";" &
            "UseOpenPayables," & UseOpenPayables.ToString.ToLower & ";" &
            "UseSecurityDeposits," & UseSecurityDeposits.ToString.ToLower & ";" &
            "UseReserve," & UseReserve.ToString.ToLower & ";" &
            "IsSummary," & IsSummary.ToString.ToLower &
            "&GetOptions=" & RentManagerAPIHelper.GetOptionsReturnTypeAsString(ReturnType)
        response.ProcessRMAPIError(rmAPIHelper.GetRentManagerData(RestURL, APIToken, relativePath), False)
        Return response
    End Function
End Class
