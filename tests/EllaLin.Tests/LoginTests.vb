Imports EllaLin

Public Class LoginTests

    Private Shared ReadOnly ToolButtons As String() = {"TsbAttachFilesToTenants", "TsbChargeLateFees", "TsbCheckDetails", "TsbDeposits",
        "TsbEditCharges", "TsbExportAttachments", "TsbResetRecurringCharges", "TsbWEEnergiesCompare", "TsbWEEnergiesPayment"}

    ''' <summary>The tool buttons the main window shows, by name.</summary>
    Friend Shared Function ShownTools(main As FMDIMain) As String
        Return String.Join(",", ToolButtons.Where(Function(n) main.TsMain.Items(n).Visible))
    End Function

    <Fact>
    Public Sub LogInOpensTheMainWindowWithTheUsersToolsAndLocation()
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Assert.NotNull(main)
            Assert.Contains("Caldezo Main Office", main.TsslLocation.Text)
            Assert.True(main.TsbChargeLateFees.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AWrongPasswordShowsTheCodesMessageAndStaysOnTheLogin()
        Using rm As New StandIn, answered As New Dialogs
            Dim main = rm.LogIn("admin", "wrong")
            Assert.Null(main)
            Assert.Contains("User ID or password is incorrect", answered.Text)
        End Using
    End Sub

    <Theory>
    <InlineData("clerk", "clerk123", "TsbAttachFilesToTenants,TsbChargeLateFees,TsbDeposits")>
    <InlineData("jdoe", "jdoe123", "")>
    Public Sub TheMainWindowShowsOnlyTheToolsTheUsersPrivilegesAllow(user As String, password As String, tools As String)
        Using rm As New StandIn
            Dim main = rm.LogIn(user, password)
            Assert.Equal(tools, ShownTools(main))
        End Using
    End Sub

    <Fact>
    Public Sub TheChosenLocationAndUserNameComeBackAfterExit()
        Using rm As New StandIn
            EllaLin.My.MySettings.Default.LastLoginUserID = ""
            EllaLin.My.MySettings.Default.LastLocationID = 0
            Dim login As New FLogin
            login.Show()
            Assert.Equal({"Caldezo Main Office", "Caldezo North Portfolio"}, CType(login.CboLocations.DataSource, DataTable).AsEnumerable().Select(Function(r) r.Field(Of String)("LocationFriendlyName")))
            Assert.True(login.CboLocations.Visible)
            login.CboLocations.SelectedValue = 2
            login.TxtUserName.Text = "jdoe"
            login.TxtPassword.Text = "jdoe123"
            login.CbOK.PerformClick()
            Dim main = Application.OpenForms.OfType(Of FMDIMain)().Single()
            Assert.Equal("Current Location: Caldezo North Portfolio", main.TsslLocation.Text)
            main.TsbExit.PerformClick()
            Assert.True(main.IsDisposed)
            Assert.Equal(2, EllaLin.My.MySettings.Default.LastLocationID)
            Dim nextLogin As New FLogin
            nextLogin.Show()
            Assert.Equal("jdoe", nextLogin.TxtUserName.Text)
            Assert.Equal(2, nextLogin.CboLocations.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub WithOneLocationThePickerIsHiddenAndThatLocationChosen()
        Using rm As New StandIn
            rm.Rows("Locations").RemoveAt(1)
            Dim login As New FLogin
            login.Show()
            Assert.False(login.CboLocations.Visible)
            Assert.False(login.LbLocations.Visible)
            Assert.Equal(1, login.CboLocations.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub ThePartnerTokenShowsEveryToolAtLocationOne()
        Using rm As New StandIn
            Dim login As New FLogin
            login.Show()
            login.ChkUsePartnerToken.Checked = True
            login.CbOK.PerformClick()
            Dim main = Application.OpenForms.OfType(Of FMDIMain)().Single()
            Assert.Equal(String.Join(",", ToolButtons), ShownTools(main))
            Assert.Equal("Current Location: Caldezo Main Office", main.TsslLocation.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AFailedPrivilegesLoadShowsItsErrorAndStaysOnTheLogin()
        Using rm As New StandIn, answered As New Dialogs
            rm.Server.Data.Resources.Remove("Users/UserDefinedValues")
            Assert.Null(rm.LogIn())
            Assert.Equal("Error Getting User Privileges: There is no resource at /Users/UserDefinedValues.", answered.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreachableServiceShowsTheErrorAndStaysOnTheLogin()
        Using rm As New StandIn, answered As New Dialogs
            rm.Server.Stop()
            Assert.Null(rm.LogIn())
            Assert.StartsWith("EllaLin Login: ", answered.Text)
            Assert.DoesNotContain("incorrect", answered.Text)
        End Using
    End Sub
End Class
