Imports System.IO
Imports EllaLin

Public Class AttachFilesToTenantsTests

    ''' <summary>Opens the tool with a tenant CSV (account numbers in "Acct") and the given files listed.</summary>
    Private Shared Function OpenWithFiles(rm As StandIn, ParamArray files As String()) As FAttachFilesToTenants
        Dim main = rm.LogIn()
        Dim form = StandIn.OpenTool(Of FAttachFilesToTenants)(main, main.TsbAttachFilesToTenants)
        Dim folder = Directory.CreateDirectory(Path.Combine(rm.Outbox, "files")).FullName
        Dim csv = Path.Combine(folder, "tenants.csv")
        File.WriteAllText(csv, "Name,Acct" & vbCrLf & "Alice,1001" & vbCrLf & "Nobody,9999" & vbCrLf & "Brian,1002" & vbCrLf)
        form.DgvTenants.DataSource = New RenriBex.FileHelper().GetDataTableFromCsvStream(csv, True)
        form.TxTenantFile.Text = csv
        Dim ui As New UIHelper
        ui.PopulateComboBoxFromGridColumns(form.DgvTenants, form.CboAccountIDColumn)
        form.CboAccountIDColumn.Text = "Acct"
        For Each name In files
            Dim full = Path.Combine(folder, name)
            File.WriteAllText(full, "%PDF-1.4 " & name)
            form.DgvFiles.Rows.Add(full)
        Next
        form.CboHistoryCategories.SelectedValue = 2
        form.TxHistoryText.Text = "Scanned lease"
        Return form
    End Function

    Private Shared Function Results() As DataGridView
        Return Application.OpenForms.OfType(Of FProcessingResults)().Single().DgvProcessingResults
    End Function

    <Fact>
    Public Sub AttachingMakesANoteWithTheFileOnTheRowsTenantAndListsAnUnknownRowAsFailed()
        Using rm As New StandIn, answered As New Dialogs(Dialogs.Yes)
            Dim form = OpenWithFiles(rm, "lease_3.pdf", "lease_2.pdf")
            form.CbAttachFiles.PerformClick()

            Dim grid = Results()
            Assert.Equal(2, grid.Rows.Count)
            Assert.Equal("Success", grid.Rows(0).Cells("Result").Value)
            Assert.Contains("Brian Smith (Acct No 1002)", grid.Rows(0).Cells("Item").Value)
            Assert.Equal("Failure", grid.Rows(1).Cells("Result").Value)
            Assert.Equal("Could not get Tenant for Account Number 9999", grid.Rows(1).Cells("Message").Value)
            Assert.Equal({Color.LightGreen, Color.Empty, Color.Red, Color.White},
                         grid.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) {r.DefaultCellStyle.BackColor, r.DefaultCellStyle.ForeColor}))

            Dim note = rm.Rows("HistoryNotes").Last()
            Assert.Equal({2, 2, 8}, {CInt(note("ParentID")), CInt(note("HistoryCategoryID")), rm.Rows("HistoryNotes").Count})
            Assert.Equal("Scanned lease", CStr(note("Note")))
            Dim link = rm.Rows("HistoryAttachments").Last()
            Assert.Equal(CInt(note("HistoryID")), CInt(link("HistoryID")))
            Dim stored = rm.Rows("Files").Single(Function(f) CInt(f("FileID")) = CInt(link("FileID")))
            Assert.Equal("lease_3.pdf", CStr(stored("Path")))
            Assert.Equal("%PDF-1.4 lease_3.pdf", Text.Encoding.UTF8.GetString(rm.Server.Data.FileContents(CInt(link("FileID")))))
        End Using
    End Sub

    <Theory>
    <InlineData("", "_", "You must enter note text for the history note.")>
    <InlineData("Scanned lease", "__", "The filename separator must be one and only one character.")>
    Public Sub AnInputTheCodeRefusesShowsItsMessageAndAttachesNothing(text As String, separator As String, message As String)
        Using rm As New StandIn, answered As New Dialogs
            Dim form = OpenWithFiles(rm, "lease_1.pdf")
            form.TxHistoryText.Text = text
            form.TxFilenameSeparator.Text = separator
            form.CbAttachFiles.PerformClick()
            Assert.Contains(message, answered.Text)
            Assert.Equal(7, rm.Rows("HistoryNotes").Count)
        End Using
    End Sub

    <Theory>
    <InlineData("lease.pdf", "does not exist in the filename")>
    <InlineData("lease_x.pdf", "Could not derive a row number")>
    <InlineData("lease_0.pdf", "Row number 0 is not a valid row")>
    <InlineData("lease_4.pdf", "Row number 4 is not a valid row")>
    <InlineData("lease_1", "no valid extension")>
    Public Sub AFileNameThatNamesNoRowIsListedAsFailed(name As String, message As String)
        Using rm As New StandIn, answered As New Dialogs(Dialogs.Yes)
            OpenWithFiles(rm, name).CbAttachFiles.PerformClick()
            Assert.Equal("Failure", Results().Rows(0).Cells("Result").Value)
            Assert.Contains(message, Results().Rows(0).Cells("Message").Value)
            Assert.Equal(7, rm.Rows("HistoryNotes").Count)
        End Using
    End Sub
End Class
