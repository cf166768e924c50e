Imports EllaLin

Public Class EditChargesTests

    ''' <summary>Opens Edit Charges and refreshes one charge type on the given day of a month before this one.</summary>
    Private Shared Function Open(rm As StandIn, chargeType As Integer, monthsBack As Integer, day As Integer) As FEditCharges
        Dim main = rm.LogIn()
        Dim f = StandIn.OpenTool(Of FEditCharges)(main, main.TsbEditCharges)
        f.CboChargeTypes.SelectedValue = chargeType
        f.DtpChargeDate.Value = New Date(Today.Year, Today.Month, day).AddMonths(-monthsBack)
        f.CbRefresh.PerformClick()
        Return f
    End Function

    Private Shared Function Listed(f As FEditCharges) As String
        Return String.Join(";", f.DgvCharges.Rows.Cast(Of DataGridViewRow).Select(Function(r) $"{r.Cells("ChargeID").Value}:{r.Cells("ChargeAmount").Value:0.##}:{r.Cells("Comment").Value}"))
    End Function

    ''' <summary>Types into a cell as a user does; moving to another cell commits the edit.</summary>
    Private Shared Sub Type(grid As DataGridView, row As Integer, column As String, text As String)
        grid.CurrentCell = grid.Rows(row).Cells(column)
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
    End Sub

    <Fact>
    Public Sub SavingChangedAmountsAndACommentUpdatesThoseCharges()
        Using rm As New StandIn
            Dim f = Open(rm, 1, 0, 1)
            Assert.Equal("Charges: 8", f.LblCharges.Text)
            Assert.Equal("9:1200:Rent;10:1150:Rent;11:1100:Rent;16:1180:Rent;12:1300:Rent;13:1250:Rent;14:950:Rent;15:975:Rent", Listed(f))
            Type(f.DgvCharges, 0, "ChargeAmount", "1234.50")
            Type(f.DgvCharges, 2, "Comment", "Rent - adjusted")
            Type(f.DgvCharges, 1, "ChargeAmount", "999")
            Using answered As New Dialogs(Dialogs.Yes)
                f.CbSave.PerformClick()
                Assert.Equal("Edit Charges: You are about to save changes to 3 charges. Are you sure you want to do this?" & Environment.NewLine & "Edit Charges: 3 charges saved!", answered.Text)
            End Using
            Assert.StartsWith("9:1234.5:Rent;10:999:Rent;11:1100:Rent - adjusted;16:1180:Rent;", Listed(f))
            Assert.Equal({"9:1234.50:Rent:1", "10:999.00:Rent:1", "11:1100.00:Rent - adjusted:1"},
                         rm.Rows("Charges").Where(Function(c) {9, 10, 11}.Contains(CInt(c("ChargeID")))).Select(Function(c) $"{c("ChargeID")}:{CDec(c("Amount")):0.00}:{c("Comment")}:{c("ChargeTypeID")}"))
        End Using
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("1200")>
    Public Sub SavingWithNothingChangedSaysSoAndPostsNothing(amount As String)
        Using rm As New StandIn
            Dim f = Open(rm, 1, 0, 1)
            rm.Server.Log = New IO.StringWriter
            If amount IsNot Nothing Then Type(f.DgvCharges, 0, "ChargeAmount", amount)
            Using answered As New Dialogs
                f.CbSave.PerformClick()
                Assert.Equal("Edit Charges: You have not changed any charges.", answered.Text)
            End Using
            Assert.DoesNotContain("/Charges", rm.Server.Log.ToString())
        End Using
    End Sub

    ''' <summary>Only charges of the chosen type on the chosen day, of current and future tenants, one row each.</summary>
    <Theory>
    <InlineData(4, 1, 28, "20:45.5:Water;21:12:Sewer;22:30:Utility setup")>
    <InlineData(3, 0, 1, "17:25:Pet rent")>
    <InlineData(1, 5, 1, "")>
    Public Sub RefreshListsTheChargesOfCurrentAndFutureTenants(chargeType As Integer, monthsBack As Integer, day As Integer, expected As String)
        Using rm As New StandIn
            Assert.Equal(expected, Listed(Open(rm, chargeType, monthsBack, day)))
        End Using
    End Sub
End Class
