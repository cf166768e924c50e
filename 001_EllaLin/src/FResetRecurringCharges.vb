''' <summary>
''' Lets a user pick a charge type, an optional user-defined field filter and two rent dates, lists
''' the tenants' recurring charges that a remote service returns, and splits each selected charge
''' into two. Load fills the drop-downs and restores the last choices and size from My.Settings, and
''' FormClosing writes them back. Refresh fetches rows through PrivoNo.Tenants, turns them into a
''' DataTable and formats the grid. Update first moves each selected charge's From Date forward,
''' then creates a closed-off charge for the earlier period at the prior amount. The grid's column
''' names link the DataTable, the formatting and the cell lookups used during the update.
''' </summary>
Public Class FResetRecurringCharges
    ''' <summary>
    ''' Checked after each refresh; the column formatting runs only while this is False.
    ''' </summary>
    Private RecurringChargesGridFormatted As Boolean
    Private Sub FResetRecurringCharges_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        Dim UIHelper As New UIHelper
        UIHelper.PopulateChargeTypesDropDown(CboChargeTypes, True, False)
        UIHelper.PopulateTenantsUserDefinedFieldsDropDown(CboUDFs, True)
        ' Both dates are snapped to the 1st of a month: any day in month M gives the 1st of M-1 as
        ' the prior date and the 1st of M as the new date.
        DtpPriorRentDate.Value = RenriBex.PFDataSystem.GetFirstDateOfMonth(DateAdd(DateInterval.Month, -1, Date.Today))
        DtpNewRentDate.Value = RenriBex.PFDataSystem.GetFirstDateOfMonth(Date.Today)
        ' Restores the last selections; this happens after the drop-downs are filled so the saved
        ' values can match their items.
        CboChargeTypes.SelectedValue = My.Settings.FResetRecurringCharges_LastRentChargeTypeID
        CboUDFs.SelectedValue = My.Settings.FResetRecurringCharges_LastUserDefinedFieldID
        TxUDFValue.Text = My.Settings.FResetRecurringCharges_LastUserDefinedValue
        ' Saved sizes below the minimum are raised to it, so a saved width of 0 with a minimum
        ' width of 600 opens the form 600 wide.
        With Me.MinimumSize
            Me.Width = Math.Max(My.Settings.FResetRecurringCharges_Width, .Width)
            Me.Height = Math.Max(My.Settings.FResetRecurringCharges_Height, .Height)
        End With
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub CbRefresh_Click(sender As Object, e As EventArgs) Handles CbRefresh.Click
        Me.Cursor = Cursors.WaitCursor
        RefreshRecurringChargesGrid()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub FResetRecurringCharges_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Stores the selections so the next Load can restore them.
        My.Settings.FResetRecurringCharges_LastRentChargeTypeID = CboChargeTypes.SelectedValue
        My.Settings.FResetRecurringCharges_LastUserDefinedFieldID = CboUDFs.SelectedValue
        My.Settings.FResetRecurringCharges_LastUserDefinedValue = TxUDFValue.Text
        With Me.MinimumSize
            ' A dimension is saved only when it is at least the minimum, so a smaller value never
            ' overwrites the stored size.
            If Me.Width >= .Width Then My.Settings.FResetRecurringCharges_Width = Me.Width
            If Me.Height >= .Height Then My.Settings.FResetRecurringCharges_Height = Me.Height
        End With
    End Sub

    Private Function RefreshRecurringChargesGrid() As Integer
        ' Any negative validation code stops the refresh and is passed back unchanged; otherwise
        ' the result is the number of rows loaded.
        Dim ValidationResult As Integer = ValidateInputs()
        If ValidationResult < 0 Then Return ValidationResult
        Dim Tenants As New PrivoNo.Tenants

        'get the data
        Dim ReturnData As List(Of PrivoNo.Tenants.TenantDisplayModelForRecurringCharges)
        ' A UDF selection of -2 drops the filter and calls the overload without a field ID and
        ' value; any other value passes both the field and the typed text.
        If CboUDFs.SelectedValue = -2 Then
            'UDF should not be considered.
            ReturnData = Tenants.GetTenantsToResetRecurringCharges(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, CboChargeTypes.SelectedValue, DtpPriorRentDate.Value)
        Else
            'UDF should be considered.
            ReturnData = Tenants.GetTenantsToResetRecurringCharges(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, CboChargeTypes.SelectedValue, DtpPriorRentDate.Value, CboUDFs.SelectedValue, TxUDFValue.Text)
        End If

        ' display the data
        DgvRecurringCharges.DataSource = CreateRecurringChargeDatatable(ReturnData)
        ' The label shows the number of items the service returned, which is also this function's
        ' return value.
        LblRecurringCharges.Text = "Recurring Charges: " & ReturnData.Count.ToString
        ' Formatting looks up columns by name, so it must run after the DataSource is set.
        If Not RecurringChargesGridFormatted Then FormatRecurringChargesGrid()

        Return ReturnData.Count
    End Function

    ''' <summary>
    ''' Hides ID and helper columns and renames the visible ones; every name here must exist in the
    ''' table built by CreateRecurringChargeDatatable or the lookup fails. Hidden columns such as
    ''' ChargeTypeID, Frequency and UnitID stay readable by ResetRecurringCharges.
    ''' </summary>
    Private Function FormatRecurringChargesGrid() As Integer
        With DgvRecurringCharges
            .Columns("RecurringChargeID").Visible = False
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
            .Columns("UserDefinedFieldID").Visible = False
            .Columns("UserDefinedValue").Visible = False
            .Columns("ChargeTypeID").Visible = False
            .Columns("ChargeTypeName").Visible = False
            .Columns("TransactionDate").Visible = False
            .Columns("FromDate").HeaderText = "Current Recurring Charge From Date"
            .Columns("ToDate").HeaderText = "Current Recurring Charge To Date"
            .Columns("Frequency").Visible = False
            .Columns("ChargeAmount").HeaderText = "Prior Recurring Charge Amount"
            .Columns("ChargeAmount").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' N2 shows amounts with two decimals and group separators, so 1234.5 displays as
            ' 1,234.50.
            .Columns("ChargeAmount").DefaultCellStyle.Format = "N2"
            .Columns("RecurringChargeAmount").HeaderText = "Current Recurring Charge Amount"
            .Columns("RecurringChargeAmount").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("RecurringChargeAmount").DefaultCellStyle.Format = "N2"
            .Columns("Comment").HeaderText = "Current Recurring Charge Comment"
        End With
        Return 0
    End Function

    ''' <summary>
    ''' Both callers treat a negative return as a failure code and return it; the present body
    ''' returns 0, so they always go on.
    ''' </summary>
    Private Function ValidateInputs() As Integer
        Return 0
    End Function

    Public Function ResetRecurringCharges()
        Dim validationResult As Integer = ValidateInputs()
        If validationResult < 0 Then Return validationResult
        Dim s As String
        ' The suffix is empty for exactly one selected row and "s" otherwise, and it is reused in
        ' every later message.
        If DgvRecurringCharges.SelectedRows.Count = 1 Then s = String.Empty Else s = "s"
        ' The prompt shows the new From Date and the day before it, so a new date of the 1st of
        ' month M ends the created charge on the last day of M-1.
        Dim strPrompt As String = "You are about to do the following to each of the " _
                & DgvRecurringCharges.SelectedRows.Count.ToString & " row" & s & " selected:" & vbCrLf & vbCr _
                & "1. Modify the ""Current Recurring Charge"" such that the ""From Date"" will be " & DtpNewRentDate.Value.ToString("M/d/yyyy") & "." & vbCrLf _
                & "2. Create a new recurring charge such that the ""From Date"" will be the value displayed in the ""Current Recurring Charge From Date"" column, the ""To Date"" will be " _
                & DateAdd(DateInterval.Day, -1, DtpNewRentDate.Value).ToString("M/d/yyyy") & ", and the ""Amount"" will be the value displayed in the ""Prior Recurring Charge Amount"" column." & vbCr & vbCr _
                & "Are you sure you want to do this?"
        ' Any answer but Yes returns -999 before any data is sent.
        If MessageBox.Show(strPrompt, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return -999
        'get the recurring charges lists
        Dim lstRecurringChargeModifications As New List(Of RenriBex.RecurringCharge)
        Dim lstNewRecurringCharges As New List(Of RenriBex.RecurringCharge)
        ' Selected rows are sorted by property, unit and tenant name, so both lists are built in
        ' the same order.
        For Each dgvRow As DataGridViewRow In DgvRecurringCharges.SelectedRows.OfType(Of DataGridViewRow).OrderBy(Function(dgvr) dgvr.Cells("ShortName").Value).ThenBy(Function(dgvr) dgvr.Cells("UnitName").Value).ThenBy(Function(dgvr) dgvr.Cells("FullName").Value)
            ' The edit entry carries only the charge ID and the new From Date.
            lstRecurringChargeModifications.Add(New RenriBex.RecurringCharge With {.RecurringChargeID = dgvRow.Cells("RecurringChargeID").Value, _
                                                                                           .FromDate = DtpNewRentDate.Value})
            ' The created charge has ID -1 and covers the old From Date through the day before the
            ' new date at the prior amount; a DBNull From Date becomes Nothing.
            lstNewRecurringCharges.Add(New RenriBex.RecurringCharge With {.RecurringChargeID = -1, _
                                                                                           .FromDate = If(Not IsDBNull(dgvRow.Cells("FromDate").Value), dgvRow.Cells("FromDate").Value, Nothing), _
                                                                                           .ToDate = DateAdd(DateInterval.Day, -1, DtpNewRentDate.Value), _
                                                                                           .ChargeTypeID = dgvRow.Cells("ChargeTypeID").Value, _
                                                                                           .Comment = String.Empty, _
                                                                                           .EntityKeyID = dgvRow.Cells("TenantID").Value, _
                                                                                           .EntityType = Convert.ToInt32(RenriBex.PFEntity.piTenant), _
                                                                                           .Frequency = dgvRow.Cells("Frequency").Value, _
                                                                                           .UnitID = dgvRow.Cells("UnitID").Value, _
                                                                                           .Amount = dgvRow.Cells("ChargeAmount").Value})
        Next dgvRow
        ' The edit runs first, and the create call is made only when it returns code 0.
        Dim PfRecurringCharge As New RenriBex.RecurringCharge
        Dim pdr As RenriBex.PFDataResponse = PfRecurringCharge.EditRecurringCharges(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, lstRecurringChargeModifications, "FromDate")
        If pdr.ReturnCode = 0 Then
            'now post the new recurring charges
            strPrompt = lstRecurringChargeModifications.Count.ToString & " recurring charge" & s & " modified!"
            Dim iMbIcon As MessageBoxIcon = MessageBoxIcon.Information
            ' The result starts at the number edited and grows by the same count if the create
            ' call succeeds, so 3 rows give 3 or 6.
            Dim NewRecurringChargeResult As Integer = lstRecurringChargeModifications.Count
            Dim pdr2 As RenriBex.PFDataResponse = PfRecurringCharge.CreateRecurringCharges(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, lstNewRecurringCharges)
            If pdr2.ReturnCode = 0 Then
                strPrompt &= vbCrLf & vbCrLf & lstRecurringChargeModifications.Count.ToString & " recurring charge" & s & " added!"
                iMbIcon = MessageBoxIcon.Information
                NewRecurringChargeResult += lstRecurringChargeModifications.Count
            Else
                strPrompt &= "Recurring charge" & s & " NOT added." & vbCrLf & pdr2.ErrorMessage
                iMbIcon = MessageBoxIcon.Error
                ' When the edit succeeded but the create failed, the create call's code is
                ' returned.
                NewRecurringChargeResult = pdr2.ReturnCode
            End If
            ' A single message reports both steps, using the icon chosen by the create call's
            ' outcome.
            MessageBox.Show(strPrompt, Me.Text, MessageBoxButtons.OK, iMbIcon)
            Return NewRecurringChargeResult
        Else
            ' The edit failed, so nothing was created; the message and the return value both come
            ' from the edit response.
            strPrompt = "Recurring charge" & s & " NOT modified." & vbCrLf & pdr.ErrorMessage
            strPrompt &= vbCrLf & vbCrLf & "Recurring charge" & s & " NOT added because the inital recurring charge was not edited successfully."
            MessageBox.Show(strPrompt, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return pdr.ReturnCode
        End If
    End Function
    Private Sub CbUpdate_Click(sender As Object, e As EventArgs) Handles CbUpdate.Click
        Me.Cursor = Cursors.WaitCursor
        ' The return value is not used here; the outcome is shown only by the message boxes inside
        ' the call.
        ResetRecurringCharges()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub TsmiCopyAllRows_Click(sender As Object, e As EventArgs) Handles TsmiCopyAllRows.Click
        Dim DGVH As New DataGridViewHelper
        ' Same call as the selected-rows handler except the last argument.
        Dim s As String = DGVH.RowsToString(DgvRecurringCharges, True, False, False)
        Clipboard.SetText(s)
    End Sub

    Private Sub TsmiCopySelectedRows_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedRows.Click
        Dim DGVH As New DataGridViewHelper
        ' Differs from the all-rows copy only in the last argument, as the handler names indicate.
        Dim s As String = DGVH.RowsToString(DgvRecurringCharges, True, False, True)
        Clipboard.SetText(s)
    End Sub

    ''' <summary>
    ''' Builds a typed column for each model property and copies each item into one row; an empty
    ''' list gives a table with columns and no rows. Column names here are what the formatting and
    ''' the reset code look up.
    ''' </summary>
    Private Function CreateRecurringChargeDatatable(RecurringChargeList As List(Of PrivoNo.Tenants.TenantDisplayModelForRecurringCharges)) As DataTable
        'create the datatable object
        Dim dtb As New DataTable
        dtb.Columns.Add("RecurringChargeID", Type.GetType("System.Int32"))
        dtb.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        dtb.Columns.Add("ShortName", Type.GetType("System.String"))
        dtb.Columns.Add("UnitID", Type.GetType("System.Int32"))
        dtb.Columns.Add("UnitName", Type.GetType("System.String"))
        dtb.Columns.Add("TenantID", Type.GetType("System.Int32"))
        dtb.Columns.Add("TenantDisplayID", Type.GetType("System.Int32"))
        dtb.Columns.Add("FullName", Type.GetType("System.String"))
        dtb.Columns.Add("LastName", Type.GetType("System.String"))
        dtb.Columns.Add("FirstName", Type.GetType("System.String"))
        dtb.Columns.Add("ChargeTypeID", Type.GetType("System.Int32"))
        dtb.Columns.Add("ChargeTypeName", Type.GetType("System.String"))
        dtb.Columns.Add("UserDefinedFieldID", Type.GetType("System.Int32"))
        dtb.Columns.Add("UserDefinedValue", Type.GetType("System.String"))
        dtb.Columns.Add("TransactionDate", Type.GetType("System.DateTime"))
        dtb.Columns.Add("ChargeAmount", Type.GetType("System.Decimal"))
        dtb.Columns.Add("RecurringChargeAmount", Type.GetType("System.Decimal"))
        dtb.Columns.Add("FromDate", Type.GetType("System.DateTime"))
        dtb.Columns.Add("ToDate", Type.GetType("System.DateTime"))
        dtb.Columns.Add("Frequency", Type.GetType("System.Int32"))
        dtb.Columns.Add("Comment", Type.GetType("System.String"))

        ' Populate the datatable from the recurring charge list
        With dtb
            ' Values are copied as they are; each must convert to its column's type, or adding it
            ' to the row fails.
            Dim dr As DataRow
            For Each rc As PrivoNo.Tenants.TenantDisplayModelForRecurringCharges In RecurringChargeList
                dr = .NewRow
                dr("RecurringChargeID") = rc.RecurringChargeID
                dr("PropertyID") = rc.PropertyID
                dr("ShortName") = rc.ShortName
                dr("UnitID") = rc.UnitID
                dr("UnitName") = rc.UnitName
                dr("TenantID") = rc.TenantID
                dr("TenantDisplayID") = rc.TenantDisplayID
                dr("FullName") = rc.FullName
                dr("LastName") = rc.LastName
                dr("FirstName") = rc.FirstName
                dr("ChargeTypeID") = rc.ChargeTypeID
                dr("ChargeTypeName") = rc.ChargeTypeName
                dr("UserDefinedFieldID") = rc.UserDefinedFieldID
                dr("UserDefinedValue") = rc.UserDefinedValue
                dr("TransactionDate") = rc.TransactionDate
                dr("ChargeAmount") = rc.ChargeAmount
                dr("RecurringChargeAmount") = rc.RecurringChargeAmount
                dr("FromDate") = rc.FromDate
                dr("ToDate") = rc.ToDate
                dr("Frequency") = rc.Frequency
                dr("Comment") = rc.Comment
                .Rows.Add(dr)
            Next rc
        End With
        Return dtb
    End Function

    Private Sub CboUDFs_SelectedValueChanged(sender As Object, e As EventArgs) Handles CboUDFs.SelectedValueChanged
        ' disable text box if UDF field is not an autocompletion UDF
        If Not IsNumeric(CboUDFs.SelectedValue) Or CboUDFs.SelectedIndex = -1 Then Exit Sub
        ' Choosing -2 clears and disables the text box, since its value is not sent with that
        ' choice.
        If CboUDFs.SelectedValue = -2 Then
            TxUDFValue.Text = String.Empty
            TxUDFValue.Enabled = False
        Else
            TxUDFValue.Enabled = True
        End If
    End Sub

End Class
