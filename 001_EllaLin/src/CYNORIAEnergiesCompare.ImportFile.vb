' Handles the import-file button. After the user picks a CSV file that no other process holds
' open, it loads the file into the form-level dtWEEnergies table and fills the CSV column-mapping
' combo boxes from that table's columns. The Rent Manager asset and unit UDF combos are bound to
' the form's dtAssetUDFs and dtUnitUDFs fields as they stand when the button is clicked. Last,
' each combo's earlier choice is restored from My.Settings.
Imports RenriBex

Partial Public Class CYNORIAEnergiesCompare
    Inherits System.Windows.Forms.Form

    Private Sub CbSelectImportFile_Click(sender As Object, e As EventArgs) Handles CbSelectImportFile.Click

        Dim dlgOpenFile As New OpenFileDialog()

        dlgOpenFile.Filter = "CSV Files (*.csv)|*.csv"
        ' After the dialog closes, this puts the process's current directory back, so browsing
        ' does not change where relative paths resolve.
        dlgOpenFile.RestoreDirectory = True

        If (dlgOpenFile.ShowDialog() = DialogResult.OK) Then

            Dim fileHelper As New FileHelper()

            ' The check runs before any read, so a locked file gets a warning and the form's data
            ' is left unchanged.
            If fileHelper.IsFileInUse(dlgOpenFile.FileName) = True Then

                MessageBox.Show("File cannot be loaded because it is open in another process.  Please close the file and try again.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Else

                Cursor = Cursors.WaitCursor

                TxImportFile.Text = dlgOpenFile.FileName
                ' The loaded table replaces the form-level field, so other code in this class
                ' works with the newly chosen file.
                dtWEEnergies = fileHelper.GetDataTableFromCsvStream(dlgOpenFile.FileName, True)

                Dim uiHelper As New UIHelper
                ' The column list's ColumnID and ColumnName columns must match the ValueMember and
                ' DisplayMember names set below.
                Dim dtWEEnergiesColumns As DataTable = uiHelper.CreateDataTableFromDatatableColumns(dtWEEnergies)

                CboWEEnergiesColumnProperty.DataSource = dtWEEnergiesColumns
                CboWEEnergiesColumnProperty.ValueMember = "ColumnID"
                CboWEEnergiesColumnProperty.DisplayMember = "ColumnName"
                ' Each clone takes the bound Property combo as its source, so that combo has to be
                ' bound first.
                uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnUnit)
                uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnPremiseID)
                uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnCompare)
                uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnAccountStatus)

                CboRentManagerAssetUDFPremiseID.DataSource = dtAssetUDFs
                CboRentManagerAssetUDFPremiseID.ValueMember = "UserDefinedFieldID"
                CboRentManagerAssetUDFPremiseID.DisplayMember = "Name"
                uiHelper.CloneComboBox(CboRentManagerAssetUDFPremiseID, CboRentManagerAssetUDFCompare)

                CboRentManagerUnitUDFPremiseID.DataSource = dtUnitUDFs
                CboRentManagerUnitUDFPremiseID.ValueMember = "UserDefinedFieldID"
                CboRentManagerUnitUDFPremiseID.DisplayMember = "Name"
                uiHelper.CloneComboBox(CboRentManagerUnitUDFPremiseID, CboRentManagerUnitUDFCompare)

                ' Restoring by display text matches on column name rather than position, so a
                ' saved choice still applies when a new file orders its columns differently.
                CboWEEnergiesColumnProperty.Text = My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnProperty_SelectedText
                CboWEEnergiesColumnUnit.Text = My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnUnit_SelectedText
                CboWEEnergiesColumnPremiseID.Text = My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnPremiseID_SelectedText
                CboWEEnergiesColumnCompare.Text = My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnCompare_SelectedText
                CboWEEnergiesColumnAccountStatus.Text = My.Settings.CYNORIAEnergiesCompare_CboWEEnergiesColumnAccountStatus_SelectedText

                ' UDF choices are restored by UserDefinedFieldID through SelectedValue, not by the
                ' displayed name.
                CboRentManagerAssetUDFPremiseID.SelectedValue = My.Settings.CYNORIAEnergiesCompare_CboRentManagerPropertyUDFPremiseID_SelectedValue
                CboRentManagerAssetUDFCompare.SelectedValue = My.Settings.CYNORIAEnergiesCompare_CboRentManagerPropertyUDFCompare_SelectedValue

                CboRentManagerUnitUDFPremiseID.SelectedValue = My.Settings.CYNORIAEnergiesCompare_CboRentManagerUnitUDFPremiseID_SelectedValue
                CboRentManagerUnitUDFCompare.SelectedValue = My.Settings.CYNORIAEnergiesCompare_CboRentManagerUnitUDFCompare_SelectedValue

                Cursor = Cursors.Default

            End If

        End If

    End Sub

End Class
