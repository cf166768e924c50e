' Downloads history-note attachments for a list of tenants from the Rent Manager REST API into a
' local export folder, and can convert downloaded .RMD files to PDF through Word automation. The
' user loads a CSV of tenants, picks the column that holds account numbers, chooses history
' categories and a folder. CbExport_Click then validates the inputs, resolves the account numbers
' to tenants, builds one search filter and pages through matching history notes, saving each
' attachment. It then shows a results dialog with counts and per-attachment errors. Window size
' and export folder are kept in My.Settings, read on Load and written on FormClosing.
Imports System.IO
Imports Microsoft.Office.Interop.Word
Imports Newtonsoft.Json
Imports RenriBex

Public Class FExportAttachmentsFromTenants

    ''' <summary>
    ''' One attachment that could not be exported. TenantID holds the history note's ParentID so the
    ''' error can later be joined to the looked-up tenant list.
    ''' </summary>
    Private Class HistoryError
        Public Property TenantID As Integer
        Public Property HistoryDate As Date
        Public Property AttachmentName As String
        Public Property Reason As String
    End Class
    ''' <summary>
    ''' Row shape for the results grid, where the tenant's name and account number replace the
    ''' internal TenantID.
    ''' </summary>
    Private Class HistoryErrorDisplayModel
        Public Property AccountNumber As Integer
        Public Property Tenant As String
        Public Property HistoryDate As Date
        Public Property AttachmentName As String
        Public Property Reason As String
    End Class

    ''' <summary>
    ''' Loads the chosen CSV into the grid and fills CboAccountIDColumn with the grid's column
    ''' names, which CbExport_Click later uses to read account numbers from each row. A file held
    ''' open by another process is rejected before any parsing.
    ''' </summary>
    Private Sub CbSelectTenantFile_Click(sender As Object, e As EventArgs) Handles CbSelectTenantFile.Click

        Dim OpenFileDialog = New OpenFileDialog With {
                .Filter = "csv files (*.csv)|*.csv|All files (*.*)|*.*",
                .RestoreDirectory = True
            }

        If OpenFileDialog.ShowDialog() = DialogResult.OK Then

            Dim PFFileHelper = New FileHelper
            If PFFileHelper.IsFileInUse(OpenFileDialog.FileName) Then
                MessageBox.Show("File cannot be loaded because it is open in another process.  Please close the file and try again.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim DtTenants = PFFileHelper.GetDataTableFromCsvStream(OpenFileDialog.FileName, True)

            DgvTenants.DataSource = DtTenants
            TxTenantFile.Text = OpenFileDialog.FileName
            TxTenantCount.Text = DgvTenants.Rows.Count.ToString

            Dim UIHelper = New UIHelper
            UIHelper.PopulateComboBoxFromGridColumns(DgvTenants, CboAccountIDColumn)

        End If

    End Sub

    Private Sub FExportAttachmentsFromTenants_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor

        Dim UIHelper = New UIHelper
        UIHelper.PopulateHistoryCategoriesListBox(LbHistoryCategories, True)

        'Load Window Size
        Me.Width = Math.Max(My.Settings.FExportAttachmentsFromTenants_Width, Me.MinimumSize.Width)
        Me.Height = Math.Max(My.Settings.FExportAttachmentsFromTenants_Height, Me.MinimumSize.Height)
        TxExportFolder.Text = My.Settings.FExportAttachmentsFromTenants_ExportFolder

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Sizes below the minimum are not saved, so Load never sees them. The export folder is always
    ''' saved, even when empty.
    ''' </summary>
    Private Sub FExportAttachmentsFromTenants_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Save the size of the window

        If Me.Width >= Me.MinimumSize.Width Then
            My.Settings.FExportAttachmentsFromTenants_Width = Me.Width
        End If

        If Me.Height >= Me.MinimumSize.Height Then
            My.Settings.FExportAttachmentsFromTenants_Height = Me.Height
        End If

        My.Settings.FExportAttachmentsFromTenants_ExportFolder = TxExportFolder.Text

    End Sub

    Private Sub CbSelectExportFolder_Click(sender As Object, e As EventArgs) Handles CbSelectExportFolder.Click
        Dim FolderBrowserDialog = New FolderBrowserDialog
        If FolderBrowserDialog.ShowDialog = DialogResult.OK Then
            TxExportFolder.Text = FolderBrowserDialog.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when every check passes, otherwise the negative code of the first failing check
    ''' (-1 to -5). Checks -1 to -4 each show their own message. CbExport_Click only tests for
    ''' non-zero.
    ''' </summary>
    Private Function ValidateInputs() As Integer

        If TxTenantFile.Text.Length <= 0 Then
            MessageBox.Show("You must select an input file.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End If
        If TxExportFolder.Text.Length <= 0 Then
            MessageBox.Show("You must select an output folder.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -2
        End If
        If DgvTenants.RowCount <= 0 Then
            MessageBox.Show("You must have at least one tenant in your input file.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -3
        End If
        If LbHistoryCategories.SelectedItems.Count <= 0 Then
            MessageBox.Show("You must select at least one history category.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -4
        End If

        Dim UIHelper = New UIHelper
        If UIHelper.ValidateComboBoxValuesOnForm(Me) <> 0 Then
            Return -5
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Runs the whole export in the UI thread, so the form stays busy until the results dialog
    ''' opens. Each early exit after the wait cursor is set restores the default cursor first.
    ''' </summary>
    Private Sub CbExport_Click(sender As Object, e As EventArgs) Handles CbExport.Click

        If ValidateInputs() <> 0 Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        'Get a list of account ids specified
        Dim AccountIDs As New List(Of Integer)
        ' Cells in the chosen column that are not numeric, such as blanks or text, are skipped
        ' silently rather than failing the export.
        For Each Row As DataGridViewRow In DgvTenants.Rows
            If IsNumeric(Row.Cells(CboAccountIDColumn.Text).Value) Then
                AccountIDs.Add(Convert.ToInt32(Row.Cells(CboAccountIDColumn.Text).Value))
            End If
        Next

        If AccountIDs.Count <= 0 Then
            Me.Cursor = Cursors.Default
            MessageBox.Show("The list of tenants does not contain any numeric account numbers.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'Look up those tenant IDs from Rent Manager
        Dim Tenants = New Tenants().GetTenantsForTenantDisplayIDs(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, AccountIDs).ValueListOrEmpty

        If Tenants.Count <= 0 Then
            Me.Cursor = Cursors.Default
            MessageBox.Show("Did not get any valid Tenant IDs for the Account IDs given.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'Lookup all the history categories specified.
        Dim HistoryCategoryIDs As New List(Of Integer)
        ' Selected list items are DataRowViews. The "Any" entry (-3) is stored as -1, and the
        ' filter below checks for -1.
        For Each Row As DataRowView In LbHistoryCategories.SelectedItems
            Dim HistoryCategoryID As Integer = CInt(Row("HistoryCategoryID"))
            If HistoryCategoryID = -3 Then 'Any
                HistoryCategoryID = -1
            End If
            HistoryCategoryIDs.Add(HistoryCategoryID)
        Next

        Dim AttachmentDownloaded As Integer = 0
        Dim AttachmentDownloadError As Integer = 0
        Dim AttachmentRMDConvertedToPDF As Integer = 0
        Dim AttachmentNotAvailableError As Integer = 0
        Dim PFFileHelper = New FileHelper
        Dim HistoryErrors As New List(Of HistoryError)

        ' One Word instance serves every .RMD conversion in this run and is quit after the paging
        ' loop.
        Dim WordApplication As New Application

        'Get History Notes
        'Does not support 1,000 items at a time with Find
        Dim CurrentPage As Integer = 1
        Dim PageCount As Integer = 1
        Dim RMAPIHelper = New RentManagerAPIHelper
        Dim HistoryAPIResponse = New PFDataResponse
        Dim RMAPIResponse As RMAPIResponse
        Dim ResourceName As String = "/HistoryNotes/Search"
        ' TrimEnd drops the trailing comma, so entries can each be written with a trailing comma.
        Dim EmbedProperties As String = "HistoryAttachments.File,".TrimEnd(","c)
        Dim FieldProperties As String = "HistoryAttachments(HistoryAttachmentID,File.FileID,File.Extension,File.Name,File.DownloadURL,File.CreateDate,File.Path),HistoryCategoryID,HistoryID,ParentID,HistoryDate,".TrimEnd(","c)
        Dim FilterExpression As String = String.Empty

        ' With categories {5,7} this gives "HistoryCategoryID,in,(5,7);". With only Any it gives
        ' "HistoryCategory,hv,false;". With Any plus others, e.g. {-1,5}, the two terms are joined
        ' with "|" as "(HistoryCategoryID,in,(-1,5)|HistoryCategory,hv,false);".
        If Not HistoryCategoryIDs.Contains(-1) Then
            FilterExpression &= "HistoryCategoryID,in,(" & String.Join(",", HistoryCategoryIDs.Select(Function(x) x.ToString)) & ");"
        Else
            If HistoryCategoryIDs.Count = 1 Then
                FilterExpression &= "HistoryCategory,hv,false;"
            Else
                FilterExpression &= "(HistoryCategoryID,in,(" & String.Join(",", HistoryCategoryIDs.Select(Function(x) x.ToString)) & ")|HistoryCategory,hv,false);"
            End If
        End If

        ' Limits results to notes whose ParentID is one of the looked-up tenants, on Tenant
        ' entities, that have attachments. The final TrimEnd removes the trailing semicolon so the
        ' expression ends with "hv,true".
        FilterExpression &= "ParentID,in,(" & String.Join(",", Tenants.Select(Function(x) x.TenantID.ToString)) & ")"
        FilterExpression &= ";EntityType,eq,Tenant;HistoryAttachments,hv,true;"
        FilterExpression = FilterExpression.TrimEnd(";"c)

        ' Embeds, fields and filter stay fixed across pages. Only PageNumber changes per request,
        ' with up to 1000 notes per page.
        Dim GetOptionsModel = New RentManagerAPIHelper.GetOptionsModel With {.Embeds = EmbedProperties, .Fields = FieldProperties, .FilterExpression = FilterExpression, .PageSize = 1000}

        ' Each pass posts one page and lets ProcessRMAPIError fill HistoryAPIResponse. The loop
        ' continues only while the return code is 0 and the API reports a NextLink.
        Do

            GetOptionsModel.PageNumber = CurrentPage
            Dim PostBody As String = JsonConvert.SerializeObject(GetOptionsModel)

            RMAPIResponse = RMAPIHelper.PostRentManagerData(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, ResourceName, PostBody)
            HistoryAPIResponse.ProcessRMAPIError(RMAPIResponse, False)

            Dim JsonSerializerSettings = New JsonSerializerSettings
            JsonSerializerSettings.NullValueHandling = NullValueHandling.Ignore

            If HistoryAPIResponse.ReturnCode = 0 AndAlso Not String.IsNullOrEmpty(HistoryAPIResponse.ReturnDataAsJSON) Then

                ' The bar's maximum is the total number of history notes, and it advances once per
                ' note rather than per attachment, so it fills when every note has been handled.
                If CurrentPage = 1 Then 'Initialize the progress bar
                    PbAttachFilesToTenants.Minimum = 0
                    PbAttachFilesToTenants.Maximum = RMAPIResponse.Pagination.TotalRecords
                    PbAttachFilesToTenants.Value = 0
                End If

                Dim Histories As List(Of History) = JsonConvert.DeserializeObject(Of List(Of History))(HistoryAPIResponse.ReturnDataAsJSON)

                For Each History In Histories

                    For Each Attachment In History.HistoryAttachments

                        Dim AttachmentName As String
                        ' Falls back to the file's Path when the API gives no Name.
                        If Not String.IsNullOrEmpty(Attachment.File.Name) Then
                            AttachmentName = Attachment.File.Name
                        Else
                            AttachmentName = Attachment.File.Path
                        End If

                        If Not String.IsNullOrEmpty(Attachment.File.DownloadURL) Then

                            Dim FileExtension As String
                            ' Gives the extension a leading dot either way: "pdf" becomes ".pdf",
                            ' ".pdf" is kept as is.
                            If Strings.Left(Attachment.File.Extension, 1) <> "." Then
                                FileExtension = "." & Attachment.File.Extension
                            Else
                                FileExtension = Attachment.File.Extension
                            End If

                            Dim FilePathBase As String = Path.Combine(TxExportFolder.Text, AttachmentName & "-" & Attachment.File.CreateDate.ToString("yyyy-MM-dd-HH-mm-ss"))

                            ' Never overwrites an existing file. If "X.pdf" exists it tries
                            ' "X(1).pdf", then "X(2).pdf", and so on until the name is free.
                            Dim SeqNumber As Integer = 0
                            Dim FilePath As String = FilePathBase & FileExtension

                            Do While IO.File.Exists(FilePath)
                                SeqNumber += 1
                                FilePath = FilePathBase & "(" & SeqNumber & ")" & FileExtension
                            Loop

                            ' The name comes from the API, so segments such as ".." or a rooted
                            ' path could make Path.Combine point outside the export folder. Such
                            ' attachments are logged as download errors, and Continue For moves on
                            ' to the next attachment.
                            If Not IsPathInsideFolder(TxExportFolder.Text, FilePath) Then
                                AttachmentDownloadError += 1
                                HistoryErrors.Add(New HistoryError With {.TenantID = History.ParentID, .HistoryDate = History.HistoryDate, .AttachmentName = AttachmentName, .Reason = "Attachment name does not resolve to a file in the export folder"})
                                Continue For
                            End If

                            ' ReturnCode 0 means the file was written to FilePath. Any other code
                            ' is recorded together with its message.
                            Dim FileCreated = PFFileHelper.CreateLocalFileFromURL(Attachment.File.DownloadURL, FilePath)

                            If FileCreated.ReturnCode = 0 Then
                                'Successfully downloaded the file

                                AttachmentDownloaded += 1

                                ' ToUpper lets ".rmd" match too. The PDF name replaces the last
                                ' three characters, so "a(1).rmd" is saved as "a(1).pdf" beside
                                ' it.
                                If FileExtension.ToUpper = ".RMD" AndAlso ChkConvertRMDToPDF.Checked Then
                                    'Convert to PDF

                                    Dim RMDDoc As Document = WordApplication.Documents.Open(FilePath, False, False)

                                    RMDDoc.SaveAs2(FilePath.Substring(0, FilePath.Length - 3) & "pdf", WdSaveFormat.wdFormatPDF)
                                    RMDDoc.Close()
                                    AttachmentRMDConvertedToPDF += 1

                                    ' The .RMD file is deleted only after SaveAs2 and Close have
                                    ' returned. ChkDeleteRMD can only be checked while conversion
                                    ' is on.
                                    If ChkDeleteRMD.Checked Then
                                        'Delete RMD Files
                                        IO.File.Delete(FilePath)
                                    End If
                                End If

                            Else

                                AttachmentDownloadError += 1
                                HistoryErrors.Add(New HistoryError With {.TenantID = History.ParentID, .HistoryDate = History.HistoryDate, .AttachmentName = AttachmentName, .Reason = "(" & FileCreated.ReturnCode.ToString & ") " & FileCreated.ErrorMessage})
                            End If

                        Else

                            ' Notes whose attachment has no DownloadURL are counted apart from
                            ' failed downloads.
                            AttachmentNotAvailableError += 1
                            HistoryErrors.Add(New HistoryError With {.TenantID = History.ParentID, .HistoryDate = History.HistoryDate, .AttachmentName = AttachmentName, .Reason = "File not available via the API"})
                        End If

                    Next
                    PbAttachFilesToTenants.Increment(1)
                Next

                ' The page number advances only after a page has been processed successfully.
                CurrentPage += 1

            End If

        Loop While HistoryAPIResponse.ReturnCode = 0 AndAlso RMAPIResponse.Pagination.NextLink IsNot Nothing

        Me.Cursor = Cursors.Default

        'Cleanup
        WordApplication.Quit()

        Dim FExportAttachmentsFromTenantsResults = New FExportAttachmentsFromTenantsResults
        ' "N0" adds digit grouping with no decimals, e.g. 1234 shows as "1,234" under an English
        ' culture.
        FExportAttachmentsFromTenantsResults.TxDownloaded.Text = AttachmentDownloaded.ToString("N0")
        FExportAttachmentsFromTenantsResults.TxConvertedToPDF.Text = AttachmentRMDConvertedToPDF.ToString("N0")
        FExportAttachmentsFromTenantsResults.TxErrors.Text = AttachmentDownloadError.ToString("N0")
        FExportAttachmentsFromTenantsResults.TxCouldNotDownload.Text = AttachmentNotAvailableError.ToString("N0")

        ' The inner join drops any error whose TenantID matches none of the looked-up tenants. The
        ' remaining rows are sorted by history date.
        FExportAttachmentsFromTenantsResults.DgvResults.DataSource = (From ht In HistoryErrors
                                                                      Join tn In Tenants On ht.TenantID Equals tn.TenantID
                                                                      Select New HistoryErrorDisplayModel With {
                                                                          .Tenant = tn.Name,
                                                                          .AccountNumber = tn.TenantDisplayID,
                                                                          .HistoryDate = ht.HistoryDate,
                                                                          .AttachmentName = ht.AttachmentName,
                                                                          .Reason = ht.Reason
                                                                      }).ToList.OrderBy(Function(x) x.HistoryDate).ToList

        FExportAttachmentsFromTenantsResults.ShowDialog(Me)

    End Sub

    ''' <summary>
    ''' Resolves both paths to full form and appends a separator to the base, so "C:\Export" does
    ''' not match "C:\Export2\a.pdf". The comparison ignores case, and any exception, such as from
    ''' invalid path characters, returns False, which the caller treats as outside the folder.
    ''' </summary>
    Private Shared Function IsPathInsideFolder(folder As String, filePath As String) As Boolean
        Try
            Dim BaseFull As String = Path.GetFullPath(folder)
            If Not BaseFull.EndsWith(Path.DirectorySeparatorChar) Then
                BaseFull &= Path.DirectorySeparatorChar
            End If
            Dim FullPath As String = Path.GetFullPath(filePath)
            Return FullPath.StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ties the delete option to conversion: it is disabled and cleared whenever conversion is off,
    ''' so unconverted .RMD files are never deleted.
    ''' </summary>
    Private Sub ChkConvertRMDToPDF_CheckedChanged(sender As Object, e As EventArgs) Handles ChkConvertRMDToPDF.CheckedChanged
        ChkDeleteRMD.Enabled = ChkConvertRMDToPDF.Checked
        If Not ChkConvertRMDToPDF.Checked Then ChkDeleteRMD.Checked = False
    End Sub

End Class
