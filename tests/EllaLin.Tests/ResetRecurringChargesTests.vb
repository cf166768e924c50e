Imports EllaLin

Public Class ResetRecurringChargesTests

    ''' <summary>Opens Recurring Charges for one charge type, no field filter, prior rent date the first of a past month.</summary>
    Private Shared Function Open(rm As StandIn, Optional chargeType As Integer = 1, Optional monthsBack As Integer = 1) As FResetRecurringCharges
        Dim main = rm.LogIn()
        Dim f = StandIn.OpenTool(Of FResetRecurringCharges)(main, main.TsbResetRecurringCharges)
        f.CboChargeTypes.SelectedValue = chargeType
        f.CboUDFs.SelectedValue = -2
        f.DtpPriorRentDate.Value = New Date(Today.Year, Today.Month, 1).AddMonths(-monthsBack)
        Return f
    End Function

    Private Shared Function Listed(f As FResetRecurringCharges) As String
        Return String.Join(";", f.DgvRecurringCharges.Rows.Cast(Of DataGridViewRow).Select(Function(r) $"{r.Cells("RecurringChargeID").Value}:{r.Cells("ChargeAmount").Value:0.##}/{r.Cells("RecurringChargeAmount").Value:0.##}/{r.Cells("FromDate").Value:yyyy-MM-dd}"))
    End Function

    <Fact>
    Public Sub UpdateMovesTheSelectedChargesAndAddsThePriorAmountBeforeThem()
        Using rm As New StandIn
            Dim f = Open(rm)
            f.CbRefresh.PerformClick()
            Assert.Equal("Recurring Charges: 8", f.LblRecurringCharges.Text)
            Assert.Equal("1:1150/1200/2023-06-01;2:1150/1150/2022-01-01;3:1100/1100/2022-01-01;8:1180/1180/2022-01-01;4:1300/1300/2022-01-01;5:1200/1250/2023-06-01;6:950/950/2022-01-01;7:975/975/2022-01-01", Listed(f))
            f.DgvRecurringCharges.ClearSelection()
            f.DgvRecurringCharges.Rows(5).Selected = True
            f.DgvRecurringCharges.Rows(0).Selected = True
            f.TsmiCopySelectedRows.PerformClick()
            Assert.Equal(3, Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.None).Length)
            f.TsmiCopyAllRows.PerformClick()
            Assert.Contains("Clark, Irene", Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.None)(8))

            Dim before = rm.Rows("RecurringCharges").Count
            Using answered As New Dialogs(Dialogs.Yes)
                f.CbUpdate.PerformClick()
                Assert.Contains("each of the 2 rows selected", answered.Text)
                Assert.Contains("2 recurring charges modified!" & vbCrLf & vbCrLf & "2 recurring charges added!", answered.Text)
            End Using
            Dim newDate = New Date(Today.Year, Today.Month, 1)
            Dim show = Function(r As Newtonsoft.Json.Linq.JObject) $"{r("EntityKeyID")}/{r("UnitID")}/{r("EntityType")}/{r("ChargeTypeID")}/{CDec(r("Amount")):0.00}/{r("Comment")}/{r("FromDate"):yyyy-MM-dd}/{r("ToDate"):yyyy-MM-dd}"
            Assert.Equal({$"1/1/Tenant/1/1200.00/Rent/{newDate:yyyy-MM-dd}/", $"5/6/Tenant/1/1250.00/Rent/{newDate:yyyy-MM-dd}/"},
                         rm.Rows("RecurringCharges").Where(Function(r) {1, 5}.Contains(CInt(r("RecurringChargeID")))).Select(show))
            Assert.Equal({$"1/1/Tenant/1/1150.00//2023-06-01/{newDate.AddDays(-1):yyyy-MM-dd}", $"5/6/Tenant/1/1200.00//2023-06-01/{newDate.AddDays(-1):yyyy-MM-dd}"},
                         rm.Rows("RecurringCharges").Skip(before).Select(show))

            f.CbRefresh.PerformClick()
            Assert.StartsWith($"1:1150/1200/{newDate:yyyy-MM-dd};", Listed(f))
            Assert.Equal("Recurring Charges: 8", f.LblRecurringCharges.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Current charges of the type only (not ended, not yet started, not of another type), joined by tenant
    ''' and unit to that type's charges on the prior rent date; a field value narrows the list.
    ''' </summary>
    <Theory>
    <InlineData(1, 1, -2, "", "1:1150,2:1150,3:1100,8:1180,4:1300,5:1200,6:950,7:975")>
    <InlineData(3, 0, -2, "", "12:25")>
    <InlineData(3, 1, -2, "", "")>
    <InlineData(1, 1, 1, "a", "1:1150,2:1150")>
    Public Sub TheListHoldsCurrentChargesWithTheirPriorAmount(chargeType As Integer, monthsBack As Integer, field As Integer, value As String, expected As String)
        Using rm As New StandIn
            Dim f = Open(rm, chargeType, monthsBack)
            f.CboUDFs.SelectedValue = field
            f.TxUDFValue.Text = value
            f.CbRefresh.PerformClick()
            Assert.Equal(expected, String.Join(",", f.DgvRecurringCharges.Rows.Cast(Of DataGridViewRow).Select(Function(r) $"{r.Cells("RecurringChargeID").Value}:{r.Cells("ChargeAmount").Value:0.##}")))
        End Using
    End Sub

    <Fact>
    Public Sub WhenTheMoveFailsNoChargeIsAdded()
        Using rm As New StandIn
            Dim f = Open(rm)
            f.CbRefresh.PerformClick()
            f.DgvRecurringCharges.ClearSelection()
            f.DgvRecurringCharges.Rows(0).Selected = True
            ' Another user deletes the charge after the refresh.
            Dim charges = rm.Server.Data.Resource("RecurringCharges")
            charges.Remove(charges.Find(1))
            Dim before = charges.Rows.Count
            Using answered As New Dialogs(Dialogs.Yes)
                f.CbUpdate.PerformClick()
                Assert.Contains("Recurring charge NOT modified." & vbCrLf & "RecurringCharges record 1 was not found.", answered.Text)
                Assert.Contains("Recurring charge NOT added because", answered.Text)
            End Using
            Assert.Equal(before, charges.Rows.Count)
        End Using
    End Sub
End Class
