Imports EllaLin
Imports Newtonsoft.Json.Linq

Public Class CheckDetailsTests

    <Fact>
    Public Sub RefreshListsTheVendorCheckLinesOfTheGLAccountAndCopiesThem()
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim f = StandIn.OpenTool(Of FCheckDetails)(main, main.TsbCheckDetails)
            Assert.Equal(rm.Rows("GLAccounts").OrderBy(Function(g) CInt(g("SortOrder"))).Select(Function(g) CStr(g("Reference")) & " - " & CStr(g("Name"))), Listed(f.CboGLAccount, "FullName"))
            Assert.Equal({"(All)"}.Concat(rm.Rows("Vendors").Select(Function(v) CStr(v("Name"))).OrderBy(Function(n) n)), Listed(f.CboVendor, "VendorName"))
            Assert.Equal({"(All)"}.Concat(rm.Rows("Properties").Select(Function(p) CStr(p("ShortName"))).OrderBy(Function(n) n)), Listed(f.CboProperty, "ShortName"))
            Assert.Equal(60, f.CboGLAccount.SelectedValue)

            f.DtpStartDate.Value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-1)
            f.CbRefresh.PerformClick()

            Dim rows = AssertShown(rm, f, 60, -1, -1)
            Assert.Equal(5, rows.Count)
            Dim keys = rows.Select(Function(r) $"{r.Cells("ShortName").Value}|{r.Cells("VendorName").Value}|{CDate(r.Cells("TransactionDate").Value):yyyyMMdd}").ToList()
            Assert.Equal(keys.OrderBy(Function(k) k, StringComparer.Ordinal), keys)
            Assert.Equal("5", f.TxRecords.Text)

            f.TsmiCopyAllRows.PerformClick()
            Dim lines = Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.None)
            Assert.Equal("Property" & vbTab & "Vendor" & vbTab & "Date" & vbTab & "Unit" & vbTab & "Check #" & vbTab & "Amount" & vbTab & "Comment", lines(0))
            Assert.Equal(6, lines.Length)
            f.DgvCheckDetails.ClearSelection()
            rows(2).Selected = True
            f.TsmiCopySelectedRows.PerformClick()
            Assert.Equal({lines(0), lines(3)}, Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.None))
        End Using
    End Sub

    ''' <summary>From the first of this month (0) or of an earlier month, narrowed by property and vendor when chosen.</summary>
    <Theory>
    <InlineData(60, 0, -1, -1, 2)>
    <InlineData(61, 2, 1, -1, 2)>
    <InlineData(60, 1, -1, 1, 2)>
    <InlineData(60, 1, 1, 2, 2)>
    Public Sub RefreshNarrowsByDatesPropertyAndVendor(gl As Integer, monthsBack As Integer, propertyID As Integer, vendorID As Integer, count As Integer)
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim f = StandIn.OpenTool(Of FCheckDetails)(main, main.TsbCheckDetails)
            f.CboGLAccount.SelectedValue = gl
            f.CboProperty.SelectedValue = propertyID
            f.CboVendor.SelectedValue = vendorID
            f.DtpStartDate.Value = Date.Today.AddDays(1 - Date.Today.Day).AddMonths(-monthsBack)
            f.CbRefresh.PerformClick()
            Assert.Equal(count, AssertShown(rm, f, gl, propertyID, vendorID).Count)
        End Using
    End Sub

    Private Shared Function Listed(cbo As ComboBox, column As String) As IEnumerable(Of String)
        Return CType(cbo.DataSource, DataTable).AsEnumerable().Select(Function(r) CStr(r(column)))
    End Function

    ''' <summary>
    ''' Checks the grid against the stand-in's lines of vendor checks in the form's date range and
    ''' hands back the grid's rows.
    ''' </summary>
    Private Shared Function AssertShown(rm As StandIn, f As FCheckDetails, gl As Integer, propertyID As Integer, vendorID As Integer) As List(Of DataGridViewRow)
        Dim find = Function(resource As String, key As String, id As JToken) rm.Rows(resource).Single(Function(r) CInt(r(key)) = CInt(id))
        Dim expected = rm.Rows("CheckDetails").Where(
            Function(d)
                Dim check = find("Checks", "ID", d("CheckID"))
                Return CStr(check("AccountType")) = "Vendor" AndAlso CInt(d("GLAccountID")) = gl AndAlso
                    CDate(d("TransactionDate")) >= f.DtpStartDate.Value.Date AndAlso CDate(d("TransactionDate")) <= f.DtpEndDate.Value.Date AndAlso
                    (propertyID = -1 OrElse CInt(d("PropertyID")) = propertyID) AndAlso (vendorID = -1 OrElse CInt(check("AccountID")) = vendorID)
            End Function).ToDictionary(Function(d) CInt(d("CheckDetailID")))
        Dim rows = f.DgvCheckDetails.Rows.Cast(Of DataGridViewRow).ToList()
        Assert.Equal(expected.Keys.OrderBy(Function(k) k), rows.Select(Function(r) CInt(r.Cells("CheckDetailID").Value)).OrderBy(Function(k) k))
        For Each r In rows
            Dim d = expected(CInt(r.Cells("CheckDetailID").Value))
            Dim check = find("Checks", "ID", d("CheckID"))
            Assert.Equal({CStr(find("Properties", "PropertyID", d("PropertyID"))("ShortName")), CStr(find("Vendors", "VendorID", check("AccountID"))("Name")),
                          If(CInt(d("UnitID")) = 0, "", CStr(find("Units", "UnitID", d("UnitID"))("Name"))), CStr(check("Reference")), CDec(d("Amount")).ToString("N2")},
                         {"ShortName", "VendorName", "UnitName", "Reference", "Amount"}.Select(Function(c) CStr(r.Cells(c).FormattedValue)))
        Next
        Return rows
    End Function
End Class
