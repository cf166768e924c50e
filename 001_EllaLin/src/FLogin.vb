' Login form that either stores a partner token or authenticates a user name and password against
' the REST service for a chosen location. Results are written into the shared
' EllaLinGlobal.PFSecurity and PFSettings state, which the main form opened afterwards relies on.
' On load it fills the location list and restores the last user name. Any failure shows a message
' and leaves the form open for another try.
Imports RenriBex

Public Class FLogin

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles CbCancel.Click
        Me.Close()
    End Sub

    Private Sub CbOK_Click(sender As Object, e As EventArgs) Handles CbOK.Click

        ' The partner-token path skips authentication, location choice and privilege loading,
        ' going straight to the main form.
        If ChkUsePartnerToken.Checked Then
            EllaLinGlobal.PFSecurity.APIToken = $"YOUR_PARTNER_TOKEN|{1.ToString}"
            EllaLinGlobal.PFSecurity.UsingPartnerToken = True
        Else
            Dim userSecurity As New RenriBex.Security
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            Dim sxToken As String = String.Empty

            Dim LocVal As Integer
            ' A missing or non-positive selection, such as an empty hidden list, falls back to
            ' location 1.
            If CboLocations.SelectedValue Is Nothing OrElse CboLocations.SelectedValue <= 0 Then
                LocVal = 1
            Else
                LocVal = CboLocations.SelectedValue
            End If

            Try
                sxToken = EllaLinGlobal.PFSecurity.AuthenticateRentManagerUser(EllaLinGlobal.PFSettings.RentManagerRestURL, LocVal, TxtUserName.Text, TxtPassword.Text)
            Catch ex As Exception
                Cursor = Cursors.Default
                MessageBox.Show(ex.Message & vbCrLf & ex.InnerException?.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            ' An empty token means bad credentials, as opposed to an exception from the call
            ' above.
            If sxToken = String.Empty Then
                Cursor = Cursors.Default
                MessageBox.Show("User ID or password is incorrect. Please try again.", Me.Text,
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Else
                EllaLinGlobal.PFSecurity.APIToken = sxToken
                EllaLinGlobal.PFSecurity.CurrentUserName = TxtUserName.Text
                EllaLinGlobal.PFSecurity.CurrentPassword = TxtPassword.Text
                ' The lookup uses the token stored just above, so it must follow that assignment.
                EllaLinGlobal.PFSecurity.CurrentUserID = userSecurity.GetUserIDForUserName(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, TxtUserName.Text)

                Dim loadPrivsResponse As PFDataResponse = EllaLinGlobal.PFSecurity.LoadPrivileges(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken)

                ' A negative ReturnCode aborts login, but the token and user fields already set
                ' stay set and the last user name is not saved.
                If loadPrivsResponse.ReturnCode < 0 Then
                    Cursor = Cursors.Default
                    MessageBox.Show(loadPrivsResponse.ErrorMessage, "Error Getting User Privileges", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Else
                    My.Settings.LastLoginUserID = TxtUserName.Text
                End If

                ' The location is kept only after privileges load successfully.
                EllaLinGlobal.PFSettings.RentManagerLocation = LocVal
            End If

        End If


        ' Reached by both the partner-token path and a successful login.
        Dim frm As New FMDIMain
        frm.Show()

        Cursor = Cursors.Default
        Me.Close()
    End Sub

    Private Sub FLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        TxtUserName.Text = My.Settings.LastLoginUserID
        Me.Text = My.Application.Info.Title & " Login"
        ' The box is checked whenever it is visible, so the partner path is the default when it is
        ' shown.
        ChkUsePartnerToken.Checked = ChkUsePartnerToken.Visible

        LblVersion.Text = $"Version: {My.Application.Info.Version.ToString}"

        Dim ds As DataTable = New Locations().GetLocations(EllaLinGlobal.PFSettings.RentManagerRestURL, $"YOUR_PARTNER_TOKEN|{1.ToString}")
        CboLocations.DataSource = ds
        CboLocations.ValueMember = "LocationID"
        CboLocations.DisplayMember = "LocationFriendlyName"
        ' With zero or one location the list and its label are hidden; a single row is
        ' preselected, while zero rows leave no selection, so OK uses 1.
        If ds.Rows.Count <= 1 Then
            CboLocations.Visible = False
            LbLocations.Visible = CboLocations.Visible
            If ds.Rows.Count > 0 Then
                CboLocations.SelectedValue = ds.AsEnumerable.FirstOrDefault.Field(Of Integer)("LocationID")
            End If
        Else
            ' With several locations the saved location is preselected.
            CboLocations.SelectedValue = EllaLinGlobal.PFSettings.RentManagerLocation
        End If

        Me.KeyPreview = True
        Cursor = Cursors.Default

    End Sub
End Class
