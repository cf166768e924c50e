' Lists tenants whose rent figures for a date range meet a balance threshold and posts a late-fee
' charge to each tenant selected in the grid. Load fills the combo boxes and restores the
' last-used inputs and window size from user settings, and FormClosing writes them back. Refresh
' validates the threshold, fetches tenant models through PrivoNo.Tenants from the REST service,
' turns them into a DataTable and binds DgvTenants. Charge validates the inputs, asks for
' confirmation, builds one RenriBex.Charge per selected row and sends the whole list in a single
' CreateCharges call.
Imports RenriBex.PFDataSystem
Imports RenriBex.StringEnums
Public Class FChargeLateFees
    ''' <summary>
    ''' Checked after every bind in RefreshTenantGrid; while it is False, FormatTenantGrid runs
    ''' again on the newly bound columns.
    ''' </summary>
    Private TenantGridFormatted As Boolean
    Private Sub CbRefresh_Click(sender As Object, e As EventArgs) Handles CbRefresh.Click
        ' RefreshTenantGrid's result is ignored here; when validation fails it has already shown
        ' its own warning, so the cursor is simply restored.
        Cursor = Cursors.WaitCursor
        RefreshTenantGrid()
        Cursor = Cursors.Default
    End Sub

    Private Sub FChargeLateFees_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Dim uihTemp As New UIHelper
        uihTemp.PopulateChargeTypesDropDown(CboRentChargeTypes, True, False)
        ' Must follow PopulateChargeTypesDropDown so the late-fee combo receives the same filled
        ' list of charge types.
        uihTemp.CloneComboBox(CboRentChargeTypes, CboLateFeeChargeTypes)
        uihTemp.PopulateTenantsUserDefinedFieldsDropDown(CboUDFs, True)

        ' The default search range runs from the first day of the current month through today.
        DtpStartDate.Value = GetFirstDateOfMonth(Today)
        DtpEndDate.Value = Today

        ' Setting CboUDFs.SelectedValue fires CboUDFs_SelectedValueChanged, which may clear and
        ' disable TxUDFValue; the saved text is assigned afterwards, so that handler does not wipe
        ' it.
        CboRentChargeTypes.SelectedValue = My.Settings.FChargeLateFees_LastRentChargeTypeID
        CboLateFeeChargeTypes.SelectedValue = My.Settings.FChargeLateFees_LastLateFeeChargeTypeID
        CboUDFs.SelectedValue = My.Settings.FChargeLateFees_LastUserDefinedFieldID
        TxUDFValue.Text = My.Settings.FChargeLateFees_LastUserDefinedValue
        TxLateFeeMemo.Text = My.Settings.FChargeLateFees_LastLateFeeMemo
        TxLateFeeAmount.Text = My.Settings.FChargeLateFees_LastLateFeeAmount.ToString()
        ChkAppendMonthYear.Checked = My.Settings.FChargeLateFees_ChkAppendMonthYear_Checked
        TxRentBalanceThreshold.Text = My.Settings.FChargeLateFees_LastRentBalanceThreshold.ToString()


        ' Restored size is never smaller than the form's minimum; for example, a saved width of
        ' 300 with a minimum of 640 opens at 640.
        Dim szTemp As Size = MinimumSize()
        Width = Math.Max(My.Settings.FChargeLateFees_Width, szTemp.Width)
        Height = Math.Max(My.Settings.FChargeLateFees_Height, szTemp.Height)

        Cursor = Cursors.Default
    End Sub

    Private Sub FChargeLateFees_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        My.Settings.FChargeLateFees_LastRentChargeTypeID = CboRentChargeTypes.SelectedValue
        My.Settings.FChargeLateFees_LastLateFeeChargeTypeID = CboLateFeeChargeTypes.SelectedValue
        My.Settings.FChargeLateFees_LastUserDefinedFieldID = CboUDFs.SelectedValue
        My.Settings.FChargeLateFees_LastUserDefinedValue = TxUDFValue.Text
        My.Settings.FChargeLateFees_LastLateFeeMemo = TxLateFeeMemo.Text
        My.Settings.FChargeLateFees_ChkAppendMonthYear_Checked = ChkAppendMonthYear.Checked
        ' Numeric settings are saved only when the text passes IsNumeric, so an invalid entry
        ' leaves the previously stored value in place.
        If IsNumeric(TxRentBalanceThreshold.Text) Then My.Settings.FChargeLateFees_LastRentBalanceThreshold = CDec(TxRentBalanceThreshold.Text)
        If IsNumeric(TxLateFeeAmount.Text) Then My.Settings.FChargeLateFees_LastLateFeeAmount = Convert.ToDecimal(TxLateFeeAmount.Text)

        Dim szTemp As Size = MinimumSize()
        ' A size below the minimum is not stored, so the next Load never has to correct it.
        If Width >= szTemp.Width Then My.Settings.FChargeLateFees_Width = Width
        If Height >= szTemp.Height Then My.Settings.FChargeLateFees_Height = Height
    End Sub

    ''' <summary>
    ''' Returns the negative code from ValidateSearchInputs when the threshold is invalid, otherwise
    ''' the number of tenants bound to the grid.
    ''' </summary>
    Private Function RefreshTenantGrid() As Integer
        Dim intTemp As Integer = ValidateSearchInputs()
        If intTemp < 0 Then Return intTemp

        Dim objTenant As New PrivoNo.Tenants
        Dim lstTenants As List(Of PrivoNo.Tenants.TenantDisplayModelForLateFees)
        ' A UDF value of -2 means no user-defined field filter, so the call without field ID and
        ' value is used.
        If CboUDFs.SelectedValue = -2 Then
            lstTenants = objTenant.GetTenantsToChargeLateFees(PFSettings.RentManagerRestURL, PFSecurity.APIToken, CboRentChargeTypes.SelectedValue, DtpStartDate.Value, DtpEndDate.Value, Convert.ToDecimal(TxRentBalanceThreshold.Text))
        Else
            lstTenants = objTenant.GetTenantsToChargeLateFees(PFSettings.RentManagerRestURL, PFSecurity.APIToken, CboRentChargeTypes.SelectedValue, DtpStartDate.Value, DtpEndDate.Value, Convert.ToDecimal(TxRentBalanceThreshold.Text), CboUDFs.SelectedValue, TxUDFValue.Text)
        End If

        ' Column names built in CreateTenantDatatable are the names FormatTenantGrid and
        ' CbCharge_Click look up, so all three must stay in step.
        DgvTenants.DataSource = CreateTenantDatatable(lstTenants)
        LblTotalTenants.Text = "Total Tenants: " & lstTenants.Count.ToString

        If Not TenantGridFormatted Then FormatTenantGrid()
        Return lstTenants.Count
    End Function

    ''' <summary>
    ''' Hides ID and helper columns, renames headers and applies number formats; it needs the grid
    ''' already bound, because the columns are looked up by name. Always returns 0.
    ''' </summary>
    Private Function FormatTenantGrid() As Integer
        With DgvTenants
            .Columns("PropertyID").Visible = False
            .Columns("ShortName").HeaderText = "Property"

            .Columns("UnitID").Visible = False
            .Columns("UnitName").HeaderText = "Unit"

            .Columns("TenantID").Visible = False
            .Columns("TenantDisplayID").HeaderText = "Acct Num"
            .Columns("TenantDisplayID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("FullName").HeaderText = "Tenant"

            .Columns("LastName").Visible = False
            .Columns("FirstName").Visible = False

            ' Only the month-to-date rent figures and prior credit balance stay visible;
            ' TotalBalance is carried in the table but hidden.
            .Columns("TotalBalance").Visible = False

            .Columns("PriorCreditBalance").HeaderText = "Prior CREDIT Balance"
            ' N2 shows two decimals with group separators, for example 1234.5 as 1,234.50.
            .Columns("PriorCreditBalance").DefaultCellStyle.Format = "N2"
            .Columns("PriorCreditBalance").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            .Columns("RentCharges").HeaderText = "MTD Rent Charges"
            .Columns("RentCharges").DefaultCellStyle.Format = "N2"
            .Columns("RentCharges").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            .Columns("RentCredits").HeaderText = "MTD Rent Credits"
            .Columns("RentCredits").DefaultCellStyle.Format = "N2"
            .Columns("RentCredits").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            .Columns("Payments").HeaderText = "MTD Total Payments"
            .Columns("Payments").DefaultCellStyle.Format = "N2"
            .Columns("Payments").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            .Columns("RentBalance").HeaderText = "MTD Rent Balance"
            .Columns("RentBalance").DefaultCellStyle.Format = "N2"
            .Columns("RentBalance").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            .Columns("UserDefinedFieldID").Visible = False
            .Columns("UserDefinedValue").Visible = False

        End With
        Return 0
    End Function

    Private Sub CbCharge_Click(sender As Object, e As EventArgs) Handles CbCharge.Click
        Dim strRowState As String

        ' ValidateChargeInputs shows its own warning for each failure, so this handler just stops.
        If ValidateChargeInputs() < 0 Then Return

        ' Plural suffix used in both messages: one selected row gives an empty suffix, three give
        ' "s". Zero rows cannot reach here because validation requires a selection.
        strRowState = If(DgvTenants.SelectedRows.Count <> 1, "s", String.Empty)

        ' The amount format renders 25 as $25.00 and 1234.5 as $1,234.50.
        Dim strMessage As String = $"You are about to add a {Convert.ToDecimal(TxLateFeeAmount.Text).ToString("$#,##0.00")} {CboLateFeeChargeTypes.Text} charge to {DgvTenants.SelectedRows.Count.ToString()} tenant{strRowState}. Are you sure you want to do this?"
        Dim vbrResult As MsgBoxResult = MessageBox.Show(strMessage, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If vbrResult <> DialogResult.Yes Then Return

        Cursor = Cursors.WaitCursor
        Dim lstCharges As New List(Of RenriBex.Charge)
        ' Charges are built in property, unit, then tenant-name order rather than the order in
        ' which rows were selected.
        For Each dgvrTenant As DataGridViewRow In DgvTenants.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(dgvr) dgvr.Cells("ShortName").Value).ThenBy(Function(dgvr) dgvr.Cells("UnitName").Value).ThenBy(Function(dgvr) dgvr.Cells("FullName").Value)
            ' Every charge is dated today with the same type and amount; when ChkAppendMonthYear
            ' is checked, the memo gets " - " plus today's full month name and four-digit year.
            lstCharges.Add(New RenriBex.Charge With {
                .ChargeID = -1,
                .ChargeTypeID = CboLateFeeChargeTypes.SelectedValue,
                .AccountType = "Customer",
                .AccountID = dgvrTenant.Cells("TenantID").Value,
                .PropertyID = dgvrTenant.Cells("PropertyID").Value,
                .UnitID = dgvrTenant.Cells("UnitID").Value,
                .TransactionDate = Today,
                .Comment = TxLateFeeMemo.Text & If(ChkAppendMonthYear.Checked, $" - {MonthName(Month(Today), False)} {Year(Today).ToString()}", String.Empty),
                .Amount = Convert.ToDecimal(TxLateFeeAmount.Text)
                })
        Next

        ' All charges go in one request, and success or failure is judged for the batch as a whole
        ' by ReturnCode 0. The grid is not refreshed afterwards.
        Dim pfdTemp As RenriBex.PFDataResponse = New RenriBex.Charge().CreateCharges(PFSettings.RentManagerRestURL, PFSecurity.APIToken, lstCharges)
        Dim msoiconIcon As MessageBoxIcon

        If pfdTemp.ReturnCode = 0 Then
            ' The count is the number of charges built, which equals the number of selected rows.
            strMessage = $"{lstCharges.Count.ToString()} late fee charge{strRowState} assessed!"
            msoiconIcon = MessageBoxIcon.Information
        Else
            strMessage = $"Charge{strRowState} NOT assessed.{vbCrLf}{pfdTemp.ErrorMessage}"
            msoiconIcon = MessageBoxIcon.Error
        End If

        Cursor = Cursors.Default
        MessageBox.Show(strMessage, Text, MessageBoxButtons.OK, msoiconIcon)
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, returning -1 through -7. The
    ''' threshold is checked again here because its text may have changed since the last refresh.
    ''' </summary>
    Private Function ValidateChargeInputs() As Integer
        If DgvTenants.SelectedRows.Count <= 0 Then
            MessageBox.Show($"You have not selected any tenants.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -1
        End If
        If TxLateFeeMemo.Text.Length <= 0 Then
            MessageBox.Show($"You must enter a memo for the charges.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -2
        End If
        If TxLateFeeAmount.Text.Length <= 0 Then
            MessageBox.Show($"You must enter a late fee for the charges.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -3
        End If
        If Not IsNumeric(TxLateFeeAmount.Text) Then
            MessageBox.Show($"The charge amount must be numeric.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -4
        End If
        If TxRentBalanceThreshold.Text.Length <= 0 Then
            MessageBox.Show($"You must enter a Rent Balance Threshold.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -5
        End If
        If Not IsNumeric(TxRentBalanceThreshold.Text) Then
            MessageBox.Show($"The Rent Balance Threshold must be numeric.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -6
        End If
        Dim uihTemp As New UIHelper
        ' A nonzero result from the combo box check on the whole form returns -7; no message is
        ' shown here for that case.
        If uihTemp.ValidateComboBoxValuesOnForm(Me) <> 0 Then
            Return -7
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Only the threshold is checked before a search, since it is the one free-text value the fetch
    ''' converts to Decimal.
    ''' </summary>
    Private Function ValidateSearchInputs() As Integer
        If TxRentBalanceThreshold.Text.Length <= 0 Then
            MessageBox.Show($"You must enter a Rent Balance Threshold.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -1
        End If
        If Not IsNumeric(TxRentBalanceThreshold.Text) Then
            MessageBox.Show($"The Rent Balance Threshold must be numeric.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -2
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Both copy commands use the same helper call and differ only in its last flag, which is True
    ''' for the selected-rows command.
    ''' </summary>
    Private Sub TsmiCopyAllRows_Click(sender As Object, e As EventArgs) Handles TsmiCopyAllRows.Click
        Dim dtgtemp As New DataGridViewHelper
        Clipboard.SetText(dtgtemp.RowsToString(DgvTenants, True, False, False))
    End Sub
    Private Sub TsmiCopySelectedRows_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedRows.Click
        Dim dtgtemp As New DataGridViewHelper
        Clipboard.SetText(dtgtemp.RowsToString(DgvTenants, True, False, True))
    End Sub

    ''' <summary>
    ''' Runs after every bind; each refresh binds a new DataTable with new columns, so the sort mode
    ''' is applied again each time.
    ''' </summary>
    Private Sub DgvTenants_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DgvTenants.DataBindingComplete
        Dim dgvhTemp As New DataGridViewHelper
        dgvhTemp.SetGridSortMode(DgvTenants, DataGridViewColumnSortMode.Automatic)
    End Sub

    ''' <summary>
    ''' Typed columns make the grid sort balances and IDs numerically rather than as text. An empty
    ''' list yields a table with all columns and no rows, so the grid still gets its columns and the
    ''' count shows 0.
    ''' </summary>
    Private Function CreateTenantDatatable(TenantList As List(Of PrivoNo.Tenants.TenantDisplayModelForLateFees)) As DataTable
        Dim dtTemp As New DataTable
        Dim drTemp As DataRow

        dtTemp.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        dtTemp.Columns.Add("ShortName", Type.GetType("System.String"))
        dtTemp.Columns.Add("UnitID", Type.GetType("System.Int32"))
        dtTemp.Columns.Add("UnitName", Type.GetType("System.String"))
        dtTemp.Columns.Add("TenantID", Type.GetType("System.Int32"))
        dtTemp.Columns.Add("TenantDisplayID", Type.GetType("System.Int32"))
        dtTemp.Columns.Add("FullName", Type.GetType("System.String"))
        dtTemp.Columns.Add("LastName", Type.GetType("System.String"))
        dtTemp.Columns.Add("FirstName", Type.GetType("System.String"))
        dtTemp.Columns.Add("TotalBalance", Type.GetType("System.Decimal"))
        dtTemp.Columns.Add("PriorCreditBalance", Type.GetType("System.Decimal"))
        dtTemp.Columns.Add("RentCharges", Type.GetType("System.Decimal"))
        dtTemp.Columns.Add("RentCredits", Type.GetType("System.Decimal"))
        dtTemp.Columns.Add("Payments", Type.GetType("System.Decimal"))
        dtTemp.Columns.Add("RentBalance", Type.GetType("System.Decimal"))
        dtTemp.Columns.Add("UserDefinedFieldID", Type.GetType("System.Int32"))
        dtTemp.Columns.Add("UserDefinedValue", Type.GetType("System.String"))

        For Each tntctTemp As PrivoNo.Tenants.TenantDisplayModelForLateFees In TenantList
            drTemp = dtTemp.NewRow()

            drTemp("PropertyID") = tntctTemp.PropertyID
            drTemp("ShortName") = tntctTemp.ShortName
            drTemp("UnitID") = tntctTemp.UnitID
            drTemp("UnitName") = tntctTemp.UnitName
            drTemp("TenantID") = tntctTemp.TenantID
            drTemp("TenantDisplayID") = tntctTemp.TenantDisplayID
            drTemp("FullName") = tntctTemp.FullName
            drTemp("LastName") = tntctTemp.LastName
            drTemp("FirstName") = tntctTemp.FirstName
            drTemp("TotalBalance") = tntctTemp.TotalBalance
            drTemp("PriorCreditBalance") = tntctTemp.PriorCreditBalance
            drTemp("RentCharges") = tntctTemp.RentCharges
            drTemp("RentCredits") = tntctTemp.RentCredits
            drTemp("Payments") = tntctTemp.Payments
            drTemp("RentBalance") = tntctTemp.RentBalance
            drTemp("UserDefinedFieldID") = tntctTemp.UserDefinedFieldID
            drTemp("UserDefinedValue") = tntctTemp.UserDefinedValue
            dtTemp.Rows.Add(drTemp)
        Next
        Return dtTemp
    End Function

    Private Sub CboUDFs_SelectedValueChanged(sender As Object, e As EventArgs) Handles CboUDFs.SelectedValueChanged
        ' Skips change events where nothing is selected or the value is not yet numeric, which can
        ' happen while the combo box is being filled.
        If Not IsNumeric(CboUDFs.SelectedValue) Or CboUDFs.SelectedIndex = -1 Then Exit Sub
        ' Choosing the no-filter entry (-2) clears and disables the value box, so no stale text is
        ' saved or typed against an unused filter.
        If CboUDFs.SelectedValue = -2 Then
            TxUDFValue.Text = String.Empty
            TxUDFValue.Enabled = False
        Else
            TxUDFValue.Enabled = True
        End If
    End Sub
End Class
