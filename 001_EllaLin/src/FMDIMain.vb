''' <summary>
''' The MDI parent window. On load it hides the toolbar buttons the signed-in user has no privilege
''' for and shows the current location in the status strip. Most toolbar buttons open a child form
''' inside this window, reusing an open instance of that form type rather than creating a second
''' one. State is shared through EllaLinGlobal: PFSecurity holds the credentials and the API token,
''' and PFSettings holds the REST URL and the location. Token refreshes, whether by button or by
''' timer, replace APIToken, which the location lookups then send. On close, the current location ID
''' is copied into user settings.
''' </summary>
Public Class FMDIMain

    Private Sub FMDIMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Privileges are applied only when no partner token is in use. With a partner token this
        ' block is skipped, so every listed button keeps the visibility set in the designer.
        If EllaLinGlobal.PFSecurity.UsingPartnerToken = False Then

            Me.TsbAttachFilesToTenants.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseAttachFilesToTenants
            Me.TsbChargeLateFees.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseLateFees
            Me.TsbCheckDetails.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseCheckDetails
            Me.TsbDeposits.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseBankDeposits
            Me.TsbEditCharges.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseEditCharges
            Me.TsbExportAttachments.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseExportFiles
            Me.TsbResetRecurringCharges.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseRecurringCharges
            Me.TsbWEEnergiesCompare.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseWEEnergiesCompare
            Me.TsbWEEnergiesPayment.Visible = EllaLinGlobal.PFSecurity.UserPrivileges.CanUseWEEnergiesPayment

        End If


        ' The lookup sends the REST URL and whatever token is current at load. Only the first
        ' row's LocationFriendlyName is shown, even if several rows come back.
        Dim dtLocation As DataTable = New RenriBex.Locations().GetCurrentLocation(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken)
        If dtLocation.Rows.Count > 0 Then
            Me.TsslLocation.Text = "Current Location: " & dtLocation(0)("LocationFriendlyName")
        Else
            ' On an empty result the status label keeps its designer text, and loading continues.
            MessageBox.Show("Could not get the current location.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    Private Sub TsbAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbAbout.Click
        FAbout.ShowDialog()
    End Sub

    Private Sub TsbExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbExit.Click
        Me.Close()
    End Sub

    Private Sub TsbAttachFilesToTenants_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbAttachFilesToTenants.Click

        ' Every open MDI child is scanned for an instance of this form type. If one is found it is
        ' brought to the front and the handler exits, so at most one such form is open at a time.
        ' Each of the following form-opening handlers repeats this pattern with its own form type.
        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FAttachFilesToTenants Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FAttachFilesToTenants = New FAttachFilesToTenants
        ' Setting MdiParent before Show makes the form open inside this window rather than as a
        ' separate top-level window.
        frmNew.MdiParent = Me
        frmNew.Show()

    End Sub

    Private Sub TsbRefreshToken_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbRefreshToken.Click

        ' The wait cursor covers the synchronous authentication call, which blocks the UI thread
        ' until it returns.
        Me.Cursor = Cursors.WaitCursor

        ' The user is re-authenticated with the stored user name, password, REST URL and location.
        ' No new sign-in prompt is shown.
        Dim strToken As String = EllaLinGlobal.PFSecurity.AuthenticateRentManagerUser(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSettings.RentManagerLocation, EllaLinGlobal.PFSecurity.CurrentUserName, EllaLinGlobal.PFSecurity.CurrentPassword)
        ' An empty string is the failure signal here. The existing APIToken is left as it was, so
        ' calls keep using the old token.
        If strToken = "" Then
            MessageBox.Show(Me, "Token could not be retrieved.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Only a non-empty token replaces the stored one. Later API calls from any form pick
            ' it up through EllaLinGlobal.
            EllaLinGlobal.PFSecurity.APIToken = strToken
            MessageBox.Show(Me, "Token refreshed!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub TsbChangeLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbChangeLocation.Click

        Dim llh As LocationHelper = New LocationHelper
        ' The returned value picks one of three outcomes below. A non-negative value is a location
        ' ID. Exactly -1 matches neither branch and does nothing. Anything below -1 reports an
        ' error.
        Dim intLocationID As Integer = llh.ChangeLocation()

        If intLocationID >= 0 Then
            Dim dtLocation As DataTable = New RenriBex.Locations().GetCurrentLocation(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken)
            ' Unlike the load handler, which accepts any positive row count, this requires exactly
            ' one row. Zero rows or several rows both show the error text in the status strip.
            If dtLocation.Rows.Count = 1 Then
                Me.TsslLocation.Text = "Current Location: " & dtLocation(0)("LocationFriendlyName")
            Else
                Me.TsslLocation.Text = "Error getting location friendly name"
            End If
        ElseIf intLocationID < -1 Then
            MessageBox.Show("Could not change location", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    Private Sub FMDIMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' The location saved is the one currently in PFSettings, so a change made through the
        ' location button during the session is the value kept.
        My.Settings.LastLocationID = EllaLinGlobal.PFSettings.RentManagerLocation

    End Sub

    Private Sub TsbAPIURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbAPIURL.Click

        ' The dialog only receives a title here. It is shown modally and its result is not read by
        ' this handler.
        Dim frmEnterText As FEnterText = New FEnterText
        frmEnterText.Text = "Enter API URL"
        frmEnterText.ShowDialog()

    End Sub

    Private Sub TsbExportAttachments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbExportAttachments.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FExportAttachmentsFromTenants Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FExportAttachmentsFromTenants = New FExportAttachmentsFromTenants
        frmNew.MdiParent = Me
        frmNew.Show()

    End Sub

    Private Sub TsbChargeLateFees_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsbChargeLateFees.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FChargeLateFees Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FChargeLateFees = New FChargeLateFees
        frmNew.MdiParent = Me
        frmNew.Show()

    End Sub

    Private Sub TsbResetRecurringCharges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbResetRecurringCharges.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FResetRecurringCharges Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FResetRecurringCharges = New FResetRecurringCharges
        frmNew.MdiParent = Me
        frmNew.Show()


    End Sub

    Private Sub TsbCheckDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbCheckDetails.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FCheckDetails Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FCheckDetails = New FCheckDetails
        frmNew.MdiParent = Me
        frmNew.Show()


    End Sub

    Private Sub TsbEditCharges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbEditCharges.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FEditCharges Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FEditCharges = New FEditCharges
        frmNew.MdiParent = Me
        frmNew.Show()


    End Sub

    Private Sub TsbDeposits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbDeposits.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FBankDeposits Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FBankDeposits = New FBankDeposits
        frmNew.MdiParent = Me
        frmNew.Show()


    End Sub

    ''' <summary>
    ''' Despite its name, this handler is wired only to TsbWEEnergiesCompare and opens
    ''' CYNORIAEnergiesCompare. The payment button has its own handler below.
    ''' </summary>
    Private Sub TsbWEEnergies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsbWEEnergiesCompare.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is CYNORIAEnergiesCompare Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As CYNORIAEnergiesCompare = New CYNORIAEnergiesCompare
        frmNew.MdiParent = Me
        frmNew.Show()

    End Sub

    Private Sub TsbUserPrivileges_Click(sender As System.Object, e As System.EventArgs) Handles TsbUserPrivileges.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is FUserPrivileges Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As FUserPrivileges = New FUserPrivileges
        frmNew.MdiParent = Me
        frmNew.Show()
    End Sub

    Private Sub TsbWEEnergiesPayment_Click(sender As System.Object, e As System.EventArgs) Handles TsbWEEnergiesPayment.Click

        For Each frmForm As Form In Me.MdiChildren

            If TypeOf (frmForm) Is CYNORIAEnergiesPayment Then
                ' Set already active MDI form as child of MDI parent form

                frmForm.Activate()
                Exit Sub

            End If

        Next


        Dim frmNew As CYNORIAEnergiesPayment = New CYNORIAEnergiesPayment
        frmNew.MdiParent = Me
        frmNew.Show()
    End Sub

    ''' <summary>
    ''' The interval is 840000 ms, which is 14 minutes. The timer is enabled in the designer, so it
    ''' starts with the form. As with the refresh button, an empty token, or a request that fails,
    ''' leaves the existing token unchanged until the next tick.
    ''' </summary>
    Private Async Sub TmrMain_Tick(sender As System.Object, e As System.EventArgs) Handles TmrMain.Tick

        ' Only HttpRequestException is caught and discarded. Any other exception escapes this
        ' Async Sub.
        Try
            ' The async variant is awaited so the timer tick does not freeze the UI while the
            ' request runs. It uses the same stored credentials as the refresh button.
            Dim strToken As String = Await EllaLinGlobal.PFSecurity.AuthenticateRentManagerUserAsync(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSettings.RentManagerLocation, EllaLinGlobal.PFSecurity.CurrentUserName, EllaLinGlobal.PFSecurity.CurrentPassword)
            ' An empty result is ignored without a message, since a timer tick has no user waiting
            ' for feedback.
            If strToken <> "" Then EllaLinGlobal.PFSecurity.APIToken = strToken
        Catch ex As Net.Http.HttpRequestException
        End Try

    End Sub
End Class
