' Looks up customer credits of one charge type over a date range for late-fee work. It uses the
' same filter building and POST search as Charge.GetChargesForLateFees, and it reads only account
' and amount.
Imports RenriBex
Imports Newtonsoft.Json

Public Class Credit
    Inherits RenriBex.Credit

    Public Function GetCreditsForLateFees(RestURL As String, APIToken As String, TenantIDs As List(Of Tenants), ChargeTypeID As Integer, StartDate As DateTime, EndDate As DateTime) As PFDataResponse(Of CreditModelForLateFees)
        Dim RMapiHelp As New RentManagerAPIHelper
        Dim Path As String
        Dim RVal As New PFDataResponse(Of CreditModelForLateFees)
        Dim dt As New DataTable
        Dim FilterExpression As String = "ChargeTypeID,eq," & ChargeTypeID.ToString &
                                          ";TransactionDate,bt,(" & StartDate.ToString("yyyy-MM-dd") & "," & EndDate.ToString("yyyy-MM-dd") & ")" &
                                          ";AccountType,eq,Customer"
        ' Nothing returns an empty response and sends no search. An empty list leaves out the
        ' AccountID clause, so every customer account is searched.
        If TenantIDs IsNot Nothing Then
            If TenantIDs.Count > 0 Then
                FilterExpression &= ";AccountID,in,(" & Tenants.ConvertTenantListToString(TenantIDs) & ")"
            End If
        Else
            Return RVal
        End If
        Path = "/Credits/Search"
        Dim getOptions As New RentManagerAPIHelper.GetOptionsModel()
        getOptions.Embeds = String.Empty
        getOptions.FilterExpression = FilterExpression
        getOptions.Fields = "AccountID,Amount"
        ' The response is returned as the helper produced it, and ReturnDataAsJSON is not filled
        ' in here.
        RVal = RMapiHelp.PostRentManagerData(Of CreditModelForLateFees)(RestURL, APIToken, Path, getOptions)

        Return RVal

    End Function

    Public Class CreditModelForLateFees
        Public Property AccountID As Integer
        Public Property Amount As Decimal
    End Class
End Class
