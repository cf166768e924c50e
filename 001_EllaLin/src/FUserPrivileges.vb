' Lets an administrator pick an active user from a grid and view or change that user's privilege
' flags through checkboxes. Load fills the user grid, and selecting a row fetches that user's
' privileges into the shared Security object and copies them onto the checkboxes. Save copies the
' checkboxes back onto the same Security.UserPrivileges object and writes it for the selected
' row's UserID. Save therefore depends on a selection having loaded privileges first.
Option Explicit On
Option Strict On
Option Infer Off

Imports PrivoNo
Imports RenriBex

Public Class FUserPrivileges
    ''' <summary>
    ''' Set once the grid's columns have been hidden and renamed, so formatting runs only on the
    ''' first load.
    ''' </summary>
    Private bUsersGridFormatted As Boolean
    ''' <summary>
    ''' Holds the current user's ID and privileges between the selection handler and the save
    ''' handler.
    ''' </summary>
    Private Security As CaldezoSecurity = New CaldezoSecurity

    Private Sub FUserPrivileges_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        LoadUsersGrid()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub DgvUsers_SelectionChanged(sender As Object, e As EventArgs) Handles DgvUsers.SelectionChanged
        ' CurrentRow can be Nothing, for example while the grid is still binding, so the privilege
        ' load is skipped then.
        If (DgvUsers.CurrentRow Is Nothing = False) Then
            Me.Cursor = Cursors.WaitCursor
            ' CurrentUserID must be set before LoadPrivileges runs.
            Security.CurrentUserID = CInt(DgvUsers.CurrentRow.Cells("UserID").Value)
            Dim oPFDataResponse As PFDataResponse = Security.LoadPrivileges(PFSettings.RentManagerRestURL, PFSecurity.APIToken)
            Me.Cursor = Cursors.Default
            ' Any nonzero return code counts as a load failure here, as in the save check.
            If (oPFDataResponse.ReturnCode <> 0) Then
                MessageBox.Show(oPFDataResponse.ErrorMessage, "Error Loading User Privileges",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ChkCanAssignPermissionsToUsers.Checked = Security.UserPrivileges.CanAssignPermissionsToUsers
            ChkCanUseAttachFilesToTenants.Checked = Security.UserPrivileges.CanUseAttachFilesToTenants
            ChkCanUseBankDeposits.Checked = Security.UserPrivileges.CanUseBankDeposits
            ChkCanUseCheckDetails.Checked = Security.UserPrivileges.CanUseCheckDetails
            ChkCanUseEditCharges.Checked = Security.UserPrivileges.CanUseEditCharges
            ChkCanUseExportFiles.Checked = Security.UserPrivileges.CanUseExportFiles
            ChkCanUseLateFees.Checked = Security.UserPrivileges.CanUseLateFees
            ChkCanUseRecurringCharges.Checked = Security.UserPrivileges.CanUseRecurringCharges
            ChkCanUseWEEnergiesCompare.Checked = Security.UserPrivileges.CanUseWEEnergiesCompare
            ChkCanUseWEEnergiesPayment.Checked = Security.UserPrivileges.CanUseWEEnergiesPayment
        End If
    End Sub

    ''' <summary>
    ''' Binds active non-group users, sorted by username, and returns the grid's row count, which
    ''' the Load handler ignores.
    ''' </summary>
    Private Function LoadUsersGrid() As Integer
        ' Dim
        Dim Users As PFDataResponse(Of Users) = (New Users).GetUsers(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New Users.UserFilterParameters With {.IsActive = True})

        ' First Load the Users
        DgvUsers.DataSource = Users.ValueListOrEmpty.Where(Function(x) Not x.IsGroup).OrderBy(Function(x) x.Username).ToList
        If Not bUsersGridFormatted Then
            FormatUsersGrid()
        End If

        ' Return
        Return DgvUsers.RowCount
    End Function

    ''' <summary>
    ''' Hides every column except Username. UserID stays bound but hidden, so both handlers can
    ''' still read it from the current row.
    ''' </summary>
    Private Function FormatUsersGrid() As Integer
        ' Dim
        Dim iColumn As DataGridViewColumn

        ' Show only the user name
        For Each iColumn In DgvUsers.Columns
            iColumn.Visible = (iColumn.Name = "Username")
        Next
        ' Rename Columns...
        DgvUsers.Columns("Username").HeaderText = "User"

        ' Done
        bUsersGridFormatted = True

        ' Return
        Return DgvUsers.RowCount
    End Function

    Private Sub CbSave_Click(sender As Object, e As EventArgs) Handles CbSave.Click
        ' Dim
        Dim oPFDataResponse As PFDataResponse

        ' save Info
        If (DgvUsers.CurrentRow Is Nothing) Then
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        ' Overwrites the privileges last loaded for the selection with the checkbox states, so a
        ' flag not shown on the form keeps its loaded value.
        Security.UserPrivileges.CanAssignPermissionsToUsers = ChkCanAssignPermissionsToUsers.Checked
        Security.UserPrivileges.CanUseAttachFilesToTenants = ChkCanUseAttachFilesToTenants.Checked
        Security.UserPrivileges.CanUseBankDeposits = ChkCanUseBankDeposits.Checked
        Security.UserPrivileges.CanUseCheckDetails = ChkCanUseCheckDetails.Checked
        Security.UserPrivileges.CanUseEditCharges = ChkCanUseEditCharges.Checked
        Security.UserPrivileges.CanUseExportFiles = ChkCanUseExportFiles.Checked
        Security.UserPrivileges.CanUseLateFees = ChkCanUseLateFees.Checked
        Security.UserPrivileges.CanUseRecurringCharges = ChkCanUseRecurringCharges.Checked
        Security.UserPrivileges.CanUseWEEnergiesCompare = ChkCanUseWEEnergiesCompare.Checked
        Security.UserPrivileges.CanUseWEEnergiesPayment = ChkCanUseWEEnergiesPayment.Checked
        ' The user ID is read from the current row here and not taken from CurrentUserID.
        oPFDataResponse = Security.SavePrivileges(PFSettings.RentManagerRestURL, PFSecurity.APIToken, CInt(DgvUsers.CurrentRow.Cells("UserID").Value))
        ' The cursor is restored before any error message, so the dialog appears with the normal
        ' cursor.
        Me.Cursor = Cursors.Default

        If (oPFDataResponse.ReturnCode <> 0) Then
            MessageBox.Show(oPFDataResponse.ErrorMessage, "Error Saving Privileges",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
    End Sub

End Class
