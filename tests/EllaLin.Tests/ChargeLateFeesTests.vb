Imports EllaLin

Public Class ChargeLateFeesTests

    ''' <summary>Opens Late Fees with Rent as the rent type, Late Fee as the fee, no field filter, threshold 0.</summary>
    Private Shared Function Open(rm As StandIn) As FChargeLateFees
        Dim main = rm.LogIn()
        Dim f = StandIn.OpenTool(Of FChargeLateFees)(main, main.TsbChargeLateFees)
        f.CboRentChargeTypes.SelectedValue = 1
        f.CboLateFeeChargeTypes.SelectedValue = 2
        f.CboUDFs.SelectedValue = -2
        f.TxRentBalanceThreshold.Text = "0"
        f.TxLateFeeMemo.Text = "Late fee"
        f.TxLateFeeAmount.Text = "50"
        f.ChkAppendMonthYear.Checked = False
        Return f
    End Function

    Private Shared Function Listed(f As FChargeLateFees, Optional figures As String() = Nothing) As String
        figures = If(figures, {"RentBalance"})
        Return String.Join(";", f.DgvTenants.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("TenantID").Value & ":" & String.Join("/", figures.Select(Function(c) CDec(r.Cells(c).Value).ToString("0.##")))))
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ChargingTheSelectedTenantsCreatesOneLateFeeEach(appendMonthYear As Boolean)
        Using rm As New StandIn
            Dim f = Open(rm)
            f.ChkAppendMonthYear.Checked = appendMonthYear
            f.CbRefresh.PerformClick()
            Assert.Equal("Total Tenants: 4", f.LblTotalTenants.Text)
            Assert.Equal("2:0/1150/0/500/650;3:-50/1100/100/0/950;5:0/1250/0/0/1250;9:0/975/0/0/975",
                         Listed(f, {"PriorCreditBalance", "RentCharges", "RentCredits", "Payments", "RentBalance"}))
            f.DgvTenants.ClearSelection()
            f.DgvTenants.Rows(3).Selected = True
            f.DgvTenants.Rows(1).Selected = True
            f.TsmiCopySelectedRows.PerformClick()
            Assert.Equal(3, Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.None).Length)
            f.TsmiCopyAllRows.PerformClick()
            Assert.Contains("Clark, Irene", Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.None)(4))

            Dim before = rm.Rows("Charges").Count
            Using answered As New Dialogs(Dialogs.Yes)
                f.CbCharge.PerformClick()
                Assert.Contains("add a $50.00 Late Fee charge to 2 tenants", answered.Text)
                Assert.Contains("2 late fee charges assessed!", answered.Text)
            End Using
            Dim memo = "Late fee" & If(appendMonthYear, $" - {MonthName(Today.Month)} {Today.Year}", "")
            Assert.Equal({$"3/3/1/2/50.00/{memo}/{Today:d}", $"9/9/3/2/50.00/{memo}/{Today:d}"},
                         rm.Rows("Charges").Skip(before).Select(Function(c) $"{c("AccountID")}/{c("UnitID")}/{c("PropertyID")}/{c("ChargeTypeID")}/{CDec(c("Amount")):0.00}/{c("Comment")}/{CDate(c("TransactionDate")):d}"))
        End Using
    End Sub

    ''' <summary>
    ''' Rent balance = MTD rent charges - rent credits - payments + any prior credit (tenant 3 paid 100 ahead
    ''' last month); only balances above the threshold are kept, and a field value narrows the list.
    ''' </summary>
    <Theory>
    <InlineData("0", -2, "", 0, "2:650;3:950;5:1250;9:975")>
    <InlineData("950", -2, "", 0, "5:1250;9:975")>
    <InlineData("0", 1, "b", 0, "3:950;5:1250")>
    <InlineData("0", 2, "Yes", 0, "2:650")>
    <InlineData("0", -2, "", 1, "2:650;3:900;5:1250;9:975")>
    Public Sub TheListKeepsRentBalancesOverTheThresholdInTheRange(threshold As String, field As Integer, value As String, monthsBack As Integer, expected As String)
        Using rm As New StandIn
            Dim f = Open(rm)
            f.TxRentBalanceThreshold.Text = threshold
            f.CboUDFs.SelectedValue = field
            f.TxUDFValue.Text = value
            f.DtpStartDate.Value = New Date(Today.Year, Today.Month, 1).AddMonths(-monthsBack)
            f.CbRefresh.PerformClick()
            Assert.Equal(expected, Listed(f))
        End Using
    End Sub

    <Theory>
    <InlineData(False, "", "50", True, "You must enter a Rent Balance Threshold.")>
    <InlineData(False, "x", "50", True, "The Rent Balance Threshold must be numeric.")>
    <InlineData(True, "", "50", True, "You must enter a Rent Balance Threshold.")>
    <InlineData(True, "0", "", True, "You must enter a late fee for the charges.")>
    <InlineData(True, "0", "5O", True, "The charge amount must be numeric.")>
    <InlineData(True, "0", "50", False, "You have not selected any tenants.")>
    Public Sub WrongInputsShowTheCodesMessageAndChargeNothing(charge As Boolean, threshold As String, amount As String, selected As Boolean, message As String)
        Using rm As New StandIn
            Dim f = Open(rm)
            f.CbRefresh.PerformClick()
            If Not selected Then f.DgvTenants.ClearSelection()
            f.TxRentBalanceThreshold.Text = threshold
            f.TxLateFeeAmount.Text = amount
            Dim before = rm.Rows("Charges").Count
            Using answered As New Dialogs(Dialogs.Yes)
                If charge Then f.CbCharge.PerformClick() Else f.CbRefresh.PerformClick()
                Assert.Equal("Charge Late Fees: " & message, answered.Text)
            End Using
            Assert.Equal(4, f.DgvTenants.Rows.Count)
            Assert.Equal(before, rm.Rows("Charges").Count)
        End Using
    End Sub
End Class
