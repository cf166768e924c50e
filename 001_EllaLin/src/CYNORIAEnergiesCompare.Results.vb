' Presents and acts on the results of comparing WE data with RM user-defined values.
' CreateDataChangedDatatable turns the changed records into a table, and FormatDataChangedGrid
' later looks up those same column names on the grid, so the names must match in both places. The
' update, email and copy handlers also read cells from the selected rows by those names.
' ValidateCompareInputs reports a bad selection with a negative code, and each Format method sets
' its flag and returns its grid's row count. On closing, the form saves its combo choices, size
' and selected asset types to user settings.
Imports EllaLin.EllaLinGlobal
Imports Newtonsoft.Json
Imports RenriBex
Imports RenriBex.Emails
Imports RenriBex.UserDefinedFields
Partial Public Class CYNORIAEnergiesCompare
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds one row per model, in list order. An empty list still yields all fifteen columns with
    ''' no rows, so the grid formatters can always find every column they name.
    ''' </summary>
    Private Function CreateDataChangedDatatable(Data As List(Of DataChangedModel)) As DataTable
        Dim Result As New DataTable

        Result.Columns.Add("RMPropertyID", GetType(Integer))
        Result.Columns.Add("RMPropertyShortName", GetType(String))
        Result.Columns.Add("RMAssetID", GetType(Integer))
        Result.Columns.Add("RMUnitID", GetType(Integer))
        Result.Columns.Add("RMUnitName", GetType(String))
        Result.Columns.Add("RMTenantID", GetType(Integer))
        Result.Columns.Add("RMTenantName", GetType(String))
        Result.Columns.Add("LastMoveInDate", GetType(Date))
        Result.Columns.Add("LastMoveOutDate", GetType(Date))
        Result.Columns.Add("RMPremiseID", GetType(String))
        Result.Columns.Add("WECompareValue", GetType(String))
        Result.Columns.Add("RMCompareUDFID", GetType(Integer))
        Result.Columns.Add("RMCompareUDVID", GetType(Integer))
        Result.Columns.Add("RMCompareValue", GetType(String))
        Result.Columns.Add("UpdateStatus", GetType(String))

        For Each Item As DataChangedModel In Data
            Dim Row As DataRow = Result.NewRow
            Row("RMPropertyID") = Item.RMPropertyID
            Row("RMPropertyShortName") = Item.RMPropertyShortName
            Row("RMAssetID") = Item.RMAssetID
            Row("RMUnitID") = Item.RMUnitID
            Row("RMUnitName") = Item.RMUnitName
            Row("RMTenantID") = Item.RMTenantID
            Row("RMTenantName") = Item.RMTenantName
            Row("LastMoveInDate") = Item.LastMoveInDate
            ' A missing move-out date is stored as DBNull.Value, which the Date column accepts and
            ' the grid shows as an empty cell.
            Row("LastMoveOutDate") = If(Item.LastMoveOutDate IsNot Nothing, Item.LastMoveOutDate, DBNull.Value)
            Row("RMPremiseID") = Item.RMPremiseID
            Row("WECompareValue") = Item.WECompareValue
            Row("RMCompareUDFID") = Item.RMCompareUDFID
            Row("RMCompareUDVID") = Item.RMCompareUDVID
            Row("RMCompareValue") = Item.RMCompareValue
            Row("UpdateStatus") = Item.UpdateStatus
            Result.Rows.Add(Row)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Returns 0 when every combo box in GbLinkFields passes and at least one asset type row is
    ''' selected. It returns -1 at the first failing combo, naming that combo by its Tag, and -2
    ''' when no asset type is selected. Combos are checked first, so each call shows at most one
    ''' message. Controls in the group that are not combo boxes are ignored.
    ''' </summary>
    Private Function ValidateCompareInputs() As Integer
        For Each Control As Control In GbLinkFields.Controls
            If TypeOf Control Is ComboBox Then
                Dim Combo As ComboBox = Control

                ' A combo passes only when an item is selected and its SelectedValue is numeric,
                ' so every combo in the group must be bound to numeric values.
                If Not IsNumeric(Combo.SelectedValue) Or Combo.SelectedIndex = -1 Then
                    MessageBox.Show($"You must select a valid value for the {Combo.Tag} drop-down.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return -1
                End If
            End If
        Next

        If DgvAssetTypes.SelectedRows.Count <= 0 Then
            MessageBox.Show($"You must select at least one Asset Type.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -2
        End If

        Return 0
    End Function

    ''' <summary>
    ''' ID columns are hidden rather than removed because UpdateCompareUDVs still reads RMUnitID,
    ''' RMAssetID, RMCompareUDFID and RMCompareUDVID from the selected rows. If a column name is
    ''' missing from the bound table, Columns(name) returns Nothing and the property set throws.
    ''' </summary>
    Private Function FormatDataChangedGrid() As Integer
        With DgvDataChanged
            .Columns("RMPropertyID").Visible = False
            .Columns("RMUnitID").Visible = False
            .Columns("RMTenantID").Visible = False
            .Columns("RMAssetID").Visible = False
            .Columns("RMPropertyShortName").HeaderText = "Property"
            .Columns("RMUnitName").HeaderText = "Unit"
            .Columns("RMTenantName").HeaderText = "Tenant"
            .Columns("LastMoveInDate").HeaderText = "Move In"
            .Columns("LastMoveOutDate").HeaderText = "Move Out"
            .Columns("RMPremiseID").HeaderText = "Premise ID"
            .Columns("WECompareValue").HeaderText = "WE Data"
            .Columns("RMCompareUDFID").Visible = False
            .Columns("RMCompareUDVID").Visible = False
            .Columns("RMCompareValue").HeaderText = "RM Data"
            .Columns("UpdateStatus").HeaderText = "Update Status"
        End With
        DataChangedGridFormatted = True

        ' The row count is returned so the caller can report how many differences were found.
        Return DgvDataChanged.Rows.Count
    End Function

    ''' <summary>
    ''' Expects the RM-side column names. Only IDs are hidden and headers renamed; tenant and date
    ''' columns are not referenced here.
    ''' </summary>
    Private Function FormatMissingInWEGrid() As Integer
        With DgvMissingInWE
            .Columns("RMPropertyID").Visible = False
            .Columns("RMUnitID").Visible = False
            .Columns("RMAssetID").Visible = False
            .Columns("RMPropertyShortName").HeaderText = "Property"
            .Columns("RMUnitName").HeaderText = "Unit"
            .Columns("RMPremiseID").HeaderText = "Premise ID"
            .Columns("RMCompareUDFID").Visible = False
            .Columns("RMCompareUDVID").Visible = False
            .Columns("RMCompareValue").HeaderText = "RM Data"
        End With
        MissingInWEGridFormatted = True

        Return DgvMissingInWE.Rows.Count
    End Function

    ''' <summary>
    ''' This grid carries WE-prefixed columns, and nothing in it is hidden; only the headers are
    ''' relabelled.
    ''' </summary>
    Private Function FormatMissingInRMGrid() As Integer
        With DgvMissingInRM
            .Columns("WEPropertyShortName").HeaderText = "Property"
            .Columns("WEUnitName").HeaderText = "Unit"
            .Columns("WEPremiseID").HeaderText = "Premise ID"
            .Columns("WECompareValue").HeaderText = "WE Data"
        End With
        MissingInRMGridFormatted = True

        Return DgvMissingInRM.Rows.Count
    End Function

    ''' <summary>
    ''' Each combo's choice is saved only when it has a selection, so a cleared combo keeps the
    ''' previously saved value. WE column combos save their Text, while RM UDF combos save their
    ''' SelectedValue. The asset combos are saved under settings named with "Property".
    ''' </summary>
    Private Sub CYNORIAEnergies_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If CboWEEnergiesColumnProperty.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnProperty_SelectedText = CboWEEnergiesColumnProperty.Text
        If CboWEEnergiesColumnUnit.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnUnit_SelectedText = CboWEEnergiesColumnUnit.Text
        If CboWEEnergiesColumnPremiseID.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnPremiseID_SelectedText = CboWEEnergiesColumnPremiseID.Text
        If CboWEEnergiesColumnCompare.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnCompare_SelectedText = CboWEEnergiesColumnCompare.Text
        If CboWEEnergiesColumnAccountStatus.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnAccountStatus_SelectedText = CboWEEnergiesColumnAccountStatus.Text
        If CboRentManagerAssetUDFPremiseID.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboRentManagerPropertyUDFPremiseID_SelectedValue = CboRentManagerAssetUDFPremiseID.SelectedValue
        If CboRentManagerAssetUDFCompare.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboRentManagerPropertyUDFCompare_SelectedValue = CboRentManagerAssetUDFCompare.SelectedValue
        If CboRentManagerUnitUDFPremiseID.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboRentManagerUnitUDFPremiseID_SelectedValue = CboRentManagerUnitUDFPremiseID.SelectedValue
        If CboRentManagerUnitUDFCompare.SelectedIndex <> -1 Then My.Settings.CYNORIAEnergiesCompare_CboRentManagerUnitUDFCompare_SelectedValue = CboRentManagerUnitUDFCompare.SelectedValue
        My.Settings.CYNORIAEnergiesCompare_Width = Me.Width
        My.Settings.CYNORIAEnergiesCompare_Height = Me.Height
        ' Saves the selected AssetTypeID values as a comma-joined list, for example "3,7" when
        ' rows with IDs 3 and 7 are selected. The order follows the SelectedRows collection.
        My.Settings.CYNORIAEnergiesCompare_DgvAssetTypes_SelectedValues = String.Join(",", DgvAssetTypes.SelectedRows.Cast(Of DataGridViewRow).Select(Function(x) x.Cells("AssetTypeID").Value.ToString).ToArray)
    End Sub

    ''' <summary>
    ''' After every rebind, the selection is rebuilt from the bound Selected column: a row is
    ''' selected only when its value equals 1, and every other row is deselected.
    ''' </summary>
    Private Sub DgvAssetTypes_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DgvAssetTypes.DataBindingComplete
        For Each Row As DataGridViewRow In DgvAssetTypes.Rows
            Row.Selected = Row.Cells("Selected").Value = 1
        Next
    End Sub

    ''' <summary>
    ''' Writes the WE value over the RM user-defined value for each selected row. Rows are split on
    ''' RMUnitID: -1 marks an asset-level row, which is sent to Asset with RMAssetID as parent, and
    ''' any other value is sent to Units with RMUnitID as parent. Each group goes as one batch with
    ''' one response, so every row in a batch gets the same status. Returns -1 when nothing is
    ''' selected, and 0 on cancel or after the update.
    ''' </summary>
    Private Function UpdateCompareUDVs() As Integer
        Dim SelectedRowCount As Integer
        Dim AssetChanges As List(Of UserDefinedValue)
        Dim UnitChanges As List(Of UserDefinedValue)
        Dim AssetResponse As PFDataResponse
        Dim UnitResponse As PFDataResponse

        SelectedRowCount = DgvDataChanged.SelectedRows.Count
        If SelectedRowCount <= 0 Then
            MessageBox.Show("You must select at least one row to update.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return -1
        End If

        ' Pluralises the count, so 1 gives "1 UDF value" and 3 gives "3 UDF values". Answering No
        ' returns before any change is sent.
        If MessageBox.Show($"You are about to update {SelectedRowCount} UDF value{If(SelectedRowCount <> 1, "s", String.Empty)} in Rent Manager.  Are you sure you want to do this?", "Update Rent Manager UDF Values", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return 0
        End If

        Me.Cursor = Cursors.WaitCursor

        ' Each change carries the row's field ID and value ID together with the new WE value as
        ' the Value.
        AssetChanges = DgvDataChanged.SelectedRows.Cast(Of DataGridViewRow).
                Where(Function(x) x.Cells("RMUnitID").Value = -1).
                Select(Function(s) New UserDefinedValue With {
                    .UserDefinedFieldID = s.Cells("RMCompareUDFID").Value,
                    .UserDefinedValueID = s.Cells("RMCompareUDVID").Value,
                    .ParentID = s.Cells("RMAssetID").Value,
                    .Value = s.Cells("WECompareValue").Value
                    }).ToList

        ' Any RMUnitID other than -1 is treated as a unit row, with the unit itself as the parent.
        UnitChanges = DgvDataChanged.SelectedRows.Cast(Of DataGridViewRow).
        Where(Function(x) x.Cells("RMUnitID").Value <> -1).
        Select(Function(s) New UserDefinedValue With {
            .UserDefinedFieldID = s.Cells("RMCompareUDFID").Value,
            .UserDefinedValueID = s.Cells("RMCompareUDVID").Value,
            .ParentID = s.Cells("RMUnitID").Value,
            .Value = s.Cells("WECompareValue").Value
            }).ToList

        ' Both requests run one after the other on the UI thread. The wait cursor stays on until
        ' both have returned.
        AssetResponse = New Asset().SetUserDefinedValues(PFSettings.RentManagerRestURL, PFSecurity.APIToken, AssetChanges)
        UnitResponse = New Units().SetUserDefinedValues(PFSettings.RentManagerRestURL, PFSecurity.APIToken, UnitChanges)

        ' The status cell takes its text and colour from the response of the batch its row was in.
        ' For example, if the asset batch fails and the unit batch succeeds, all asset rows turn
        ' red showing the error and all unit rows turn green.
        For Each Row As DataGridViewRow In DgvDataChanged.SelectedRows
            Dim Cell As DataGridViewCell

            Cell = Row.Cells("UpdateStatus")
            Cell.Style.ForeColor = Color.White
            If Row.Cells("RMUnitID").Value = -1 Then
                If AssetResponse.ReturnCode = 0 Then
                    Cell.Value = SuccessfulUpdateMessage
                    Cell.Style.BackColor = Color.Green
                    Cell.Style.SelectionBackColor = Color.DarkGreen
                Else
                    Cell.Value = AssetResponse.ErrorMessage
                    Cell.Style.BackColor = Color.Red
                    Cell.Style.SelectionBackColor = Color.DarkRed
                End If
            Else
                If UnitResponse.ReturnCode = 0 Then
                    Cell.Value = SuccessfulUpdateMessage
                    Cell.Style.BackColor = Color.Green
                    Cell.Style.SelectionBackColor = Color.DarkGreen
                Else
                    Cell.Value = UnitResponse.ErrorMessage
                    Cell.Style.BackColor = Color.Red
                    Cell.Style.SelectionBackColor = Color.DarkRed
                End If
            End If
        Next

        ' The menu item is disabled after any attempt, whether it succeeded or failed, so the same
        ' selection cannot be sent twice from here.
        TsmiUpdateSelectedUDVsInRentManager.Enabled = False

        Me.Cursor = Cursors.Default

        Return 0
    End Function

    ''' <summary>
    ''' Emails the selected changed rows as an HTML table, after asking for addresses in an
    ''' FEnterText dialog and getting confirmation. Sending goes through the same REST URL and API
    ''' token used for updates. Returns the number of rows sent on success, and 0 for no selection,
    ''' no address, cancel or a failed send. The dialog is disposed on every path once it has been
    ''' shown.
    ''' </summary>
    Private Function EmailChangedData() As Integer
        Dim SelectedRowCount As Integer

        SelectedRowCount = DgvDataChanged.SelectedRows.Count
        If SelectedRowCount <= 0 Then
            MessageBox.Show($"You did select any rows.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End If

        Dim EnterTextForm As FEnterText = New FEnterText With {
            .Text = "Enter Email Address(es)"
        }

        EnterTextForm.ShowDialog()

        ' Only empty input is rejected; otherwise the text is passed to ToAddresses exactly as
        ' typed.
        If EnterTextForm.TxText.Text.Length <= 0 Then
            MessageBox.Show($"You did not enter an email address.", "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            EnterTextForm.Dispose()
            Return 0
        End If

        ' The confirmation repeats the WE column and both RM UDF names so the user can check which
        ' comparison the email describes.
        If MessageBox.Show($"You are about to send an email to '{EnterTextForm.TxText.Text}' detailing the differences in the WE Energies column {CboWEEnergiesColumnCompare.Text} compared to the Rent Manager User Defined Fields of '{CboRentManagerAssetUDFCompare.Text}' (for Assets) and '{CboRentManagerUnitUDFCompare.Text}' (for Units).  Are you sure you want to do this?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            EnterTextForm.Dispose()
            Return 0
        End If

        Me.Cursor = Cursors.WaitCursor

        ' Construct email body with formatted data
        Dim EmailBody As String = $"
            The following data has changed between the WE Energies data '{CboWEEnergiesColumnCompare.Text}' compared to the Rent Manager User Defined Field of '{CboRentManagerAssetUDFCompare.Text}' (for Assets) and '{CboRentManagerUnitUDFCompare.Text}' (for Units):<br><br>
            <table border='1' cellpadding='5' cellspacing='1'>
            <tr style='background-color: #D3D3D3;'>
                <th>Property</th>
                <th>Unit</th>
                <th>Premise ID</th>
                <th>WE Energies Data</th>
                <th>Rent Manager Data</th>
            </tr>
            "

        ' Adds one table row per selected grid row, in the order of the SelectedRows collection.
        For Each Row As DataGridViewRow In DgvDataChanged.SelectedRows
            EmailBody &= $"
                <tr>
                    <td>{Row.Cells("RMPropertyShortName").Value}</td>
                    <td>{Row.Cells("RMUnitName").Value}</td>
                    <td>{Row.Cells("RMPremiseID").Value}</td>
                    <td>{Row.Cells("WECompareValue").Value}</td>
                    <td>{Row.Cells("RMCompareValue").Value}</td>
                "
        Next

        ' The footer count uses N0, so 1234 appears as "1,234" under a culture that groups digits
        ' with commas.
        EmailBody &= $"
            </table>
            <br>
            Total Number of Changes: {SelectedRowCount.ToString("N0")}
            "

        ' Send the email with the generated body
        Dim Response As PFDataResponse = New Emails() With {
            .FromAddress = "info@samplerentals.example",
            .FromName = "Sample Rentals",
            .IsHTML = True,
            .Subject = $"WE Energies Changed Data {CboWEEnergiesColumnCompare.Text} for {Date.Today.ToString("M/d/yyyy")}",
            .ToAddresses = EnterTextForm.TxText.Text,
            .BodyText = EmailBody
        }.SendEmail(PFSettings.RentManagerRestURL, PFSecurity.APIToken)
        ' The dialog is disposed only after SendEmail returns, because ToAddresses reads its text
        ' box.
        EnterTextForm.Dispose()

        Me.Cursor = Cursors.Default

        ' Display result
        If Response.ReturnCode = 0 Then
            ' Success
            MessageBox.Show($"Email successfully sent", "Email Sent", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Error
            MessageBox.Show($"Email unsuccessful:{vbNewLine}{Response.ErrorMessage}", "Error Sending Email", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' A failed send returns 0, the same value as a cancel.
            Return 0
        End If

        Return SelectedRowCount
    End Function

    ''' <summary>
    ''' The return code is ignored; UpdateCompareUDVs shows its own messages.
    ''' </summary>
    Private Sub TsmiUpdateSelectedUDVsInRentManager_Click(sender As Object, e As EventArgs) Handles TsmiUpdateSelectedUDVsInRentManager.Click
        UpdateCompareUDVs()
    End Sub

    ''' <summary>
    ''' The return code is ignored; EmailChangedData reports its outcome in message boxes.
    ''' </summary>
    Private Sub TsmiEmailSelectedChanges_Click(sender As Object, e As EventArgs) Handles TsmiEmailSelectedChanges.Click
        EmailChangedData()
    End Sub

    ''' <summary>
    ''' All three copy handlers pass the same flags to RowsToString, so copies from each grid share
    ''' one format.
    ''' </summary>
    Private Sub TsmiCopySelectedRowsToClipboardDataChanged_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedRowsToClipboardDataChanged.Click
        Dim DataGridViewHelper As New DataGridViewHelper

        Clipboard.SetText(DataGridViewHelper.RowsToString(DgvDataChanged, True, False, True))
    End Sub

    ''' <summary>
    ''' Copies from the grid of WE rows that have no RM match.
    ''' </summary>
    Private Sub TsmiCopySelectedRowsToClipboardMissingInRM_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedRowsToClipboardMissingInRM.Click
        Dim DataGridViewHelper As New DataGridViewHelper

        Clipboard.SetText(DataGridViewHelper.RowsToString(DgvMissingInRM, True, False, True))
    End Sub

    ''' <summary>
    ''' Copies from the grid of RM rows that have no WE match.
    ''' </summary>
    Private Sub TsmiCopySelectedRowsToClipboardMissingInWE_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedRowsToClipboardMissingInWE.Click
        Dim DataGridViewHelper As New DataGridViewHelper

        Clipboard.SetText(DataGridViewHelper.RowsToString(DgvMissingInWE, True, False, True))
    End Sub

End Class
