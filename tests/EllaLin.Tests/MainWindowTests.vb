Imports EllaLin
Imports RenriBex

Public Class MainWindowTests

    ''' <summary>The name of the location the token is bound to, as the stand-in sees it.</summary>
    Private Shared Function LocationOf(token As String) As String
        Dim dt = New Locations().GetCurrentLocation(EllaLinGlobal.PFSettings.RentManagerRestURL, token)
        Return If(dt.Rows.Count = 1, dt(0)("LocationFriendlyName").ToString(), Nothing)
    End Function

    Private Shared Sub PumpFor(seconds As Double)
        Dim until = Date.Now.AddSeconds(seconds)
        Do While Date.Now < until
            Application.DoEvents()
        Loop
    End Sub

    <Fact>
    Public Sub TheTimerRefreshesTheToken()
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim firstToken = EllaLinGlobal.PFSecurity.APIToken
            main.TmrMain.Interval = 50
            Dim until = Date.Now.AddSeconds(10)
            Do While EllaLinGlobal.PFSecurity.APIToken = firstToken AndAlso Date.Now < until
                Application.DoEvents()
            Loop
            main.TmrMain.Stop()
            Assert.NotEqual(firstToken, EllaLinGlobal.PFSecurity.APIToken)
            Assert.Equal("Caldezo Main Office", LocationOf(EllaLinGlobal.PFSecurity.APIToken))

            ' A refresh that is refused keeps the token in hand.
            PumpFor(0.3)
            Dim refreshedToken = EllaLinGlobal.PFSecurity.APIToken
            rm.Rows("Users")(0)("IsActive") = False
            main.TmrMain.Start()
            PumpFor(1)
            main.TmrMain.Stop()
            PumpFor(0.3)
            Assert.Equal(refreshedToken, EllaLinGlobal.PFSecurity.APIToken)
        End Using
    End Sub

    <Theory>
    <InlineData(True, "Token refreshed!")>
    <InlineData(False, "Token could not be retrieved.")>
    Public Sub RefreshTokenGetsANewTokenOrSaysItCouldNot(userActive As Boolean, message As String)
        Using rm As New StandIn, answered As New Dialogs
            Dim main = rm.LogIn()
            Dim firstToken = EllaLinGlobal.PFSecurity.APIToken
            rm.Rows("Users")(0)("IsActive") = userActive
            main.TsbRefreshToken.PerformClick()
            Assert.Equal("EllaLin: " & message, answered.Text)
            Assert.Equal(userActive, firstToken <> EllaLinGlobal.PFSecurity.APIToken)
            Assert.Equal("Caldezo Main Office", LocationOf(EllaLinGlobal.PFSecurity.APIToken))
        End Using
    End Sub

    <Theory>
    <InlineData("admin", "admin123", True, "Caldezo North Portfolio", 2, "")>
    <InlineData("admin", "admin123", False, "Caldezo Main Office", 1, "")>
    <InlineData("clerk", "clerk123", True, "Caldezo Main Office", 1, "EllaLin: Could not change location")>
    Public Sub ChangeLocationSwitchesToTheChosenLocation(user As String, password As String, ok As Boolean, shown As String, location As Integer, message As String)
        Using rm As New StandIn
            Dim main = rm.LogIn(user, password)
            Dim offered As String = Nothing
            Dim pick As Action(Of Form) = Sub(f)
                                              Dim dialog = CType(f, FSelectLocation)
                                              offered = String.Join(",", CType(dialog.CboLocations.DataSource, DataTable).AsEnumerable().Select(Function(r) r.Field(Of Integer)("LocationID")))
                                              dialog.CboLocations.SelectedValue = 2
                                              Call If(ok, dialog.CbOK, dialog.CbCancel).PerformClick()
                                          End Sub
            Using answered As New Dialogs(pick)
                main.TsbChangeLocation.PerformClick()
                Assert.Equal(message, String.Join(vbLf, answered.Shown.Skip(1)))
            End Using
            Assert.Equal("1,2", offered)
            Assert.Equal("Current Location: " & shown, main.TsslLocation.Text)
            Assert.Equal(shown, LocationOf(EllaLinGlobal.PFSecurity.APIToken))
            Assert.Equal(location, EllaLinGlobal.PFSettings.RentManagerLocation)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramsTitleAndVersion()
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim labels As String = Nothing
            Using answered As New Dialogs(Sub(f)
                                              Dim about = CType(f, FAbout)
                                              labels = about.LblTitle.Text & "|" & about.LblVersion.Text
                                              about.CbOK.PerformClick()
                                          End Sub)
                main.TsbAbout.PerformClick()
                Assert.StartsWith("About EllaLin: ", answered.Text)
            End Using
            Assert.Equal("EllaLin|Version: " & GetType(FAbout).Assembly.GetName().Version.ToString(), labels)
        End Using
    End Sub
End Class
