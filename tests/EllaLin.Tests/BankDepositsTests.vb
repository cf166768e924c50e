Imports EllaLin

Public Class BankDepositsTests

    ''' <summary>Lists the banks, then refreshes all or the chosen banks over this month with prior years.</summary>
    <Fact>
    Public Sub RefreshFillsTheDayByYearTableFromTheDeposits()
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim f = StandIn.OpenTool(Of FBankDeposits)(main, main.TsbDeposits)
            Dim listed = f.DgvBanks.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value))
            Assert.Equal(rm.Rows("Banks").OrderBy(Function(b) CInt(b("SortOrder"))).Select(Function(b) CStr(b("Name"))), listed)
            Assert.Equal({"Name"}, f.DgvBanks.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.Name))

            Dim runs As (Years As String, Banks As Integer())() = {("0", {}), ("2", {}), ("2", {2}), ("1", {1, 3})}
            For Each run In runs
                f.RbSelectedBanks.Checked = run.Banks.Length > 0
                f.DgvBanks.ClearSelection()
                For Each r As DataGridViewRow In f.DgvBanks.Rows
                    r.Selected = run.Banks.Contains(CInt(r.Cells("BankID").Value))
                Next
                f.TxYears.Text = run.Years
                f.CbRefresh.PerformClick()

                Dim table = AssertPivot(rm, f, run.Banks)
                Dim total = table.Rows(table.Rows.Count - 1)
                Assert.True(CDec(total(1)) > 0)
                f.DgvDeposits.ClearSelection()
                f.DgvDeposits.Rows(table.Rows.Count - 1).Selected = True
                f.TsmiCopySelectedToClipboard.PerformClick()
                Assert.Equal(String.Join(vbTab, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)) & vbCrLf &
                             "TOTAL" & String.Concat(total.ItemArray.Skip(1).Select(Function(v) vbTab & CDec(v).ToString("N2"))), Clipboard.GetText())
            Next
        End Using
    End Sub

    ''' <summary>
    ''' 2/29 gets its own row: after 2/28 of a non-leap year for the leap prior years, also when the
    ''' range ends on 2/28, and empty for the non-leap prior years of a leap year.
    ''' </summary>
    <Theory>
    <InlineData("2025-02-27", "2025-03-01", "2/27,2/28,2/29,3/1,TOTAL", "2025")>
    <InlineData("2025-02-27", "2025-02-28", "2/27,2/28,2/29,TOTAL", "2025")>
    <InlineData("2024-02-28", "2024-03-01", "2/28,2/29,3/1,TOTAL", "2023")>
    Public Sub ALeapDayHasARowFilledOnlyForLeapYears(from As String, [to] As String, dates As String, emptyYear As String)
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim f = StandIn.OpenTool(Of FBankDeposits)(main, main.TsbDeposits)
            f.DtpFrom.Value = Date.Parse(from)
            f.DtpTo.Value = Date.Parse([to])
            f.TxYears.Text = "1"
            f.CbRefresh.PerformClick()

            Dim table = AssertPivot(rm, f, {})
            Assert.Equal(dates.Split(","c), table.AsEnumerable().Select(Function(r) CStr(r("Date"))))
            Dim leapDay = table.AsEnumerable().Single(Function(r) CStr(r("Date")) = "2/29")
            Assert.Equal(DBNull.Value, leapDay(emptyYear))
            Assert.Equal(1734.56D, leapDay(table.Columns.Cast(Of DataColumn).Skip(1).Single(Function(c) c.ColumnName <> emptyYear).ColumnName))
        End Using
    End Sub

    <Fact>
    Public Sub ANonNumericYearsValueShowsTheCodesMessage()
        Using rm As New StandIn, answered As New Dialogs
            Dim main = rm.LogIn()
            Dim f = StandIn.OpenTool(Of FBankDeposits)(main, main.TsbDeposits)
            f.TxYears.Text = "two"
            f.CbRefresh.PerformClick()
            Assert.Equal("Validation Error: Number of years must be numeric.", answered.Text)
            Assert.Equal(0, f.DgvDeposits.RowCount)
        End Using
    End Sub

    ''' <summary>
    ''' Checks every day cell and the TOTAL row against the stand-in's deposits of those banks (all
    ''' when none given); the range lies within one calendar year.
    ''' </summary>
    Private Shared Function AssertPivot(rm As StandIn, f As FBankDeposits, banks As Integer()) As DataTable
        Dim table = CType(f.DgvDeposits.DataSource, DataTable)
        Dim deposits = rm.Rows("Deposits").Where(Function(d) banks.Length = 0 OrElse banks.Contains(CInt(d("BankID")))).ToList()
        Dim sum = Function(a As Date, b As Date) deposits.Where(Function(d) CDate(d("TransactionDate")) >= a AndAlso CDate(d("TransactionDate")) <= b).Sum(Function(d) CDec(d("Amount")))
        Dim dFrom = f.DtpFrom.Value.Date, dTo = f.DtpTo.Value.Date
        Dim days = Enumerable.Range(0, CInt((dTo - dFrom).TotalDays) + 1).Select(Function(i) dFrom.AddDays(i).ToString("M/d"))
        Assert.Equal(days.Where(Function(d) d <> "2/29").Concat({"TOTAL"}), table.AsEnumerable().Select(Function(r) CStr(r("Date"))).Where(Function(d) d <> "2/29"))
        For y = 0 To CInt(f.TxYears.Text)
            Dim year = dTo.Year - y
            Assert.Equal(year.ToString(), table.Columns(y + 1).ColumnName)
            Dim total = table.Rows(table.Rows.Count - 1)
            Assert.Equal("TOTAL", total("Date"))
            ' A range ending on 2/28 of a non-leap year takes in 2/29 of the leap prior years.
            Dim yearTo = If(Not Date.IsLeapYear(dTo.Year) AndAlso dTo.Month = 2 AndAlso dTo.Day = 28 AndAlso Date.IsLeapYear(year), dTo.AddYears(-y).AddDays(1), dTo.AddYears(-y))
            Assert.Equal(sum(dFrom.AddYears(-y), yearTo), total(y + 1))
            For Each r As DataRow In table.Rows
                If r Is total Then Continue For
                Dim md = CStr(r("Date")).Split("/"c).Select(Function(s) CInt(s)).ToArray()
                If md(0) = 2 AndAlso md(1) = 29 AndAlso Not Date.IsLeapYear(year) Then
                    Assert.Equal(DBNull.Value, r(y + 1))
                Else
                    Dim day As New Date(year, md(0), md(1))
                    Assert.Equal(sum(day, day), r(y + 1))
                End If
            Next
        Next
        Return table
    End Function
End Class
