' Loads a bill CSV into a grid, lets the user map which file columns hold property, balance,
' account number, premise ID, unit and bill due date, and then posts one vendor check with a
' detail line per selected row, emailing an HTML table of the same rows. A file must be loaded
' first: that handler fills dtWEEnergies, binds the grid and builds the six mapping combos, which
' the two checkbox handlers and the check creation all read by column name. ValidateInputs gates
' check creation through its return code. Form load restores sizes, dropdowns and fields from user
' settings and form closing writes them back, so mappings and choices carry over between sessions.
Imports RenriBex

Public Class CYNORIAEnergiesPayment

    ''' <summary>
    ''' Written onto every created check; the reference constant below fills its Reference field,
    ''' and the two titles head the confirmation and validation message boxes.
    ''' </summary>
    Const CheckComment As String = "WE Energies ACH Payment"
    Const MessageBoxTitle As String = "WE Energies Payment"
    Const MessageBoxTitleValidation As String = "Validation Error"
    Const CheckReferenceNumber As String = "ACH"

    ''' <summary>
    ''' The full imported table, Nothing until a file is loaded; both checkbox handlers exit while
    ''' it is Nothing, and it stays the unfiltered source that the balance filter returns to.
    ''' </summary>
    Dim dtWEEnergies As DataTable


    Private Sub CbSelectImportFile_Click(sender As Object, e As EventArgs) Handles CbSelectImportFile.Click
        ' Checked before the dialog opens because the text is converted to an Int32 further down
        ' to compute the start date for the check query.
        If Not IsNumeric(TxPaymentLookbackDays.Text) Then
            MessageBox.Show("The Payment Lookback Days value must be numeric.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If


        Dim odlgImportFile As New OpenFileDialog() With {
            .Filter = "CSV Files (*.csv)|*.csv",
            .RestoreDirectory = True
        }

        If (odlgImportFile.ShowDialog() = DialogResult.OK) Then

            'Verify that the file is not open in another process
            Dim fh As New FileHelper
            ' A file locked by another process is rejected before reading, leaving the grid and
            ' current table unchanged.
            If fh.IsFileInUse(odlgImportFile.FileName) Then
                MessageBox.Show("File cannot be loaded because it is open in another process.  Please close the file and try again.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Me.Cursor = Cursors.WaitCursor

            ' Replaces any previously loaded table; the grid, combos and saved mappings below are
            ' all rebuilt from it.
            dtWEEnergies = fh.GetDataTableFromCsvStream(odlgImportFile.FileName, True)
            TxImportFile.Text = odlgImportFile.FileName

            Dim clsChecks As New RenriBex.Checks
            Dim cUrl As String = PFSettings.RentManagerRestURL
            Dim cAPIToken As String = PFSecurity.APIToken

            Dim args As New RenriBex.Checks.CheckFilterParameters
            ' The day count is negated so AddDays moves backwards: 30 days gives a FromDate 30
            ' days before today.
            args.FromDate = Date.Today.AddDays(Convert.ToInt32(TxPaymentLookbackDays.Text) * -1)
            ' Only checks written to the vendor selected in CboVendor are requested.
            args.AccountIDs = New List(Of Integer) From {CboVendor.SelectedValue}
            args.IncludeCheckDetailsProperty = True
            args.IncludeCheckDetailsUnit = True
            ' Details are requested with property and unit included because the grouping below
            ' reads d.Property and d.Unit.
            Dim checks = clsChecks.GetChecks(cUrl, cAPIToken, args).ValueListOrEmpty()

            ' Flattens every check's detail lines and sums Amount per property short name and unit
            ' name; a missing unit becomes an empty string so unit-less lines group together per
            ' property. Two details for one property and unit of 40 and 60 give one entry with
            ' TotalAmount 100.
            Dim glDistributions = (From c In checks
                                   From d In c.CheckDetails
                                   Select PropertyShortName = d.Property.ShortName,
                                       UnitName = If(d.Unit?.Name, String.Empty),
                                       Amount = d.Amount
                                    Group By
                               Key = New With {
                                   .PropertyShortName = PropertyShortName,
                                   .UnitName = UnitName
                               }
                               Into Group
                                   Select New With {
                                       .PropertyShortName = Key.PropertyShortName,
                                       .UnitName = Key.UnitName,
                                       .TotalAmount = Group.Sum(Function(x) x.Amount)
                                   }).ToList

            DgvWEEnergiesData.DataSource = dtWEEnergies

            'Populate the column choices with a datatable of the columns that the user can choose from in the file
            Dim uiHelper As New UIHelper

            'Create the datatable from the datatable columns
            Dim dtColumns As DataTable = uiHelper.CreateDataTableFromDatatableColumns(dtWEEnergies)
            ' Each choice pairs a ColumnID value with the column name shown; mapping combos are
            ' later read by Text, so the shown name must equal the grid column name.
            CboWEEnergiesColumnProperty.DataSource = dtColumns
            CboWEEnergiesColumnProperty.ValueMember = "ColumnID"
            CboWEEnergiesColumnProperty.DisplayMember = "ColumnName"

            'Clone the combos
            uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnBalance)
            ' All five other mapping combos are cloned from the property combo so the six offer
            ' the same column list.
            uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnAccountNumber)
            uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnPremiseID)
            uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnUnit)
            uiHelper.CloneComboBox(CboWEEnergiesColumnProperty, CboWEEnergiesColumnBillDueDate)

            'Set the values for each
            CboWEEnergiesColumnProperty.Text = My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnProperty_SelectedText
            CboWEEnergiesColumnBalance.Text = My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnBalance_SelectedText
            CboWEEnergiesColumnAccountNumber.Text = My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnAccountNumber_SelectedText
            CboWEEnergiesColumnPremiseID.Text = My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnPremiseID_SelectedText
            CboWEEnergiesColumnUnit.Text = My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnUnit_SelectedText
            CboWEEnergiesColumnBillDueDate.Text = My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnBillDueDate_SelectedText

            'Enable the control for the balance filter and hide all other columns checkbox.
            ChkOnlyShowAccountsWithBalance.Enabled = True
            ChkHideAllOtherColumns.Enabled = True

            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Dropdowns are populated before the saved SelectedValue is assigned, since a value can only
    ''' select an item that is already in the list.
    ''' </summary>
    Private Sub CYNORIAEnergiesPayment_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor

        Dim uiHelper As New UIHelper
        uiHelper.PopulateGLAccountsDropDown(CboExpenseAccount, True)
        uiHelper.PopulateBanksDropDown(CboBankAccount, True)
        uiHelper.PopulateVendorsDropDown(cboVendor, False, True)

        'Set the form size from saved settings
        Me.Width = Math.Max(MyBase.MinimumSize.Width, My.Settings.CYNORIAEnergiesPayment_Width)
        Me.Height = Math.Max(MyBase.MinimumSize.Height, My.Settings.CYNORIAEnergiesPayment_Height)

        'Set the other combo and textbox settings
        CboExpenseAccount.SelectedValue = My.Settings.CYNORIAEnergiesPayment_CboExpenseAccount_SelectedValue
        CboBankAccount.SelectedValue = My.Settings.CYNORIAEnergiesPayment_CboBankAccount_SelectedValue
        cboVendor.SelectedValue = My.Settings.CYNORIAEnergiesPayment_CboVendor_SelectedValue
        TxToEmail.Text = My.Settings.CYNORIAEnergiesPayment_TxToEmail_Text
        TxCCEmail.Text = My.Settings.CYNORIAEnergiesPayment_TxCCEmail_Text
        TxPaymentLookbackDays.Text = My.Settings.CYNORIAEnergiesPayment_TxPaymentLookbackDays_Text

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Mirrors the load handler: mapping combos are saved by Text (column name) and the account,
    ''' bank and vendor dropdowns by SelectedValue.
    ''' </summary>
    Private Sub CYNORIAEnergiesPayment_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        'Save the form size to the settings file at exit
        My.Settings.CYNORIAEnergiesPayment_Width = Me.Width
        My.Settings.CYNORIAEnergiesPayment_Height = Me.Height

        My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnProperty_SelectedText = CboWEEnergiesColumnProperty.Text
        My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnBalance_SelectedText = CboWEEnergiesColumnBalance.Text
        My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnAccountNumber_SelectedText = CboWEEnergiesColumnAccountNumber.Text
        My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnPremiseID_SelectedText = CboWEEnergiesColumnPremiseID.Text
        My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnUnit_SelectedText = CboWEEnergiesColumnUnit.Text
        My.Settings.CYNORIAEnergiesPayment_CboWEEnergiesColumnBillDueDate_SelectedText = CboWEEnergiesColumnBillDueDate.Text

        My.Settings.CYNORIAEnergiesPayment_CboExpenseAccount_SelectedValue = CboExpenseAccount.SelectedValue
        My.Settings.CYNORIAEnergiesPayment_CboBankAccount_SelectedValue = CboBankAccount.SelectedValue
        My.Settings.CYNORIAEnergiesPayment_CboVendor_SelectedValue = cboVendor.SelectedValue
        My.Settings.CYNORIAEnergiesPayment_TxToEmail_Text = TxToEmail.Text
        My.Settings.CYNORIAEnergiesPayment_TxCCEmail_Text = TxCCEmail.Text
        My.Settings.CYNORIAEnergiesPayment_TxPaymentLookbackDays_Text = TxPaymentLookbackDays.Text
    End Sub

    ''' <summary>
    ''' Validates, confirms the total, builds one check with one detail line per selected grid row,
    ''' posts it, and only on success emails the HTML allocation table.
    ''' </summary>
    Private Sub CbCreateCheck_Click(sender As Object, e As EventArgs) Handles CbCheck.Click
        ' ValidateInputs returns 0 when everything passes and a negative code after it has shown
        ' its own message, so nothing more is shown here on failure.
        If ValidateInputs() >= 0 Then
            ' Sums the Balance-mapped cell of each selected row: selected balances 55.10 and 20.00
            ' give 75.10, shown as $75.10.
            Dim decTotalPayment As Decimal = (From x As DataGridViewRow In DgvWEEnergiesData.SelectedRows Select Convert.ToDecimal(x.Cells(CboWEEnergiesColumnBalance.Text).Value)).Sum

            If MessageBox.Show($"You are about to create a check for a total of ${decTotalPayment:N2}.  Are you sure you want to do this?", MessageBoxTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = MsgBoxResult.Yes Then
                Me.Cursor = Cursors.WaitCursor

                'Get all of the properties with units
                Dim clsProperties As New Properties
                Dim args As New Properties.PropertyFilterParms With {
                    .IncludeUnits = True
                    }
                ' All properties with their units are fetched once, then matched row by row in the
                ' loop below.
                Dim allProperties As PFDataResponse(Of Properties) = clsProperties.GetProperties(PFSettings.RentManagerRestURL, PFSecurity.APIToken, args)

                'Create the new check object
                Dim clsCheck As New Checks With {
                    .ID = -1,
                    .Reference = CheckReferenceNumber,
                    .TransactionDate = DtpCheckDate.Value,
                    .Comment = CheckComment,
                    .Amount = -1,
                    .BankID = CboBankAccount.SelectedValue,
                    .AccountID = cboVendor.SelectedValue,
                    .AccountType = CheckAccountType.Vendor
                }

                ' The HTML body starts with the date, total and table header; one table row per
                ' selected grid row is appended in the loop.
                Dim strCCComments As String = $"
            On {DtpCheckDate.Value.ToString("M/d/yyyy")}, Caldezo Properties paid <strong>${decTotalPayment:N2}</strong> to WE Energies via ACH.  Please apply this payment to the accounts below.<br><br>
                <table border='1' cellpadding='5' cellspacing='1'>
                    <tr style='background-color: #D3D3D3;'>
                        <th>Account Number</th>
                        <th>Premise ID</th>
                        <th>Property</th>
                        <th>Unit</th>
                        <th>Amount</th>
                    </tr>
            "

                For Each selectedRow As DataGridViewRow In DgvWEEnergiesData.SelectedRows
                    ' Matches on the property short name held in the Property-mapped cell;
                    ' FirstOrDefault yields Nothing when no property matches.
                    Dim clsProperty As Properties = (From x As Properties In allProperties.ValueListOrEmpty Where x.ShortName = selectedRow.Cells(CboWEEnergiesColumnProperty.Text).Value).FirstOrDefault
                    ' These -1 values and the empty unit name stay in place when no property or
                    ' unit matches, so such a row is still posted and listed, with an empty unit
                    ' cell in the email.
                    Dim lngPropertyID As Integer = -1
                    Dim lngUnitID As Integer = -1
                    Dim strUnitName As String = String.Empty

                    If clsProperty IsNot Nothing Then
                        lngPropertyID = clsProperty.PropertyID

                        If clsProperty.Units IsNot Nothing AndAlso clsProperty.Units.Count > 0 Then
                            ' A unit is searched only inside the matched property, by the name
                            ' held in the Unit-mapped cell.
                            Dim clsUnit As Units = (From x As Units In clsProperty.Units Where x.Name = selectedRow.Cells(CboWEEnergiesColumnUnit.Text).Value).FirstOrDefault
                            If clsUnit IsNot Nothing Then
                                lngUnitID = clsUnit.UnitID
                                strUnitName = clsUnit.Name
                            End If
                        End If
                    End If

                    With clsCheck

                        'Create the check line item
                        Dim decAmount As Decimal = Convert.ToDecimal(selectedRow.Cells(CboWEEnergiesColumnBalance.Text).Value)
                        Dim strAcctNum As String = selectedRow.Cells(CboWEEnergiesColumnAccountNumber.Text).Value
                        Dim strPremiseID As String = selectedRow.Cells(CboWEEnergiesColumnPremiseID.Text).Value
                        ' Each selected row becomes one detail line charged to the chosen expense
                        ' GL account, with the account number and premise ID kept in its comment.
                        .CheckDetails.Add(New CheckDetails With {
                        .CheckID = -1,
                        .CheckDetailID = -1,
                        .PropertyID = lngPropertyID,
                        .UnitID = lngUnitID,
                        .Is1099 = False,
                        .GLAccountID = CboExpenseAccount.SelectedValue,
                        .Amount = decAmount,
                        .Comment = $"WE Acct #: {strAcctNum}; PremiseID: {strPremiseID}"
                        })

                        ' The email row repeats the same values; N2 formats 1234.5 as 1,234.50.
                        strCCComments = strCCComments & $"
                <tr>
                    <td>{strAcctNum}</td>
                    <td>{strPremiseID}</td>
                    <td>{selectedRow.Cells(CboWEEnergiesColumnProperty.Text).Value}</td>
                    <td>{strUnitName}</td>
                    <td align='right'>{decAmount:N2}</td>
                </tr>
            "
                    End With
                Next

                'Create a check in RM
                Dim clsResponseData As PFDataResponse = clsCheck.CreateChecks(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New List(Of Checks) From {clsCheck}, New Checks.CreateChecksParameters() With {
                    .IgnoreDuplicateCheckNumber = True,
                    .IgnoreOwnerOverdraftCheck = True,
                    .IgnorePropDefaultBankWarning = True
                    })

                ' Each branch below sets both the message and its icon before the single
                ' MessageBox call.
                Dim strResponse As String
                Dim msgicn As MessageBoxIcon

                ' A ReturnCode of 0 means the check was created; the email is only attempted after
                ' that, so a failed email still reports the check as created and running again
                ' would post a second check.
                If clsResponseData.ReturnCode = 0 Then

                    ' Send email to allocate payment
                    Dim clsEmail As New Emails() With {
                        .FromAddress = "info@caldezoproperties.example",
                        .FromName = "Caldezo Properties",
                        .IsHTML = True,
                        .Subject = $"WE Energies Accounts Paid By Caldezo Properties on {DtpCheckDate.Value.ToString("M/d/yyyy")}",
                        .ToAddresses = TxToEmail.Text,
                        .CC = TxCCEmail.Text,
                        .BodyText = strCCComments
                        }
                    ' The email is sent through the same service URL and API token as the check.
                    Dim objResponse As PFDataResponse = clsEmail.SendEmail(PFSettings.RentManagerRestURL, PFSecurity.APIToken)
                    If objResponse.ReturnCode = 0 Then
                        strResponse = $"Check created for a total of ${decTotalPayment:N2}.{vbCr}{vbCr}Emails sent to:{vbCr} - {TxToEmail.Text}{vbCr} - {TxCCEmail.Text}."
                        msgicn = MessageBoxIcon.Information
                    Else
                        strResponse = $"Check created for a total of ${decTotalPayment:N2} but the email failed to {TxToEmail.Text} and {TxCCEmail.Text}." & vbCr & vbCr & objResponse.ErrorMessage
                        msgicn = MessageBoxIcon.Error
                    End If
                Else
                    ' On failure no email is sent and the service error message is appended to the
                    ' text.
                    strResponse = "Could not create check." & vbCr & vbCr & clsResponseData.ErrorMessage
                    msgicn = MessageBoxIcon.Error
                End If

                MessageBox.Show(strResponse, MessageBoxTitle, MessageBoxButtons.OK, msgicn)
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when all checks pass; otherwise shows a message and returns the first failing
    ''' code: -1 empty grid, -2 no rows selected, -3 a combo without a valid selection, -4 an empty
    ''' text box, -5 a non-numeric balance in a selected row.
    ''' </summary>
    Private Function ValidateInputs() As Integer
        If DgvWEEnergiesData.RowCount <= 0 Then
            MessageBox.Show("You must load the grid with data by selecting a file to import.", MessageBoxTitleValidation, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End If

        If DgvWEEnergiesData.SelectedRows.Count <= 0 Then
            MessageBox.Show("You must select at least one row to make a payment.", MessageBoxTitleValidation, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -2
        End If

        'Verify that the necessary fields have values.
        For Each cLControl As Control In Me.Controls
            If TypeOf cLControl Is ComboBox Then
                Dim cbo As ComboBox = cLControl

                ' A combo passes only with a selected item whose SelectedValue is numeric; both
                ' sides of Or are always evaluated.
                If Not IsNumeric(cbo.SelectedValue) Or cbo.SelectedIndex = -1 Then
                    MessageBox.Show($"You must select a valid value for the {cbo.Tag} drop-down.", MessageBoxTitleValidation, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return -3
                End If
            End If
            If TypeOf cLControl Is TextBox Then
                Dim txt As TextBox = cLControl
                ' An empty box fails; text of only spaces has a length above zero and passes.
                If txt.Text.Length <= 0 Then
                    MessageBox.Show($"You enter a valid value for the {txt.Tag} field.", MessageBoxTitleValidation, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return -4
                End If
            End If
        Next

        'Verify that only selected rows have valid decimals for payment
        For Each selectedRow In DgvWEEnergiesData.SelectedRows
            ' The DBNull test runs first and OrElse skips IsNumeric for null cells; only selected
            ' rows are checked, so unselected rows may hold anything.
            If IsDBNull(selectedRow.cells(CboWEEnergiesColumnBalance.Text).value) OrElse Not IsNumeric(selectedRow.cells(CboWEEnergiesColumnBalance.Text).value) Then
                MessageBox.Show($"The value in the {CboWEEnergiesColumnBalance.Text} column for the {selectedRow.cells(CboWEEnergiesColumnProperty.Text).value} property is not numeric.  You must de-select that row.", MessageBoxTitleValidation, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return -5
            End If
        Next

        'Everything checks out, return a successful value.
        Return 0
    End Function

    Private Sub ChkOnlyShowAccountsWithBalance_CheckedChanged(sender As Object, e As EventArgs) Handles ChkOnlyShowAccountsWithBalance.CheckedChanged
        ' Does nothing until a file is loaded and a balance column is mapped, since the filter
        ' reads the balance by that column name.
        If dtWEEnergies Is Nothing OrElse (Not IsNumeric(CboWEEnergiesColumnBalance.SelectedValue) Or CboWEEnergiesColumnBalance.SelectedIndex = -1) Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        If ChkOnlyShowAccountsWithBalance.Checked Then
            ' Keeps only rows with a numeric balance above zero. Balances of 0, -12.40 and 55.10
            ' leave only the 55.10 row; with no such row the grid is left empty. Rebinding clears
            ' the current row selection.
            Dim rowsWithBalance = (From x In dtWEEnergies Where IsNumeric(x(CboWEEnergiesColumnBalance.Text)) AndAlso x(CboWEEnergiesColumnBalance.Text) > 0).ToList()
            ' CopyToDataTable throws on an empty sequence, so when no row qualifies a schema-only
            ' Clone is bound instead.
            DgvWEEnergiesData.DataSource = If(rowsWithBalance.Any(), rowsWithBalance.CopyToDataTable(), dtWEEnergies.Clone())
        Else
            ' Unchecking rebinds the full table, bringing back every imported row.
            DgvWEEnergiesData.DataSource = dtWEEnergies
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ChkHideAllOtherColumns_CheckedChanged(sender As Object, e As EventArgs) Handles ChkHideAllOtherColumns.CheckedChanged
        ' All six mappings must have a selection, because their names decide which columns stay
        ' visible.
        If dtWEEnergies Is Nothing OrElse (Not IsNumeric(CboWEEnergiesColumnBalance.SelectedValue) Or CboWEEnergiesColumnBalance.SelectedIndex = -1) Then Exit Sub
        If Not IsNumeric(CboWEEnergiesColumnAccountNumber.SelectedValue) Or CboWEEnergiesColumnAccountNumber.SelectedIndex = -1 Then Exit Sub
        If Not IsNumeric(CboWEEnergiesColumnPremiseID.SelectedValue) Or CboWEEnergiesColumnPremiseID.SelectedIndex = -1 Then Exit Sub
        If Not IsNumeric(CboWEEnergiesColumnProperty.SelectedValue) Or CboWEEnergiesColumnProperty.SelectedIndex = -1 Then Exit Sub
        If Not IsNumeric(CboWEEnergiesColumnUnit.SelectedValue) Or CboWEEnergiesColumnUnit.SelectedIndex = -1 Then Exit Sub
        If Not IsNumeric(CboWEEnergiesColumnBillDueDate.SelectedValue) Or CboWEEnergiesColumnBillDueDate.SelectedIndex = -1 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        'Set the name of the balance column
        Dim strBalance As String = CboWEEnergiesColumnBalance.Text
        Dim strAccountNumber As String = CboWEEnergiesColumnAccountNumber.Text
        Dim strPremiseID As String = CboWEEnergiesColumnPremiseID.Text
        Dim strProperty As String = CboWEEnergiesColumnProperty.Text
        Dim strUnit As String = CboWEEnergiesColumnUnit.Text
        Dim strBillDueDate As String = CboWEEnergiesColumnBillDueDate.Text

        ' The column list is copied first because a column may be inserted inside the loop, and
        ' the live collection cannot be changed while it is enumerated.
        For Each objColumn As DataGridViewColumn In DgvWEEnergiesData.Columns.Cast(Of DataGridViewColumn).ToList
            ' Only unmapped columns are toggled, so the six mapped columns and Paid always stay
            ' visible.
            If objColumn.Name <> strBalance And objColumn.Name <> strAccountNumber And objColumn.Name <> strPremiseID And objColumn.Name <> strProperty And objColumn.Name <> strUnit And objColumn.Name <> strBillDueDate And objColumn.Name <> "Paid" Then
                ' Visibility follows the checkbox, so unchecking shows the unmapped columns again.
                objColumn.Visible = Not ChkHideAllOtherColumns.Checked
            End If
            ' A Decimal column named Paid is inserted once, at the Balance column's index, pushing
            ' Balance one place to the right.
            If objColumn.Name = strBalance AndAlso Not DgvWEEnergiesData.Columns.Contains("Paid") Then
                Dim colPaid As New DataGridViewTextBoxColumn With {
                    .Name = "Paid",
                    .ValueType = GetType(Decimal)
                }
                DgvWEEnergiesData.Columns.Insert(objColumn.Index, colPaid)
            End If
        Next

        Me.Cursor = Cursors.Default
    End Sub
End Class
