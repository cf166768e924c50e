' Loads a CSV list of tenants into a grid, lets the user pick which column holds the account
' number, queues files, and then attaches each file to a new history note on the matching tenant
' through REST helper calls. Each file name must end, just before its extension, with the
' separator character followed by a 1-based row number into the tenant grid. That row's account
' number is used to look up the tenant. The attach loop writes one outcome row per file into a
' results form and shows it at the end. Note text, category, separator and window size are
' restored from My.Settings on load and saved on closing.
Imports System.IO
Imports Newtonsoft.Json
Imports RenriBex
Imports EllaLin.EllaLinGlobal

Public Class FAttachFilesToTenants
    ''' <summary>
    ''' Refuses a CSV that another process holds open. Otherwise it binds the CSV's table to
    ''' DgvTenants and passes the grid and CboAccountIDColumn to PopulateComboBoxFromGridColumns.
    ''' The text later picked in that combo is used as the column key when CbAttachFiles_Click reads
    ''' each tenant's account number.
    ''' </summary>
    Private Sub CbSelectTenantFile_Click(sender As Object, e As EventArgs) Handles CbSelectTenantFile.Click
        Dim oOpenFileDialog As New OpenFileDialog With {
            .Filter = "csv files (*.csv)|*.csv|All files (*.*)|*.*",
            .RestoreDirectory = True
        }
        If oOpenFileDialog.ShowDialog() = DialogResult.OK Then
            Dim oFileHelper As New FileHelper
            If oFileHelper.IsFileInUse(oOpenFileDialog.FileName) Then
                MessageBox.Show("File cannot be loaded because it is open in another process.  Please close the file and try again.",
                                Me.Text,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning
                )
            Else
                Dim oFileDataTable As DataTable = oFileHelper.GetDataTableFromCsvStream(oOpenFileDialog.FileName, True)

                DgvTenants.DataSource = oFileDataTable
                TxTenantFile.Text = oOpenFileDialog.FileName
                ' The valid range for row numbers embedded in attachment file names is 1 to this
                ' count.
                TxTenantCount.Text = DgvTenants.Rows.Count.ToString
                Dim oUIHelper As New UIHelper()
                oUIHelper.PopulateComboBoxFromGridColumns(DgvTenants, CboAccountIDColumn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends to the existing list rather than replacing it, so the same path can be added twice.
    ''' The count is refreshed even when the dialog is cancelled.
    ''' </summary>
    Private Sub CbAddFiles_Click(sender As Object, e As EventArgs) Handles CbAddFiles.Click
        Dim oOpenFileDialog As New OpenFileDialog With {
            .Filter = "pdf files (*.pdf)|*.pdf|All files (*.*)|*.*",
            .RestoreDirectory = True
        }
        oOpenFileDialog.Multiselect = True
        If oOpenFileDialog.ShowDialog() = DialogResult.OK Then
            For Each sFilename As String In oOpenFileDialog.FileNames
                ' Each row's first cell holds the full path, which the attach loop reads back
                ' through the "FileName" column.
                DgvFiles.Rows.Add(sFilename)
            Next
        End If
        TxFileCount.Text = DgvFiles.Rows.Count.ToString
    End Sub

    ''' <summary>
    ''' Validates inputs, resets the progress bar and asks for confirmation, then processes every
    ''' queued file independently. A failed check or API call records a result row and moves on to
    ''' the next file rather than stopping the run.
    ''' </summary>
    Private Sub CbAttachFiles_Click(sender As Object, e As EventArgs) Handles CbAttachFiles.Click
        If ValidateInputs() < 0 Then
            Exit Sub
        End If

        ' The bar's range equals the file count, and every file advances it once, whether
        ' processed or skipped, so the bar ends full.
        PbAttachFilesToTenants.Minimum = 0
        PbAttachFilesToTenants.Maximum = DgvFiles.Rows.Count
        PbAttachFilesToTenants.Value = 0

        Dim oHistoryHelper As New History
        Dim oTenantsHelper As New Tenants

        Dim sFilenameSeparator As String = TxFilenameSeparator.Text

        ' Confirmation comes after validation. The plural suffix gives "1 file" but "3 files", and
        ' declining exits before any file is touched.
        If MessageBox.Show($"You are about to attach {DgvFiles.Rows.Count} file{If(DgvFiles.Rows.Count > 1, "s", String.Empty)} to the history/notes of tenants. Are you sure you want to continue?",
                           Me.Text,
                           MessageBoxButtons.YesNo,
                           MessageBoxIcon.Question) <> vbYes Then
            Exit Sub
        End If

        ' Each file produces exactly one row here: a step description, a result constant and a
        ' detail message. Every skip path and both API outcomes add a single row.
        Dim oFProcessingResults As New FProcessingResults()

        Me.Cursor = Cursors.WaitCursor

        Dim sFilename As String
        Dim sFileExtension As String
        Dim iSeparatorPosition As Integer
        Dim sRowIndex As String
        Dim iRowIndex As Integer
        Dim iAccountNumber As Integer
        Dim iTenantID As Integer
        Dim sName As String
        Dim oAddHistoryResponse As PFDataResponse
        Dim oAttachedFileResponse As PFDataResponse
        Dim sProcessName As String
        For Each oFileRow As DataGridViewRow In DgvFiles.Rows
            ' Incremented before the checks so that skipped files still move the bar.
            PbAttachFilesToTenants.Increment(1)
            sFilename = oFileRow.Cells("FileName").Value.ToString
            If Not IO.File.Exists(sFilename) Then
                oFProcessingResults.DgvProcessingResults.Rows.Add("Check if file exists", PFSettings.Constants.APIResultFailure, $"File does not exist: {oFileRow.Cells("FileName").Value.ToString}")
                Continue For
            End If
            Dim oFileHelper As New FileHelper()
            If oFileHelper.IsFileInUse(sFilename) Then
                oFProcessingResults.DgvProcessingResults.Rows.Add("Check if file is in use", PFSettings.Constants.APIResultFailure, $"File is being used by another process: {oFileRow.Cells("FileName").Value.ToString}")
                Continue For
            End If

            sFileExtension = Path.GetExtension(sFilename)
            ' The extension is required because its length is used below to cut the row number out
            ' of the name.
            If IsNothing(sFileExtension) Or sFileExtension.Length <= 0 Then
                oFProcessingResults.DgvProcessingResults.Rows.Add("Get file extension", PFSettings.Constants.APIResultFailure, $"There is no valid extension for {oFileRow.Cells("FileName").Value.ToString}")
                Continue For
            End If

            ' Searches the whole path, so only the last occurrence counts. Separators earlier in
            ' folder names or the file name are ignored.
            iSeparatorPosition = sFilename.LastIndexOf(sFilenameSeparator)
            If iSeparatorPosition = -1 Then
                oFProcessingResults.DgvProcessingResults.Rows.Add("Find separator character in file name", PFSettings.Constants.APIResultFailure, $"The character {sFilenameSeparator} does not exist in the filename: {oFileRow.Cells("FileName").Value.ToString}")
                Continue For
            End If

            ' The text between the separator and the extension becomes the row number. For
            ' "C:\docs\lease_12.pdf" with "_", the length is 20, the extension length is 4 and the
            ' separator is at 13, so the substring starts at 14 with length 20-4-13-1=2, giving
            ' "12".
            sRowIndex = sFilename.Substring(iSeparatorPosition + 1, sFilename.Length - sFileExtension.Length - iSeparatorPosition - 1)
            If Not IsNumeric(sRowIndex) Then
                oFProcessingResults.DgvProcessingResults.Rows.Add("Get row number from file name", PFSettings.Constants.APIResultFailure, $"Could not derive a row number from the file name: {oFileRow.Cells("FileName").Value.ToString}")
                Continue For
            End If

            iRowIndex = Convert.ToInt32(sRowIndex)
            ' Row numbers are 1-based, so row N reads grid index N-1. With 10 tenants loaded, 0
            ' and 11 are rejected.
            If iRowIndex <= 0 Or iRowIndex > DgvTenants.Rows.Count Then
                oFProcessingResults.DgvProcessingResults.Rows.Add("Invalid row number in file name", PFSettings.Constants.APIResultFailure, $"Row number {iRowIndex.ToString} is not a valid row in the tenant list")
                Continue For
            End If

            ' The cell in the column named by CboAccountIDColumn must convert to an Integer, which
            ' is used as the tenant's display ID.
            iAccountNumber = CInt(DgvTenants.Rows(iRowIndex - 1).Cells(CboAccountIDColumn.Text).Value)

            Dim oTenantData As DataTable = oTenantsHelper.GetTenantForTenantDisplayID(PFSettings.RentManagerRestURL, PFSecurity.APIToken, iAccountNumber)

            ' Both zero matches and several matches are treated as failure, so a file is attached
            ' only when the account number identifies exactly one tenant.
            If oTenantData.Rows.Count <> 1 Then
                oFProcessingResults.DgvProcessingResults.Rows.Add("Get tenant for Account Number", PFSettings.Constants.APIResultFailure, $"Could not get Tenant for Account Number {iAccountNumber.ToString}")
                Continue For
            End If
            iTenantID = CInt(oTenantData(0)("TenantID"))
            sName = CStr(oTenantData(0)("Name"))

            ' Creates the note on the tenant, using the form's text and the selected category
            ' converted to Integer.
            oAddHistoryResponse = oTenantsHelper.AddTenantHistoryNote(PFSettings.RentManagerRestURL, PFSecurity.APIToken, iTenantID, TxHistoryText.Text, CInt(CboHistoryCategories.SelectedValue))

            If oAddHistoryResponse.ReturnCode = 0 Then
                ' A ReturnCode of 0 means success. The returned JSON is read as a list of History,
                ' and the first entry's HistoryID identifies the new note that the file is
                ' attached to.
                Dim iHistoryID As Integer = JsonConvert.DeserializeObject(Of List(Of History))(oAddHistoryResponse.ReturnDataAsJSON)(0).HistoryID

                ' If this attach fails, the note created above stays on the tenant without the
                ' file.
                oAttachedFileResponse = New History().AttachFileToHistory(PFSettings.RentManagerRestURL, PFSecurity.APIToken, iHistoryID, sFilename)
                sProcessName = $"Attach {sFilename} to {sName} (Acct No {iAccountNumber.ToString})"

                If oAttachedFileResponse.ReturnCode = 0 Then
                    oFProcessingResults.DgvProcessingResults.Rows.Add(sProcessName, PFSettings.Constants.APIResultSuccess, String.Empty)
                Else
                    oFProcessingResults.DgvProcessingResults.Rows.Add(sProcessName, PFSettings.Constants.APIResultFailure, oAttachedFileResponse.ErrorMessage)
                End If
            Else
                ' Note creation failed, so no attach is attempted for this file.
                oFProcessingResults.DgvProcessingResults.Rows.Add($"Create History/Note for Account Number = {iAccountNumber.ToString}", PFSettings.Constants.APIResultFailure, oAddHistoryResponse.ErrorMessage)
            End If

        Next

        Me.Cursor = Cursors.Default

        ' The results form opens only when at least one row was recorded.
        If oFProcessingResults.DgvProcessingResults.Rows.Count > 0 Then
            oFProcessingResults.Show()
        End If

    End Sub

    ''' <summary>
    ''' The saved category ID is applied after the drop-down is filled, so it can match one of the
    ''' loaded items.
    ''' </summary>
    Private Sub FAttachFilesToTenants_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim oUIHelper As New UIHelper()
        oUIHelper.PopulateHistoryCategoriesDropDown(CboHistoryCategories, False)
        CboHistoryCategories.SelectedValue = My.Settings.FAttachFilesToTenants_LastHistoryCategoryID
        TxHistoryText.Text = My.Settings.FAttachFilesToTenants_LastHistoryText

        ' The saved separator is restored only when it is exactly one character, the same rule
        ' ValidateInputs enforces.
        If My.Settings.FAttachFilesToTenants_FilenameSeparator.Length = 1 Then
            TxFilenameSeparator.Text = My.Settings.FAttachFilesToTenants_FilenameSeparator
        End If

        ' The saved size is raised to at least MinimumSize. For example, a saved width of 300 with
        ' a minimum of 600 opens at 600.
        Dim oSize As Size = Me.MinimumSize
        Me.Width = Math.Max(My.Settings.FAttachFilesToTenants_Width, oSize.Width)
        Me.Height = Math.Max(My.Settings.FAttachFilesToTenants_Height, oSize.Height)
    End Sub

    ''' <summary>
    ''' Returns 0 when every check passes. Otherwise it returns the negative code of the first
    ''' failing check, in order: tenants, files, note text, combo boxes, separator. The caller only
    ''' tests whether the result is below zero.
    ''' </summary>
    Private Function ValidateInputs() As Integer
        Const iRET_ERROR_NO_TENANTS = -1, iRET_ERROR_NO_FILES = -2, iRET_ERROR_NO_HISTORY = -3

        If DgvTenants.Rows.Count <= 0 Then
            MessageBox.Show("You must select in input file for the tenant list.",
                            Me.Text,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
            )
            Return iRET_ERROR_NO_TENANTS
        End If

        If DgvFiles.Rows.Count <= 0 Then
            MessageBox.Show("You must select at least one file to attach.",
                            Me.Text,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
            )
            Return iRET_ERROR_NO_FILES
        End If

        If TxHistoryText.Text.Length <= 0 Then
            MessageBox.Show("You must enter note text for the history note.",
                            Me.Text,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
            )
            Return iRET_ERROR_NO_HISTORY
        End If

        Dim iReturn As Integer
        Dim oUIHelper As New UIHelper()

        ' A nonzero result from the helper maps to -4, and this method shows no message of its own
        ' for it.
        iReturn = oUIHelper.ValidateComboBoxValuesOnForm(Me)
        If iReturn <> 0 Then
            Return -4
        End If

        ' Exactly one character is needed because the row number is read starting one position
        ' after the separator's index.
        If TxFilenameSeparator.Text.Length <> 1 Then
            MessageBox.Show("The filename separator must be one and only one character.",
                            Me.Text,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
            )
            Return -5
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Asks for confirmation even when no rows are selected, then removes the selected rows and
    ''' refreshes the count.
    ''' </summary>
    Private Sub CbRemoveFiles_Click(sender As Object, e As EventArgs) Handles CbRemoveFiles.Click
        Dim iSelectedRowCount As Integer = DgvFiles.SelectedRows.Count
        If MessageBox.Show($"You are about to remove {iSelectedRowCount.ToString} file{If(iSelectedRowCount = 1, String.Empty, "s")} from the list. Are you sure you want to continue?",
                            Me.Text,
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question) <> vbYes Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        For Each oFile As DataGridViewRow In DgvFiles.SelectedRows
            DgvFiles.Rows.Remove(oFile)
        Next
        TxFileCount.Text = DgvFiles.Rows.Count.ToString
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Mirrors the load step. The separator is saved only when it is one character, and each
    ''' dimension is saved only when it is not below MinimumSize, so the next load never restores an
    ''' invalid value.
    ''' </summary>
    Private Sub FAttachFilesToTenants_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.FAttachFilesToTenants_LastHistoryCategoryID = CInt(CboHistoryCategories.SelectedValue)
        My.Settings.FAttachFilesToTenants_LastHistoryText = TxHistoryText.Text
        If TxFilenameSeparator.Text.Length = 1 Then
            My.Settings.FAttachFilesToTenants_FilenameSeparator = TxFilenameSeparator.Text
        End If

        Dim oSize As Size = Me.MinimumSize
        If Me.Width >= oSize.Width Then
            My.Settings.FAttachFilesToTenants_Width = Me.Width
        End If
        If Me.Height >= oSize.Height Then
            My.Settings.FAttachFilesToTenants_Height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Builds a service issue with fixed IDs and one linked property, one prospect and one history
    ''' note, and sends it. It then builds a bill with one detail line and creates it.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim oServiceIssue As New ServiceManager() With {
           .CategoryID = 17,
           .PriorityID = 3,
           .StatusID = 2,
           .ServiceManagerIssueID = -1,
           .Title = "Request for Shares in Unapproved State",
           .Description = "Check for everything",
           .AssignedToUserID = 0,
           .ScheduledDate = Today,
           .PayeeAccountID = -1,
           .DueDate = DateAdd(DateInterval.Day, 1, Today),
           .ServiceManagerIssueLinkedProperties = New List(Of ServiceManager.ServiceManagerLinkedPropertyModel) From
                        {
                            New ServiceManager.ServiceManagerLinkedPropertyModel With {
                                .PropertyID = 54
                            }
                        },
          .ServiceManagerIssueLinkedProspects = New List(Of ServiceManager.ServiceManagerIssueLinkedProspectModel) From
                        {
                            New ServiceManager.ServiceManagerIssueLinkedProspectModel With {
                                .ProspectID = 1761
                            }
                        },
          .HistoryNotes = New List(Of History) From
                        {
                            New History() With {
                                .HistoryCategoryID = 13,
                                .HistoryID = -1,
                                .HistoryDate = Date.Now,
                                .Note = "This is what the prospect wrote",
                                .ParentID = -1
                            }
                        }
        }
        ' Only the bill's response is checked below; the result of this call is not read.
        oServiceIssue.CreateServiceIssue(PFSettings.RentManagerRestURL, PFSecurity.APIToken)
        Dim dtBills As New DataTable
        Dim oBill As New Bill With {
                .ID = -1,
                .AccountID = 206,
                .AccountType = "Vendor",
                .TransactionDate = CDate("2022-11-14"),
                .PostDate = Date.Today,
                .DueDate = CDate("2022-11-25"),
                .TermID = -1,
                .PayMethod = "Check",
                .Reference = "1234",
                .DefaultBankOption = "PropertyDefault",
                .Comment = "This is the bill heaader comment",
                .BillDetails = New List(Of BillDetail) From {
                    New BillDetail With {
                        .BillDetailID = -1,
                        .BillID = -1,
                        .UnitID = -1,
                        .GLAccountID = 403,
                        .PropertyID = 1,
                        .Comment = "This is the bill detail comment",
                        .Amount = 54.43D
                    }
                }
            }

        ' A nonzero ReturnCode from the bill creation is shown to the user with the response's
        ' error message.
        Dim oResponse As PFDataResponse = oBill.Create(PFSettings.RentManagerRestURL, PFSecurity.APIToken, True)
        If oResponse.ReturnCode <> 0 Then
            MessageBox.Show(oResponse.ErrorMessage, Me.Text)
        End If
    End Sub

    Private Sub CboAccountIDColumn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboAccountIDColumn.SelectedIndexChanged

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click

    End Sub

    Private Sub TxTenantFile_TextChanged(sender As Object, e As EventArgs) Handles TxTenantFile.TextChanged

    End Sub
End Class
