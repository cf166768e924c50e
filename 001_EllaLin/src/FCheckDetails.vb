' Lets the user pick a GL account, optional vendor and property, and a date range, then lists the
' matching check detail lines in a grid. The refresh button fetches lines from the Rent Manager
' REST service and left-joins them to the vendor list already loaded in the vendor drop-down to
' get vendor names. The lines are sorted and copied into one DataTable that is reused for every
' refresh. Grid column formatting is applied once, after the first refresh creates the bound
' columns. Form size and the last GL account are kept in My.Settings between sessions.
Imports RenriBex

Public Class FCheckDetails
    Private dtCheckDetails As DataTable = CreateCheckDetailsDatatable()

    ''' <summary>
    ''' Stays False until the first formatting pass, so column headers and styles are set only once
    ''' per form instance.
    ''' </summary>
    Private CheckDetailsGridFormatted As Boolean

    Private Sub FCheckDetails_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Dim UIH As New UIHelper()

        ' The drop-downs must be filled before the saved GL account is selected below. Otherwise
        ' that SelectedValue would have nothing to match. The vendor DataSource is also used later
        ' as the join table for vendor names.
        UIH.PopulateGLAccountsDropDown(CboGLAccount, False)
        UIH.PopulateVendorsDropDown(CboVendor, True, False)
        UIH.PopulatePropertiesRMDropDown(CboProperty, False, True)

        ' Size
        Dim formMinimumSize As Size = MinimumSize
        ' Keeps a saved size from shrinking the form below its designer minimum. For example, a
        ' saved width of 300 with a minimum of 500 gives 500.
        Width = Math.Max(My.Settings.FCheckDetails_Width, formMinimumSize.Width)
        Height = Math.Max(My.Settings.FCheckDetails_Height, formMinimumSize.Height)

        ' User Defaults
        If My.Settings.FCheckDetails_LastGLAccountID <= 0 Then
            ' A saved value of zero or less means no usable account was stored, so the fixed
            ' default ID 60 is used instead.
            CboGLAccount.SelectedValue = 60
        Else
            CboGLAccount.SelectedValue = My.Settings.FCheckDetails_LastGLAccountID
        End If

        DtpStartDate.Value = Date.Today
        DtpEndDate.Value = Date.Today
        Cursor = Cursors.Default
    End Sub


    Private Sub FCheckDetails_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' CInt(Nothing) gives 0 when no account is selected. The next load treats that 0 as "no
        ' saved account" and falls back to the default.
        My.Settings.FCheckDetails_LastGLAccountID = CInt(CboGLAccount.SelectedValue)

        ' Save Width And Height
        Dim formMinimumSize As Size = MinimumSize
        ' Sizes under the minimum are not written, so the stored size stays usable by the Math.Max
        ' check on load.
        If Width >= formMinimumSize.Width Then My.Settings.FCheckDetails_Width = Width
        If Height >= formMinimumSize.Height Then My.Settings.FCheckDetails_Height = Height
    End Sub

#Region "Refresh And Format"
    Private Sub CbRefresh_Click(sender As Object, e As EventArgs) Handles CbRefresh.Click
        Cursor = Cursors.WaitCursor

        ' Refresh Data
        RefreshCheckDetailsGrid()

        ' Format Columns
        If Not CheckDetailsGridFormatted Then FormatCheckDetailsGrid()
        ' Formatting must come after the refresh, because the named columns exist only once
        ' DtpCheckDetails' DataSource has been assigned in RefreshCheckDetailsGrid.
        Cursor = Cursors.Default
    End Sub

    Private Function RefreshCheckDetailsGrid() As Integer
        ' Clear removes the rows but keeps the columns, so results from an earlier query never mix
        ' with the new ones.
        dtCheckDetails.Clear()

        ' Get Data
        Dim CheckDetailsDA As New PrivoNo.CheckDetails()

        ' All filters come from the form's controls at the moment of the click: the date pickers,
        ' the GL account, and the property and vendor selections.
        Dim RMCheckDetailsResponse As PFDataResponse(Of PrivoNo.CheckDetails.CheckDetailsModel) =
                CheckDetailsDA.GetCheckDetails(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, DtpStartDate.Value, DtpEndDate.Value, CInt(CboGLAccount.SelectedValue), CInt(If(CboProperty.SelectedValue = -1, -1, CboProperty.SelectedValue)), CInt(If(CboVendor.SelectedValue = -1, -1, CboVendor.SelectedValue)))

        ' Load Grid
        If RMCheckDetailsResponse.ValueList IsNot Nothing Then
            ' The Group Join with DefaultIfEmpty acts as a left outer join. A check whose
            ' AccountID has no VendorID row still appears, with an empty vendor name. An AccountID
            ' that matches several vendor rows yields one line per match. A missing Unit gives a
            ' Nothing UnitName. Results are ordered by property short name, then vendor name, then
            ' transaction date.
            Dim CheckDetailsList As List(Of CheckDetailsModelForDisplay) = (From CheckDetails In RMCheckDetailsResponse.ValueList
                Group Join VN In CType(CboVendor.DataSource, DataTable).AsEnumerable().Cast(Of Object)() On CheckDetails.Check.AccountID Equals VN("VendorID") Into VendorList = Group
                From CD In VendorList.DefaultIfEmpty
                Select New CheckDetailsModelForDisplay With {.CheckID = CheckDetails.CheckID,
                                                             .CheckDetailID = CheckDetails.CheckDetailID,
                                                             .TransactionDate = CheckDetails.TransactionDate,
                                                             .GLAccountID = CheckDetails.GLAccountID,
                                                             .PropertyID = CheckDetails.PropertyID,
                                                             .Amount = CheckDetails.Amount,
                                                             .Comment = CheckDetails.Comment,
                                                             .AccountID = CheckDetails.Check.AccountID,
                                                             .AccountType = CheckDetails.Check.AccountType,
                                                             .Reference = CheckDetails.Check.Reference,
                                                             .ShortName = CheckDetails.Property.ShortName,
                                                             .UnitName = CheckDetails.Unit?.Name,
                                                             .VendorName = If(CD Is Nothing, "", CD("VendorName"))
                                                             }).OrderBy(Function(x) x.ShortName).ThenBy(Function(x) x.VendorName).ThenBy(Function(x) x.TransactionDate).ToList()

            ' Rows are added in the order of the sorted list, so the grid starts in property,
            ' vendor, date order.
            For Each CheckDetailsRow As CheckDetailsModelForDisplay In CheckDetailsList
                ' Create new datarow
                Dim dr As DataRow = dtCheckDetails.NewRow()

                ' Load each field
                dr("CheckID") = CheckDetailsRow.CheckID
                dr("CheckDetailID") = CheckDetailsRow.CheckDetailID
                dr("TransactionDate") = CheckDetailsRow.TransactionDate
                dr("GLAccountID") = CheckDetailsRow.GLAccountID
                dr("PropertyID") = CheckDetailsRow.PropertyID
                dr("Amount") = CheckDetailsRow.Amount
                dr("Comment") = CheckDetailsRow.Comment
                dr("AccountID") = CheckDetailsRow.AccountID
                dr("AccountType") = CheckDetailsRow.AccountType
                dr("Reference") = CheckDetailsRow.Reference

                dr("ShortName") = CheckDetailsRow.ShortName
                dr("UnitName") = CheckDetailsRow.UnitName
                dr("VendorName") = CheckDetailsRow.VendorName

                ' Add to datatable
                dtCheckDetails.Rows.Add(dr)
            Next
        End If

        ' Assign
        DgvCheckDetails.DataSource = dtCheckDetails
        ' Shows the row count with thousands separators, for example 1234 as "1,234". If ValueList
        ' is Nothing, the table stays empty and both the grid and the count show zero.
        TxRecords.Text = dtCheckDetails.Rows.Count.ToString("#,##0")

        ' Return
        Return dtCheckDetails.Rows.Count

    End Function

    Private Function FormatCheckDetailsGrid() As Integer
        ' Looks columns up by name, so each name here must match a column added in
        ' CreateCheckDetailsDatatable.
        Dim MyDGV As DataGridView = DgvCheckDetails

        ' ID's
        MyDGV.Columns("CheckID").Visible = False
        MyDGV.Columns("CheckDetailID").Visible = False

        ' Transaction Date
        MyDGV.Columns("TransactionDate").HeaderText = "Date"
        MyDGV.Columns("TransactionDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        ' GL Account ID and Property ID
        MyDGV.Columns("GLAccountID").Visible = False
        MyDGV.Columns("PropertyID").Visible = False

        ' Account ID and Type
        MyDGV.Columns("AccountID").Visible = False
        MyDGV.Columns("AccountType").Visible = False

        ' Reference 
        MyDGV.Columns("Reference").HeaderText = "Check #"

        ' Short Name
        MyDGV.Columns("ShortName").HeaderText = "Property"

        ' Unit Name
        MyDGV.Columns("UnitName").HeaderText = "Unit"

        ' Vendor Name
        MyDGV.Columns("VendorName").HeaderText = "Vendor"

        ' Amount
        MyDGV.Columns("Amount").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' The "N2" format shows two decimals with group separators in the current culture, for
        ' example 1234.5 as 1,234.50.
        MyDGV.Columns("Amount").DefaultCellStyle.Format = "N2"

        ' Setting this flag stops the refresh handler from running this method again.
        CheckDetailsGridFormatted = True

        Return 0
    End Function

#End Region

#Region "Helper Classes"
    ''' <summary>
    ''' The columns are typed to match CheckDetailsModelForDisplay, so its values copy across
    ''' without conversion.
    ''' </summary>
    Private Function CreateCheckDetailsDatatable() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("ShortName", Type.GetType("System.String"))
        dt.Columns.Add("VendorName", Type.GetType("System.String"))
        dt.Columns.Add("TransactionDate", Type.GetType("System.DateTime"))
        dt.Columns.Add("UnitName", Type.GetType("System.String"))
        dt.Columns.Add("Reference", Type.GetType("System.String"))
        dt.Columns.Add("Amount", Type.GetType("System.Decimal"))
        dt.Columns.Add("Comment", Type.GetType("System.String"))
        dt.Columns.Add("CheckID", Type.GetType("System.Int32"))
        dt.Columns.Add("CheckDetailID", Type.GetType("System.Int32"))
        dt.Columns.Add("GLAccountID", Type.GetType("System.Int32"))
        dt.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        dt.Columns.Add("AccountID", Type.GetType("System.Int32"))
        dt.Columns.Add("AccountType", Type.GetType("System.String"))

        Return dt
    End Function

    ''' <summary>
    ''' Flat holder that merges fields from the check detail, its check, property, unit and joined
    ''' vendor. This lets the LINQ query sort the lines before they are copied into the DataTable.
    ''' </summary>
    Public Class CheckDetailsModelForDisplay
        Public Property CheckID As Integer
        Public Property CheckDetailID As Integer
        Public Property TransactionDate As Date
        Public Property GLAccountID As Integer
        Public Property PropertyID As Integer
        Public Property Amount As Decimal
        Public Property Comment As String
        Public Property AccountID As Integer
        Public Property AccountType As String
        Public Property Reference As String
        Public Property ShortName As String
        Public Property UnitName As String
        Public Property VendorName As String
    End Class
#End Region

#Region "Copy And Paste Logic"
    Private Sub TsmiCopyAllRows_Click(sender As Object, e As EventArgs) Handles TsmiCopyAllRows.Click
        Dim dgvh As New DataGridViewHelper()

        ' The two copy handlers differ only in the last RowsToString argument, which is True in
        ' the selected-rows handler. Clipboard.SetText throws if given a null or empty string.
        Clipboard.SetText(dgvh.RowsToString(DgvCheckDetails, True, False, False))
    End Sub

    Private Sub TsmiCopySelectedRows_Click(sender As Object, e As EventArgs) Handles TsmiCopySelectedRows.Click
        Dim dgvh As New DataGridViewHelper()

        ' Same call as copying all rows, but with the last argument True.
        Clipboard.SetText(dgvh.RowsToString(DgvCheckDetails, True, False, True))
    End Sub

#End Region
End Class
