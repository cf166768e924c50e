Imports EllaLin

Public Class UserPrivilegesTests

    ''' <summary>The stored privilege values of a user, as "field=value" by field ID.</summary>
    Private Shared Function Stored(rm As StandIn, userID As Integer) As String
        Return String.Join(",", rm.Rows("Users/UserDefinedValues").Where(Function(r) CInt(r("ParentID")) = userID) _
            .OrderBy(Function(r) CInt(r("UserDefinedFieldID"))).Select(Function(r) $"{r("UserDefinedFieldID")}={r("Value")}"))
    End Function

    ''' <summary>The ten privilege boxes in the order of their fields, 1 for checked.</summary>
    Private Shared Function Flags(form As FUserPrivileges) As String
        Return String.Concat({form.ChkCanAssignPermissionsToUsers, form.ChkCanUseAttachFilesToTenants, form.ChkCanUseBankDeposits, form.ChkCanUseCheckDetails,
            form.ChkCanUseEditCharges, form.ChkCanUseExportFiles, form.ChkCanUseLateFees, form.ChkCanUseRecurringCharges, form.ChkCanUseWEEnergiesCompare,
            form.ChkCanUseWEEnergiesPayment}.Select(Function(c) If(c.Checked, "1", "0")))
    End Function

    Private Shared Sub SelectUser(form As FUserPrivileges, userName As String)
        Dim row = form.DgvUsers.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("Username").Value) = userName)
        form.DgvUsers.CurrentCell = row.Cells("Username")
    End Sub

    <Fact>
    Public Sub SavedPrivilegesChangeTheToolsOfTheUsersNextLogin()
        Using rm As New StandIn, answered As New Dialogs
            Dim main = rm.LogIn()
            Dim form = StandIn.OpenTool(Of FUserPrivileges)(main, main.TsbUserPrivileges)
            Assert.Equal({"admin", "clerk", "jdoe"}, form.DgvUsers.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Username").Value)))
            Assert.Equal({"User"}, form.DgvUsers.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).Select(Function(c) c.HeaderText))
            Assert.Equal("1111111111", Flags(form))
            SelectUser(form, "clerk")
            Assert.Equal("0110001000", Flags(form))
            form.ChkCanUseLateFees.Checked = False
            form.ChkCanUseCheckDetails.Checked = True
            form.CbSave.PerformClick()
            Assert.Equal("", answered.Text)
            Assert.Equal("101=False,102=True,103=True,104=True,105=False,106=False,107=False,108=False,109=False,110=False", Stored(rm, 2))
            Assert.Equal("TsbAttachFilesToTenants,TsbCheckDetails,TsbDeposits", LoginTests.ShownTools(rm.LogIn("clerk", "clerk123")))
        End Using
    End Sub

    <Theory>
    <InlineData(False, "Error Loading User Privileges: There is no resource at /Users/UserDefinedValues.")>
    <InlineData(True, "Error Saving Privileges: There is no resource at /Users/UserDefinedValues.")>
    Public Sub AFailedPrivilegesLoadOrSaveShowsItsError(saving As Boolean, message As String)
        ' The grid selects again when the form is disposed, so the dialogs are answered until the end.
        Using answered As New Dialogs, rm As New StandIn
            Dim main = rm.LogIn()
            Dim form = StandIn.OpenTool(Of FUserPrivileges)(main, main.TsbUserPrivileges)
            SelectUser(form, "clerk")
            rm.Server.Data.Resources.Remove("Users/UserDefinedValues")
            If saving Then form.CbSave.PerformClick() Else SelectUser(form, "jdoe")
            Assert.Equal(message, answered.Shown.First())
        End Using
    End Sub
End Class
