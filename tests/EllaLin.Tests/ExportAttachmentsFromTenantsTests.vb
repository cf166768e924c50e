Imports System.IO
Imports EllaLin

Public Class ExportAttachmentsFromTenantsTests

    ''' <summary>Adds a stored file to the stand-in and gives back its FileID.</summary>
    Private Shared Function AddFile(rm As StandIn, name As String, extension As String, filePath As String, created As Date) As Integer
        Dim files = rm.Server.Data.Resource("Files")
        Dim row = files.NewRow()
        row("FileID") = files.NextId()
        row("Name") = name
        row("Extension") = extension
        row("Path") = filePath
        row("CreateDate") = created
        files.Add(row)
        rm.Server.Data.FileContents(files.IdOf(row)) = Text.Encoding.UTF8.GetBytes(name & filePath)
        Return files.IdOf(row)
    End Function

    ''' <summary>Adds a tenant's history note with the given files attached.</summary>
    Private Shared Sub AddNote(rm As StandIn, tenantId As Integer, categoryId As Integer, ParamArray fileIds As Integer())
        Dim notes = rm.Server.Data.Resource("HistoryNotes"), links = rm.Server.Data.Resource("HistoryAttachments")
        Dim note = notes.NewRow()
        note("HistoryID") = notes.NextId()
        note("ParentID") = tenantId
        note("HistoryCategoryID") = categoryId
        note("HistoryDate") = New Date(2026, 1, 2)
        notes.Add(note)
        For Each id In fileIds
            Dim link = links.NewRow()
            link("HistoryAttachmentID") = links.NextId()
            link("HistoryID") = note("HistoryID")
            link("FileID") = id
            links.Add(link)
        Next
    End Sub

    ''' <summary>
    ''' Opens the tool with a tenant CSV (1001-1003 and a non-numeric row), the export folder and the
    ''' chosen history categories, clicks Export and hands back the results window's counts and error rows.
    ''' </summary>
    Private Shared Function Export(rm As StandIn, ParamArray categories As String()) As String()
        rm.Server.Data.Derive()
        Dim main = rm.LogIn()
        Dim form = StandIn.OpenTool(Of FExportAttachmentsFromTenants)(main, main.TsbExportAttachments)
        Dim csv = Path.Combine(rm.Outbox, "tenants.csv")
        File.WriteAllText(csv, "Acct,Name" & vbCrLf & "1001,A" & vbCrLf & "1002,B" & vbCrLf & "1003,C" & vbCrLf & "abc,D" & vbCrLf)
        form.DgvTenants.DataSource = New RenriBex.FileHelper().GetDataTableFromCsvStream(csv, True)
        form.TxTenantFile.Text = csv
        Dim ui As New UIHelper
        ui.PopulateComboBoxFromGridColumns(form.DgvTenants, form.CboAccountIDColumn)
        form.CboAccountIDColumn.Text = "Acct"
        form.TxExportFolder.Text = Directory.CreateDirectory(Path.Combine(rm.Outbox, "files")).FullName
        form.LbHistoryCategories.ClearSelected()
        For i = 0 To form.LbHistoryCategories.Items.Count - 1
            If categories.Contains(form.LbHistoryCategories.GetItemText(form.LbHistoryCategories.Items(i))) Then form.LbHistoryCategories.SetSelected(i, True)
        Next
        Dim shown As New List(Of String)
        Using answered As New Dialogs(Sub(f)
                                          Dim r = CType(f, FExportAttachmentsFromTenantsResults)
                                          shown.Add($"{r.TxDownloaded.Text}/{r.TxConvertedToPDF.Text}/{r.TxErrors.Text}/{r.TxCouldNotDownload.Text}")
                                          For Each row As DataGridViewRow In r.DgvResults.Rows
                                              shown.Add($"{row.Cells("AccountNumber").Value} {row.Cells("Tenant").Value}: {row.Cells("AttachmentName").Value}: {row.Cells("Reason").Value}")
                                          Next
                                          f.DialogResult = DialogResult.OK
                                      End Sub)
            form.CbExport.PerformClick()
        End Using
        Return shown.ToArray()
    End Function

    Private Shared Function Exported(rm As StandIn) As String()
        Return Directory.GetFiles(Path.Combine(rm.Outbox, "files")).Select(AddressOf Path.GetFileName).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub ExportWritesEveryMatchingAttachmentOverSeveralPagesAndShowsTheCounts()
        Using rm As New StandIn
            For i = 1 To 1000
                AddNote(rm, 2, 2, AddFile(rm, $"Scan-{i}", ".pdf", "", New Date(2026, 1, 2, 3, 4, 5)))
            Next
            Dim shown = Export(rm, "(Unassigned)", "Lease Documents")

            Assert.Equal({"1,004/0/0/0"}, shown)
            Dim files = Exported(rm)
            Assert.Equal(1004, files.Length)
            Assert.Contains("Scan-1000-2026-01-02-03-04-05.pdf", files)
            Dim lease = rm.Rows("Files").First()
            Assert.Contains($"Lease-1001-{CDate(lease("CreateDate")):yyyy-MM-dd-HH-mm-ss}.pdf", files)
            Assert.Single(files, Function(f) f.StartsWith("Letter-1003-"))
            Assert.Single(files, Function(f) f.StartsWith("Addendum-1002-") AndAlso f.EndsWith(".rmd"))
            Assert.DoesNotContain(files, Function(f) f.StartsWith("LateNotice-") OrElse f.StartsWith("MoveOut-"))
            Assert.Equal(rm.Server.Data.FileContents(1), File.ReadAllBytes(Path.Combine(rm.Outbox, "files", files.Single(Function(f) f.StartsWith("Lease-1001-")))))
        End Using
    End Sub

    <Theory>
    <InlineData("(Unassigned)", "Letter-1003-")>
    <InlineData("Notices", "LateNotice-1001-")>
    Public Sub EachCategoryChoiceExportsOnlyItsNotes(category As String, only As String)
        Using rm As New StandIn
            Export(rm, category)
            Assert.StartsWith(only, Assert.Single(Exported(rm)))
        End Using
    End Sub

    <Fact>
    Public Sub FileNamesAreNameDateAndExtensionWithACounterForARepeatAndFailuresAreListed()
        Using rm As New StandIn
            Dim created = New Date(2026, 1, 2, 3, 4, 5)
            Dim notice = AddFile(rm, "Notice", "pdf", "Notice.pdf", created)
            AddNote(rm, 1, 1, notice, AddFile(rm, "", ".txt", "memo.txt", created))
            AddNote(rm, 1, 1, notice, AddFile(rm, "../Outside", ".pdf", "Outside.pdf", created))
            Dim gone = AddFile(rm, "Gone", ".pdf", "Gone.pdf", created)
            rm.Server.Data.FileContents.Remove(gone)
            AddNote(rm, 2, 1, gone)
            Dim shown = Export(rm, "General")

            Assert.Equal({"Notice-2026-01-02-03-04-05(1).pdf", "Notice-2026-01-02-03-04-05.pdf", "memo.txt-2026-01-02-03-04-05.txt"}, Exported(rm))
            Assert.Equal({"3/0/2/0", "1001 Alice Johnson: ../Outside: Attachment name does not resolve to a file in the export folder"}, shown.Take(2))
            Assert.StartsWith("1002 Brian Smith: Gone: (", shown(2))
            Assert.Contains("(404) Not Found", shown(2))
            Assert.False(File.Exists(Path.Combine(rm.Outbox, "Outside-2026-01-02-03-04-05.pdf")))
        End Using
    End Sub
End Class
