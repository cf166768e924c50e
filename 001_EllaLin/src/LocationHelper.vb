''' <summary>
''' Lets the user pick a location and re-authenticates for it with the stored credentials. Only when
''' a token comes back does it save the token and location. Returns the new ID, -1 on cancel or -2
''' on failed authentication.
''' </summary>
Public Class LocationHelper

	Public Function ChangeLocation() As Integer

		Using f As New FSelectLocation

		If f.ShowDialog <> DialogResult.OK Then

			Return -1 ' User cancelled

		End If

		Dim intNewLocationID As Object = f.CboLocations.SelectedValue
		Dim strNewToken As String = PFSecurity.AuthenticateRentManagerUser(PFSettings.RentManagerRestURL, CInt(intNewLocationID), PFSecurity.CurrentUserName, PFSecurity.CurrentPassword)

		If strNewToken.Length > 0 Then

			PFSecurity.APIToken = strNewToken
			PFSettings.RentManagerLocation = CInt(intNewLocationID)

			Return CInt(intNewLocationID)

		Else

			Return -2 ' Authentication for the new location failed

		End If

		End Using

	End Function

End Class
