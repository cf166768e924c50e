Public Class LoginTests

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
End Class
