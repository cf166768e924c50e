' Looks up customer payments in a date range for late-fee work. Unlike the charge and credit
' searches, the filter has no ChargeTypeID clause, so payments of every type in the range match.
Imports RenriBex
Imports Newtonsoft.Json

Public Class Payment
    Inherits RenriBex.Payment

    Public Function GetPaymentsForLateFees(RestURL As String, APIToken As String, TenantIDs As List(Of Tenants), StartDate As DateTime, EndDate As DateTime) As PFDataResponse(Of PaymentModelForLateFees)
        Dim RMapiHelp As New RentManagerAPIHelper
        Dim Path As String
        Dim RVal As New PFDataResponse(Of PaymentModelForLateFees)
        Dim dt As New DataTable
        Dim FilterExpression As String = "TransactionDate,bt,(" & StartDate.ToString("yyyy-MM-dd") & "," & EndDate.ToString("yyyy-MM-dd") & ")" &
                                          ";AccountType,eq,Customer"
        Dim PaymentList As New List(Of PaymentModelForLateFees)
        ' Nothing returns the empty response with no search. An empty list drops the AccountID
        ' clause, so payments from all customer accounts are fetched.
        If TenantIDs IsNot Nothing Then
            If TenantIDs.Count > 0 Then
                FilterExpression &= ";AccountID,in,(" & Tenants.ConvertTenantListToString(TenantIDs) & ")"
            End If
        Else
            Return RVal
        End If
        Path = "/Payments/Search"
        Dim getOptions As New RentManagerAPIHelper.GetOptionsModel()
        getOptions.Embeds = String.Empty
        getOptions.FilterExpression = FilterExpression
        getOptions.Fields = "AccountID,Amount"
        ' Only AccountID and Amount are requested, to match PaymentModelForLateFees, and the
        ' result is returned unchanged.
        RVal = RMapiHelp.PostRentManagerData(Of PaymentModelForLateFees)(RestURL, APIToken, Path, getOptions)

        Return RVal
    End Function
    Public Class PaymentModelForLateFees
        Public Property AccountID As Integer
        Public Property Amount As Decimal
    End Class
End Class
