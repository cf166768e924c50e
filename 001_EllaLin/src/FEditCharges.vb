''' <summary>
''' Lists the tenant charges of one charge type posted on one date, lets the user change their
''' amounts and comments in the grid, and saves the changed charges in one request.
''' </summary>
Public Class FEditCharges
    ''' <summary>
    ''' The table behind the grid as Refresh loaded it. Its original row versions hold the loaded
    ''' values that Save compares against. It starts empty, so Save before any Refresh finds no
    ''' changes.
    ''' </summary>
    Private ChargesTable As New DataTable

    Private Sub FEditCharges_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Dim uihTemp As New UIHelper
        uihTemp.PopulateChargeTypesDropDown(CboChargeTypes, True, False)
        DtpChargeDate.Value = Today
        Cursor = Cursors.Default
    End Sub

    Private Sub CbRefresh_Click(sender As Object, e As EventArgs) Handles CbRefresh.Click
        Cursor = Cursors.WaitCursor
        RefreshChargesGrid()
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns -1 when no charge type is chosen, leaving the grid as it was, or the number of
    ''' rows now shown.
    ''' </summary>
    Private Function RefreshChargesGrid() As Integer
        Dim uihTemp As New UIHelper
        If uihTemp.ValidateComboBoxValuesOnForm(Me) <> 0 Then Return -1

        Dim lstCharges As List(Of PrivoNo.Tenants.TenantDisplayModelForEditCharges) = New PrivoNo.Tenants().GetTenantsToEditCharges(PFSettings.RentManagerRestURL, PFSecurity.APIToken, CboChargeTypes.SelectedValue, DtpChargeDate.Value.Date)

        ChargesTable = New RenriBex.DataStructureHelper().ListToDataTable(lstCharges)
        ' A cleared amount is refused by the grid, so every row keeps an amount to send.
        ChargesTable.Columns("ChargeAmount").AllowDBNull = False
        ' The rows arrive as added rows. Accepting them makes the loaded values the original
        ' versions, so only the user's edits mark a row as modified.
        ChargesTable.AcceptChanges()

        DgvCharges.DataSource = ChargesTable
        LblCharges.Text = "Charges: " & lstCharges.Count.ToString

        ' Each new DataSource generates new columns, so every refresh formats the grid again.
        FormatChargesGrid()
        Return lstCharges.Count
    End Function

    ''' <summary>
    ''' Column names are the property names of TenantDisplayModelForEditCharges. Hidden columns
    ''' stay in each row, and Save reads the charge's keys from them.
    ''' </summary>
    Private Function FormatChargesGrid() As Integer
        With DgvCharges
            ' Only the amount and the comment can be edited.
            For Each dgvcTemp As DataGridViewColumn In .Columns
                dgvcTemp.ReadOnly = True
            Next

            .Columns("ChargeID").Visible = False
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
            .Columns("ChargeTypeID").Visible = False
            .Columns("ChargeTypeName").Visible = False
            .Columns("TransactionDate").Visible = False

            .Columns("ChargeAmount").HeaderText = "Amount"
            .Columns("ChargeAmount").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("ChargeAmount").DefaultCellStyle.Format = "N2"
            .Columns("ChargeAmount").ReadOnly = False

            .Columns("Comment").HeaderText = "Comment"
            .Columns("Comment").ReadOnly = False
        End With
        Return 0
    End Function

    Private Sub CbSave_Click(sender As Object, e As EventArgs) Handles CbSave.Click
        ' An amount the grid could not accept keeps its cell in edit, and nothing is sent.
        If Not DgvCharges.EndEdit() Then Return
        ' The row being edited is committed to the table before the rows are compared.
        BindingContext(ChargesTable).EndCurrentEdit()

        ' A row counts as changed only when its amount or comment differs from the loaded value,
        ' so a value typed over with the same value is not sent.
        Dim lstRows As List(Of DataRow) = ChargesTable.Rows.Cast(Of DataRow).Where(Function(drTemp) drTemp.RowState = DataRowState.Modified AndAlso
            (Not Object.Equals(drTemp("ChargeAmount", DataRowVersion.Original), drTemp("ChargeAmount")) OrElse
             Not Object.Equals(drTemp("Comment", DataRowVersion.Original), drTemp("Comment")))).ToList()

        If lstRows.Count = 0 Then
            MessageBox.Show($"You have not changed any charges.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim strRowState As String = If(lstRows.Count <> 1, "s", String.Empty)
        Dim strMessage As String = $"You are about to save changes to {lstRows.Count.ToString()} charge{strRowState}. Are you sure you want to do this?"
        If MessageBox.Show(strMessage, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Cursor = Cursors.WaitCursor
        ' ChargeID names the charge, and the "Amount,Comment" field list limits the save to those
        ' two fields. The rest of the charge is sent as it was loaded. A cleared comment is sent
        ' as an empty string.
        Dim lstCharges As List(Of RenriBex.Charge) = lstRows.Select(Function(drTemp) New RenriBex.Charge With {
            .ChargeID = drTemp("ChargeID"),
            .ChargeTypeID = drTemp("ChargeTypeID"),
            .AccountType = RenriBex.Charge.AccountTypeTenant,
            .AccountID = drTemp("TenantID"),
            .PropertyID = drTemp("PropertyID"),
            .UnitID = drTemp("UnitID"),
            .TransactionDate = drTemp("TransactionDate"),
            .Amount = Convert.ToDecimal(drTemp("ChargeAmount")),
            .Comment = Convert.ToString(drTemp("Comment"))
            }).ToList()

        ' All changed charges go out in one call. Only ReturnCode 0 counts as success; any other
        ' code shows the response's ErrorMessage and leaves the edits in the grid.
        Dim pfdTemp As RenriBex.PFDataResponse = New RenriBex.Charge().EditCharges(PFSettings.RentManagerRestURL, PFSecurity.APIToken, lstCharges, "Amount,Comment")
        Dim msoiconIcon As MessageBoxIcon

        If pfdTemp.ReturnCode = 0 Then
            strMessage = $"{lstCharges.Count.ToString()} charge{strRowState} saved!"
            msoiconIcon = MessageBoxIcon.Information
            RefreshChargesGrid()
        Else
            strMessage = $"Charge{strRowState} NOT saved.{vbCrLf}{pfdTemp.ErrorMessage}"
            msoiconIcon = MessageBoxIcon.Error
        End If

        Cursor = Cursors.Default
        MessageBox.Show(strMessage, Text, MessageBoxButtons.OK, msoiconIcon)
    End Sub

    ''' <summary>
    ''' Raised when an edited amount is not a number. The cell stays in edit until it is fixed or
    ''' the edit is cancelled with Esc.
    ''' </summary>
    Private Sub DgvCharges_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DgvCharges.DataError
        MessageBox.Show($"The charge amount must be numeric.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Private Sub TsmiCopyAllRows_Click(sender As Object, e As EventArgs) Handles TsmiCopyAllRows.Click
        Dim dtgtemp As New DataGridViewHelper
        Clipboard.SetText(dtgtemp.RowsToString(DgvCharges, True, False, False))
    End Sub
    Private Sub TsmiCopySelectedRows_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedRows.Click
        Dim dtgtemp As New DataGridViewHelper
        Clipboard.SetText(dtgtemp.RowsToString(DgvCharges, True, False, True))
    End Sub

    ''' <summary>
    ''' This runs after every rebind, so the columns produced by the new DataSource get Automatic
    ''' sorting.
    ''' </summary>
    Private Sub DgvCharges_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DgvCharges.DataBindingComplete
        Dim dgvhTemp As New DataGridViewHelper
        dgvhTemp.SetGridSortMode(DgvCharges, DataGridViewColumnSortMode.Automatic)
    End Sub
End Class
