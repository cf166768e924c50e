''' <summary>
''' Shows a side-by-side comparison of bank deposits for the chosen date range in the current year
''' and in each of a number of prior years, read from the Rent Manager REST service. On load the
''' form restores its saved size, splitter position and prior-year count, and fills the bank list
''' once. Refresh checks the year count, fetches each year's deposits in parallel and pivots them
''' into one row per calendar day and one Decimal column per year, with an added Feb 29 row and a
''' closing TOTAL row. The year columns are created by CreateDepositsDataTable and must carry the
''' same year-string names that RefreshDepositsGrid writes into. On closing, only valid sizes and
''' counts are saved back to settings.
''' </summary>
Public Class FBankDeposits

    ''' <summary>
    ''' Set after the first FormatBanksGrid call so the bank columns are hidden and renamed only
    ''' once.
    ''' </summary>
    Private BanksGridIsFormatted As Boolean
    Private Const sMessageBoxTitleValidationError As String = "Validation Error"

    Private Sub CbRefresh_Click(sender As Object, e As EventArgs) Handles CbRefresh.Click

        ' An empty string means the inputs passed; any other text is the error to show.
        Dim sValidationMessage As String = ValidateInputs()
        If sValidationMessage.Length > 0 Then
            MessageBox.Show(sValidationMessage, sMessageBoxTitleValidationError, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Me.Cursor = Cursors.WaitCursor
        RefreshDepositsGrid()
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub FBankDeposits_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Default range runs from the first of the current month to today.
        DtpFrom.Value = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
        DtpTo.Value = DateTime.Today

        ' Saved sizes below the form's minimum, such as zero, fall back to the minimum size.
        Me.Width = Math.Max(My.Settings.FBankDeposits_Width, Me.MinimumSize.Width)
        Me.Height = Math.Max(My.Settings.FBankDeposits_Height, Me.MinimumSize.Height)

        ScBankDeposits.SplitterDistance = Math.Max(My.Settings.FBankDeposits_ScBankDeposits_SplitterDistance, 0)

        ' Negative saved counts are clamped to zero, which still fetches the current year.
        TxYears.Text = Math.Max(My.Settings.FBankDeposits_LastPriorYears, 0)

        Me.Cursor = Cursors.WaitCursor
        RefreshBanksGrid()
        Me.Cursor = Cursors.Default

    End Sub

    Private Function RefreshDepositsGrid() As Integer 'Records refreshed

        Dim dDepFrom As Date = DtpFrom.Value, dDepTo As Date = DtpTo.Value
        Dim lBankIDs As New List(Of Integer)

        If RbSelectedBanks.Checked Then
            ' BankID is hidden in the grid, but its cell value can still be read from each
            ' selected row. If "selected banks" is not checked, the list stays empty.
            For Each row As DataGridViewRow In DgvBanks.SelectedRows
                lBankIDs.Add(row.Cells("BankID").Value)
            Next
        End If

        Dim depWebData As New RenriBex.Deposits()
        Dim lTasks As New List(Of Task(Of RenriBex.PFDataResponse(Of RenriBex.Deposits)))
        ' ValidateInputs has already checked that this parses. A negative count skips both year
        ' loops, leaving only the Date column.
        Dim iMaxYearsBack As Integer = Convert.ToInt32(TxYears.Text)

        For iYearsBack As Integer = 0 To iMaxYearsBack

            ' Declared inside the loop so each lambda captures its own offset rather than the
            ' shared loop counter.
            Dim iYearsOffset As Integer = iYearsBack * -1

            ' One task per year, added in order, so lTasks(n) and later lDeposits(n) hold the data
            ' for n years back. The To date is pushed forward one day when it is Feb 28 of a
            ' non-leap year and the target year is a leap year. For example, 2025-02-28 with
            ' offset -1 becomes 2024-02-29, so the earlier year's Feb 29 is fetched too.
            lTasks.Add(System.Threading.Tasks.Task.Run(Function() depWebData.GetDeposits(EllaLinGlobal.PFSettings.RentManagerRestURL,
                                                                                         EllaLinGlobal.PFSecurity.APIToken,
                                                                                         New RenriBex.Deposits.GetDepositsParms() With {
                                                                                             .FromDate = dDepFrom.AddYears(iYearsOffset),
                                                                                             .ToDate = If(Not Date.IsLeapYear(dDepTo.Year) AndAlso dDepTo.Month = 2 AndAlso dDepTo.Day = 28 AndAlso Date.IsLeapYear(dDepTo.Year + iYearsOffset), dDepTo.AddYears(iYearsOffset).AddDays(1), dDepTo.AddYears(iYearsOffset)),
                                                                                             .BankIDs = lBankIDs,
                                                                                             .IncludeDepositPayments = False
                                                                                             }
                                                                                          )
                                                             )
                        )

        Next

        ' Blocks the UI thread until every year's request finishes. A failed request surfaces here
        ' as an exception.
        Task.WaitAll(lTasks.ToArray)

        Dim lDeposits As New List(Of RenriBex.PFDataResponse(Of RenriBex.Deposits))

        For Each tDep In lTasks
            lDeposits.Add(tDep.Result)
        Next

        Dim dtDepositsSummary = CreateDepositsDataTable()
        ' Inclusive day count. For example, Mar 1 to Mar 5 gives 4, and the loop below then makes
        ' 5 rows.
        Dim iDays As Integer = CInt((dDepTo - dDepFrom).TotalDays)
        Dim dToday As Date
        Dim drDeposits As DataRow

        For iDaysIncrement As Integer = 0 To iDays

            dToday = DtpFrom.Value.AddDays(iDaysIncrement)
            drDeposits = dtDepositsSummary.NewRow()
            drDeposits("Date") = dToday.ToString("M/d")

            For iYearsBack As Integer = 0 To iMaxYearsBack

                Dim iCurrentYear As Integer = dDepTo.Year - iYearsBack
                ' A prior year without Feb 29 is skipped here because building that date would
                ' throw. Its cell stays empty.
                If Not Date.IsLeapYear(dToday.Year - iYearsBack) AndAlso dToday.Month = 2 AndAlso dToday.Day = 29 Then Continue For
                Dim dAdjustedToday As New Date(dToday.Year - iYearsBack, dToday.Month, dToday.Day)

                If Date.IsLeapYear(dAdjustedToday.Year) Or (Not Date.IsLeapYear(dAdjustedToday.Year) And Not (dToday.Month = 2 And dToday.Day = 29)) Then
                    ' Sums only the deposits whose TransactionDate equals this day shifted back by
                    ' iYearsBack years. The column name uses the To date's year minus iYearsBack.
                    drDeposits(iCurrentYear.ToString) = lDeposits(iYearsBack).ValueListOrEmpty.
                                                                              Where(Function(x) x.TransactionDate = dAdjustedToday).
                                                                              Sum(Function(y) y.Amount)
                End If

            Next

            dtDepositsSummary.Rows.Add(drDeposits)

            ' When the current year has no Feb 29, an extra "2/29" row is inserted right after Feb
            ' 28 so that leap prior years can still show that day.
            If Not Date.IsLeapYear(dToday.Year) And (dToday.Month = 2 And dToday.Day = 28) Then

                'We need to capture Feb 29 as well
                drDeposits = dtDepositsSummary.NewRow()
                drDeposits("Date") = "2/29"

                For iYearsBack As Integer = 0 To iMaxYearsBack

                    Dim iCurrentYear As Integer = dDepTo.Year - iYearsBack
                    ' Built from Feb 28, which exists in every year. Only leap-year columns are
                    ' filled in the next step; the others are left empty.
                    Dim dAdjustedToday As New Date(dToday.Year - iYearsBack, dToday.Month, dToday.Day)

                    If Date.IsLeapYear(dAdjustedToday.Year) Then
                        drDeposits(iCurrentYear.ToString) = lDeposits(iYearsBack).ValueListOrEmpty.
                                                                                  Where(Function(x) x.TransactionDate = New Date(dAdjustedToday.Year, 2, 29)).
                                                                                  Sum(Function(y) y.Amount)
                    End If
                Next

                dtDepositsSummary.Rows.Add(drDeposits)

            End If

        Next

        'With the exception of the last row for the Total, all rows are complete so now we add the total row.
        drDeposits = dtDepositsSummary.NewRow()
        drDeposits("Date") = "TOTAL"

        ' Each year's total sums the whole response for that year, not the daily cells above it.
        For iYearsBack As Integer = 0 To iMaxYearsBack
            drDeposits((dDepTo.Year - iYearsBack).ToString) = lDeposits(iYearsBack).ValueListOrEmpty.Sum(Function(y) y.Amount)
        Next

        dtDepositsSummary.Rows.Add(drDeposits)

        ' Removes the columns from a previous refresh, which may have had a different year count,
        ' before the new table is bound.
        DgvDeposits.Columns.Clear()
        DgvDeposits.DataSource = dtDepositsSummary
        FormatDepositsGrid()

        Return DgvDeposits.RowCount

    End Function

    Private Function FormatDepositsGrid() As Integer

        With DgvDeposits

            .ColumnHeadersDefaultCellStyle.BackColor = Color.LightGray

            .Columns("Date").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Date").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Starts at 1 to skip the Date column at index 0. Every other column is a year amount.
            For iCol As Integer = 1 To .Columns.Count - 1
                .Columns(iCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(iCol).DefaultCellStyle.Format = "N2"
                .Columns(iCol).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next

        End With

        Return DgvDeposits.RowCount

    End Function

    Private Function RefreshBanksGrid() As Integer

        Dim banksWebData As New RenriBex.Banks()
        Dim banksResp = banksWebData.GetBanks(EllaLinGlobal.PFSettings.RentManagerRestURL,
                                              EllaLinGlobal.PFSecurity.APIToken,
                                              New RenriBex.Banks.GetBanksParms())

        ' Banks are shown in SortOrder. An empty response gives an empty list instead of a null.
        DgvBanks.DataSource = banksResp.ValueListOrEmpty.OrderBy(Function(x) x.SortOrder).ToList
        If Not BanksGridIsFormatted Then
            FormatBanksGrid()
        End If

        Return DgvBanks.RowCount

    End Function

    Private Function FormatBanksGrid() As Integer

        With DgvBanks
            ' These columns are looked up by name, so they must exist on the bound bank type.
            .Columns("BankID").Visible = False
            .Columns("Description").Visible = False
            .Columns("IsActive").Visible = False
            .Columns("Reference").Visible = False
            .Columns("SortOrder").Visible = False
            .Columns("ParentBankAccountID").Visible = False
            .Columns("Name").HeaderText = "Bank"
        End With

        BanksGridIsFormatted = True

        Return DgvBanks.RowCount

    End Function

    Private Function CreateDepositsDataTable() As DataTable

        Dim dDepFrom As Date = DtpFrom.Value, dDepTo As Date = DtpTo.Value

        Dim dtDeposits As New DataTable()

        dtDeposits.Columns.Add("Date", GetType(String))

        Dim iMaxYearsBack As Integer = Convert.ToInt32(TxYears.Text)

        For iYearsBack As Integer = 0 To iMaxYearsBack
            ' dDepTo.AddYears(-n).Year always equals dDepTo.Year - n, which matches the column
            ' keys used in RefreshDepositsGrid.
            dtDeposits.Columns.Add(dDepTo.AddYears(iYearsBack * -1).Year.ToString, GetType(Decimal))
        Next

        Return dtDeposits

    End Function

    Private Function ValidateInputs() As String

        Dim iYears As Integer

        ' Checks only that the text parses as an integer. Negative values pass.
        If Not Integer.TryParse(TxYears.Text, iYears) Then
            Return "Number of years must be numeric."
        End If

        Return String.Empty

    End Function

    Private Sub TsmiCopySelectedToClipboard_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedToClipboard.Click
        Dim dgvToString As New DataGridViewHelper

        ' Puts the text produced by the helper from DgvDeposits on the clipboard.
        Clipboard.SetText(dgvToString.RowsToString(DgvDeposits, True, False, True))

    End Sub

    Private Sub RbAllBanks_CheckedChanged(sender As Object, e As EventArgs) Handles RbAllBanks.CheckedChanged

        ' With all banks chosen, the bank list is hidden and the deposits grid is widened to fill
        ' the panel, less a 5-pixel margin.
        ScBankDeposits.Panel1Collapsed = RbAllBanks.Checked
        DgvDeposits.Width = ScBankDeposits.Panel2.Width - 5

    End Sub

    Private Sub FBankDeposits_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Dim iNumber As Integer

        ' Values that are not numeric are not saved, so the previous saved count is kept.
        If Integer.TryParse(TxYears.Text, iNumber) Then
            My.Settings.FBankDeposits_LastPriorYears = iNumber
        End If

        ' Sizes below the minimum are not saved, matching the clamping done in Load.
        If Me.Width >= Me.MinimumSize.Width Then
            My.Settings.FBankDeposits_Width = Me.Width
        End If

        If Me.Height >= Me.MinimumSize.Height Then
            My.Settings.FBankDeposits_Height = Me.Height
        End If

        My.Settings.FBankDeposits_ScBankDeposits_SplitterDistance = ScBankDeposits.SplitterDistance

    End Sub

End Class
