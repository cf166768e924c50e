' Queries charges from the REST service for two jobs: totals used for late fees over a date range,
' and the charges posted on one day for resetting recurring charges. Each query method builds a
' filter from semicolon-separated field,operator,value clauses. It passes that filter to a
' RentManagerAPIHelper instance and returns the typed PFDataResponse it gets back. The nested
' model classes give the shape each response is read into, and they hold only the fields their
' query asks for.
Imports RenriBex
Imports Newtonsoft.Json

Public Class Charge
    Inherits RenriBex.Charge

    Public Function GetChargesForLateFees(RestURL As String, APIToken As String, TenantIDs As List(Of Tenants), ChargeTypeID As Integer, StartDate As DateTime, EndDate As DateTime) As PFDataResponse(Of ChargeModelForLateFees)
        Dim RMapiHelp As New RentManagerAPIHelper
        Dim Path As String
        Dim RVal As New PFDataResponse(Of ChargeModelForLateFees)
        Dim dt As New DataTable
        ' Clauses are joined by semicolons, and dates go out as yyyy-MM-dd, so the time of day is
        ' dropped. With ChargeTypeID 7 the text begins ChargeTypeID,eq,7;TransactionDate,bt,( and
        ' then the two dates.
        Dim FilterExpression As String = "ChargeTypeID,eq," & ChargeTypeID.ToString &
                                          ";TransactionDate,bt,(" & StartDate.ToString("yyyy-MM-dd") & "," & EndDate.ToString("yyyy-MM-dd") & ")" &
                                          ";AccountType,eq,Customer"
        ' A Nothing tenant list returns the new, empty response without any request. An empty list
        ' adds no AccountID clause, so charges for every customer account in the range come back.
        If TenantIDs IsNot Nothing Then
            If TenantIDs.Count > 0 Then
                FilterExpression &= ";AccountID,in,(" & Tenants.ConvertTenantListToString(TenantIDs) & ")"
            End If
        Else
            Return RVal
        End If
        Path = "/Charges/Search"
        Dim getOptions As New RentManagerAPIHelper.GetOptionsModel()
        getOptions.Embeds = String.Empty
        getOptions.FilterExpression = FilterExpression
        getOptions.Fields = "AccountID,Amount"
        ' The filter and field list travel in the options object sent with the POST, not in the
        ' path.
        RVal = RMapiHelp.PostRentManagerData(Of ChargeModelForLateFees)(RestURL, APIToken, Path, getOptions)
        ' Callers get an empty string rather than Nothing in ReturnDataAsJSON when no list came
        ' back.
        If RVal.ValueList IsNot Nothing Then
            RVal.ReturnDataAsJSON = JsonConvert.SerializeObject(RVal.ValueList)
        Else
            RVal.ReturnDataAsJSON = String.Empty
        End If
        Return RVal
    End Function
    Public Function GetChargesForResetRecurringCharges(RestURL As String, APIToken As String, ChargeTypeID As Integer, TransactionDate As DateTime) As PFDataResponse(Of ChargeModelForResetRecurringCharges)
        Dim RMapiHelp As New RentManagerAPIHelper
        Dim Path As String
        Dim RVal As New PFDataResponse(Of ChargeModelForResetRecurringCharges)
        Dim dt As New DataTable
        ' Unlike the late-fee query, the filter and field list go in the query string of a GET and
        ' match one exact date. The response is returned as the helper produced it, without a JSON
        ' copy.
        Path = "/Charges/Search?filterExpression=ChargeTypeID,eq," & ChargeTypeID.ToString &
               ";TransactionDate,eq," & TransactionDate.ToString("yyyy-MM-dd") &
               "&fields=AccountID,Amount,PropertyID,TransactionDate,UnitID"
        RVal = RMapiHelp.GetRentManagerData(Of ChargeModelForResetRecurringCharges)(RestURL, APIToken, Path)
        Return RVal
    End Function
    Public Class ChargeModelForLateFees
        Public Property AccountID As Integer
        Public Property Amount As Decimal
    End Class
    Public Class ChargeModelForResetRecurringCharges
        Public Property AccountID As Integer
        Public Property Amount As Decimal
        Public Property PropertyID As Integer
        Public Property UnitID As Integer
        Public Property TransactionDate As DateTime
    End Class

End Class
