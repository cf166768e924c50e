Imports RenriBex

''' <summary>
''' Dialog that picks the location to switch to; the current one is preselected.
''' </summary>
Public Class FSelectLocation

    Private Sub FSelectLocation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CboLocations.DataSource = New Locations().GetLocations(PFSettings.RentManagerRestURL, PFSecurity.APIToken)
        CboLocations.ValueMember = "LocationID"
        CboLocations.DisplayMember = "LocationFriendlyName"
        CboLocations.SelectedValue = PFSettings.RentManagerLocation
    End Sub

End Class
