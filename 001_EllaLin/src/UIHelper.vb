' Fills WinForms combo and list boxes with data fetched through the REST URL and API token that
' PFSettings and PFSecurity hold when each method is called. Every populate method binds the
' control to a DataTable with fixed value and display column names and returns a count of the
' entries. Optional pseudo-rows with negative IDs are inserted at position 0 so that they show
' first. Separate helpers build two-column tables listing the columns of a grid or table. The
' validation pair walks a form's control tree recursively and stops at the first combo box without
' a usable numeric selection.
Imports System.Linq

Imports RenriBex
Imports Microsoft.Office.Interop.Word

Imports System.Data.Common

Public Class UIHelper


	''' <summary>
	''' The three sentinel IDs are negative and distinct, so callers can compare SelectedValue with
	''' these public constants to spot the added pseudo-rows. Their display texts stay private.
	''' </summary>
	Public Const ComboBoxAdditionalIndex As Integer = -1
	Private Const ComboBoxAdditionalValue As String = "(All)"

	Public Const ComboBoxBlankIndex As Integer = -2
	Private Const ComboBoxBlankValue As String = "(Blank)"

	Public Const ComboBoxUnassignedIndex As Integer = -3
	Private Const ComboBoxUnassignedValue As String = "(Unassigned)"

	Public Sub New()

	End Sub


#Region "General"

	''' <summary>
	''' Source must be bound to a DataTable, otherwise the cast or Copy throws. Destination gets a
	''' copy, so the two controls do not share one data source. The returned count is that of the
	''' source table.
	''' </summary>
	Public Function CloneComboBox(ByRef Source As ComboBox, ByRef Destination As ComboBox) As Integer
		Dim SourceDT As DataTable = DirectCast(Source.DataSource, DataTable)

		Destination.DataSource = SourceDT.Copy()
		Destination.ValueMember = Source.ValueMember
		Destination.DisplayMember = Source.DisplayMember

		Return SourceDT.Rows.Count

	End Function

	Public Function PopulateHistoryCategoriesDropDown(ByRef cbo As ComboBox, Optional ByVal AddUnassignedValue As Boolean = False) As Integer

		Dim dt As New HistoryCategory()
		Dim dtHistoryCategories As DataTable = dt.GetHistoryCategories(PFSettings.RentManagerRestURL, PFSecurity.APIToken, True)

		' The Unassigned row is inserted before binding, so it shows first and is included in the
		' returned count.
		If AddUnassignedValue Then
			Dim dr As DataRow = dtHistoryCategories.NewRow()
			dr("HistoryCategoryID") = ComboBoxUnassignedIndex
			dr("Category") = ComboBoxUnassignedValue
			dtHistoryCategories.Rows.InsertAt(dr, 0)
		End If

		cbo.DataSource = dtHistoryCategories
		cbo.ValueMember = "HistoryCategoryID"
		cbo.DisplayMember = "Category"

		Return dtHistoryCategories.Rows.Count

	End Function

	Public Function PopulateHistoryCategoriesListBox(ByRef lb As ListBox, Optional ByVal AddUnassignedValue As Boolean = False) As Integer

		Dim dt As New HistoryCategory()
		Dim dtHistoryCategories As DataTable = dt.GetHistoryCategories(PFSettings.RentManagerRestURL, PFSecurity.APIToken, True)

		If AddUnassignedValue Then

			Dim dr As DataRow = dtHistoryCategories.NewRow()
			dr("HistoryCategoryID") = ComboBoxUnassignedIndex
			dr("Category") = ComboBoxUnassignedValue
			dtHistoryCategories.Rows.InsertAt(dr, 0)
		End If

		lb.DataSource = dtHistoryCategories
		lb.ValueMember = "HistoryCategoryID"
		lb.DisplayMember = "Category"

		Return dtHistoryCategories.Rows.Count

	End Function

	''' <summary>
	''' Only the form's top-level controls are looped here, and nested containers are handled by the
	''' recursion below. The first non-zero result is returned at once, so at most one error message
	''' is shown per call.
	''' </summary>
	Public Function ValidateComboBoxValuesOnForm(ByRef f As Form) As Integer

		Dim ctl As Control

		For Each ctl In f.Controls
			Dim ValidationResults As Integer = ValidateComboBoxValuesInControl(ctl)
			If ValidationResults <> 0 Then
				Return ValidationResults
			End If
		Next ctl

		Return 0

	End Function

	Public Function ValidateComboBoxValuesInControl(ctl As Control) As Integer

		' A control with children is only descended into and not checked itself; validation
		' applies to leaf controls.
		If ctl.HasChildren Then

			Dim c As Control

			For Each c In ctl.Controls
				Dim res As Integer = ValidateComboBoxValuesInControl(c)
				If res <> 0 Then
					Return res
				End If
			Next c

		Else

			' Do our logic here on the control...

			If ctl.GetType() Is GetType(ComboBox) Then

				Dim cbo As ComboBox = DirectCast(ctl, ComboBox)

				' VB's Or and And evaluate both sides. The check fails when the value is not
				' numeric or nothing is selected, but only if the list has items, so an empty
				' combo always passes. A selected "(All)" row passes because its value is the
				' numeric -1. The control's Tag supplies the noun in the message.
				If (Not IsNumeric(cbo.SelectedValue) Or cbo.SelectedIndex = -1) And cbo.Items.Count > 0 Then

					MessageBox.Show("You must choose a " & cbo.Tag & " from the list.", "Combobox Validation", MessageBoxButtons.OK, MessageBoxIcon.Error)

					' The -1 propagates up through every recursive level and out of
					' ValidateComboBoxValuesOnForm.
					Return -1

				End If
			End If
		End If

		Return 0

	End Function

	' Get a list of all columns in a grid, loads then into a Data Table
	' Return the data table and use it to populate a combobox

	Public Function CreateDataTableFromGridColumns(Grid As DataGridView) As DataTable

		' ColumnID is the zero-based position of the column. For example, grid columns Name and
		' Rent give the rows (0, Name) and (1, Rent). The column's Name is used, not its header
		' text.
		Dim dt As New DataTable
		dt.Columns.Add("ColumnID", Type.GetType("System.Int32"))
		dt.Columns.Add("ColumnName", Type.GetType("System.String"))

		Dim i As Integer = 0

		For Each col As DataGridViewColumn In Grid.Columns
			Dim dr As DataRow = dt.NewRow()
			dr("ColumnID") = i
			dr("ColumnName") = col.Name
			i = i + 1
			dt.Rows.Add(dr)
		Next

		Return dt

	End Function


	''' <summary>
	''' Because ValueMember is ColumnID, SelectedValue is the column's index in the grid's Columns
	''' order.
	''' </summary>
	Public Function PopulateComboBoxFromGridColumns(grid As DataGridView, ByRef cbo As ComboBox) As Integer

		Dim dt As DataTable = CreateDataTableFromGridColumns(grid)

		cbo.DataSource = dt
		cbo.DisplayMember = "ColumnName"
		cbo.ValueMember = "ColumnID"

		Return dt.Rows.Count

	End Function

	''' <summary>
	''' This mirrors CreateDataTableFromGridColumns, but lists the DataColumn names of a table. An
	''' empty table schema yields an empty list.
	''' </summary>
	Public Function CreateDataTableFromDatatableColumns(dt As DataTable) As DataTable

		Dim dtNew As New DataTable
		dtNew.Columns.Add("ColumnID", Type.GetType("System.Int32"))
		dtNew.Columns.Add("ColumnName", Type.GetType("System.String"))

		Dim i As Integer = 0

		For Each col As DataColumn In dt.Columns
			Dim dr As DataRow = dtNew.NewRow()
			dr("ColumnID") = i
			dr("ColumnName") = col.ColumnName
			i = i + 1
			dtNew.Rows.Add(dr)
		Next

		Return dtNew

	End Function


	Public Function PopulateComboBoxFromDatatableColumns(dt As DataTable, ByRef cbo As ComboBox) As Integer

		Dim dtColumns As DataTable = CreateDataTableFromDatatableColumns(dt)

		cbo.DataSource = dtColumns
		cbo.DisplayMember = "ColumnName"
		cbo.ValueMember = "ColumnID"

		Return dtColumns.Rows.Count

	End Function

#End Region

	Public Function PopulateChargeTypesDropDown(ByRef Cbo As ComboBox, Optional ByVal ActiveOnly As Boolean = True, Optional ByVal AddBlankValue As Boolean = False) As Integer

		' With AddBlankValue the row with ID -2 is put first, and the returned count includes it.
		Dim dtChargeTypes As DataTable = New ChargeType().GetChargeTypes(PFSettings.RentManagerRestURL, PFSecurity.APIToken, ActiveOnly)

		If AddBlankValue Then
			Dim dr As DataRow = dtChargeTypes.NewRow()
			dr("ChargeTypeID") = ComboBoxBlankIndex
			dr("Name") = ComboBoxBlankValue
			dtChargeTypes.Rows.InsertAt(dr, 0)
		End If

		Cbo.DataSource = dtChargeTypes
		Cbo.ValueMember = "ChargeTypeID"
		Cbo.DisplayMember = "Name"

		Return dtChargeTypes.Rows.Count

	End Function

#Region "PF Data"

	Public Function PopulateGLAccountsDropDown(ByRef cbo As ComboBox, Optional ByVal ActiveOnly As Boolean = True) As Integer

		Dim glaccount As New GLAccount()
		Dim GLAccounts As DataTable = glaccount.GetGLAccounts(PFSettings.RentManagerRestURL, PFSecurity.APIToken, ActiveOnly, "")

		cbo.DataSource = GLAccounts
		cbo.ValueMember = "GLAccountID"
		cbo.DisplayMember = "FullName"

		Return GLAccounts.Rows.Count

	End Function

	Public Function PopulateBanksDropDown(ByRef cbo As ComboBox, Optional ByVal ActiveOnly As Boolean = True) As Integer

		Dim ws = New Banks()
		' When ActiveOnly is False, IsActive is given an empty Boolean? rather than False.
		Dim wsResponse As PFDataResponse(Of Banks) = ws.GetBanks(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New Banks.GetBanksParms With {
																 .IsActive = If(ActiveOnly, True, New Boolean?())})

		Dim dh = New DataStructureHelper()
		' The response list is converted to a DataTable with DataStructureHelper before binding,
		' so the combo binds to BankID and Name columns.
		Dim dt As DataTable = dh.ListToDataTable(wsResponse.ValueListOrEmpty())

		cbo.DataSource = dt
		cbo.ValueMember = "BankID"
		cbo.DisplayMember = "Name"

		Return dt.Rows.Count

	End Function

	Public Function PopulateTenantsUserDefinedFieldsDropDown(ByRef cbo As ComboBox, Optional ByVal AddBlankValue As Boolean = False) As Integer

		Dim t As New Tenants()
		Dim tenantUDFs As DataTable = t.GetUserDefinedFields(PFSettings.RentManagerRestURL, PFSecurity.APIToken)

		cbo.DataSource = tenantUDFs
		cbo.ValueMember = "UserDefinedFieldID"
		cbo.DisplayMember = "Name"

		' Unlike the other methods, here the blank row is inserted after the table is already
		' bound to the combo.
		If AddBlankValue Then
			Dim dr As DataRow = tenantUDFs.NewRow()
			dr("UserDefinedFieldID") = ComboBoxBlankIndex
			dr("Name") = ComboBoxBlankValue
			tenantUDFs.Rows.InsertAt(dr, 0)
		End If

		Return tenantUDFs.Rows.Count

	End Function

	Public Function PopulateUnitsUserDefinedFieldsDropDown(ByRef cbo As ComboBox, Optional ByVal AddBlankValue As Boolean = False) As Integer

		Dim ws = New UserDefinedFields()
		Dim wsResponse As PFDataResponse(Of UserDefinedFields) = ws.GetUserDefinedFields(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New UserDefinedFields.GetUserDefinedFieldParams With {
																		 .ParentType = "Unit"})

		If AddBlankValue Then
			' The blank entry is added to the list that ValueListOrEmpty returns and is read back
			' by the later calls. It reaches the table and the count only when those calls hand
			' back the same list.
			wsResponse.ValueListOrEmpty.Insert(0, New UserDefinedFields With {
												  .UserDefinedFieldID = ComboBoxBlankIndex,
												  .Name = ComboBoxBlankValue})
		End If

		Dim dh = New DataStructureHelper()
		Dim dt As DataTable = dh.ListToDataTable(wsResponse.ValueListOrEmpty())

		cbo.DataSource = dt
		cbo.ValueMember = "UserDefinedFieldID"
		cbo.DisplayMember = "Name"

		' The count comes from the list rather than from the bound table.
		Return wsResponse.ValueListOrEmpty.Count

	End Function


	''' <summary>
	''' Same flow as the unit version, but fetches fields whose ParentType is Property.
	''' </summary>
	Public Function PopulatePropertiesUserDefinedFieldsDropDown(ByRef cbo As ComboBox, Optional ByVal AddBlankValue As Boolean = False) As Integer

		Dim ws = New UserDefinedFields()
		Dim wsResponse As PFDataResponse(Of UserDefinedFields) = ws.GetUserDefinedFields(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New UserDefinedFields.GetUserDefinedFieldParams With {
																		 .ParentType = "Property"})

		If AddBlankValue Then
			wsResponse.ValueListOrEmpty.Insert(0, New UserDefinedFields With {
												  .UserDefinedFieldID = ComboBoxBlankIndex,
												  .Name = ComboBoxBlankValue})
		End If

		Dim dh = New DataStructureHelper()
		Dim dt As DataTable = dh.ListToDataTable(wsResponse.ValueListOrEmpty())

		cbo.DataSource = dt
		cbo.ValueMember = "UserDefinedFieldID"
		cbo.DisplayMember = "Name"

		Return wsResponse.ValueListOrEmpty.Count

	End Function


	Public Function PopulateVendorsDropDown(ByRef Cbo As ComboBox, Optional ByVal AddAllValue As Boolean = False, Optional ByVal ActiveOnly As Boolean = True) As Integer

		Dim dtVendors As DataTable = New Vendor().GetVendors(PFSettings.RentManagerRestURL, PFSecurity.APIToken, ActiveOnly)

		' The "(All)" row carries ID -1 in VendorID, so it shows first and is counted.
		If AddAllValue Then
			Dim dr As DataRow = dtVendors.NewRow()
			dr("VendorID") = ComboBoxAdditionalIndex
			dr("VendorName") = ComboBoxAdditionalValue
			dtVendors.Rows.InsertAt(dr, 0)
		End If

		Cbo.DataSource = dtVendors
		Cbo.ValueMember = "VendorID"
		Cbo.DisplayMember = "VendorName"

		Return dtVendors.Rows.Count

	End Function

	Public Function PopulatePropertiesRMDropDown(ByRef Cbo As ComboBox, Optional ByVal ActiveOnly As Boolean = True, Optional ByVal AddAllValue As Boolean = False) As Integer

		Dim dtProperties As DataTable = New Properties().GetProperties(PFSettings.RentManagerRestURL, PFSecurity.APIToken, ActiveOnly, False)

		' As with vendors, the "(All)" row is keyed by ID -1 and shown through ShortName, the
		' column used as the display member.
		If AddAllValue Then
			Dim dr As DataRow = dtProperties.NewRow()
			dr("PropertyID") = ComboBoxAdditionalIndex
			dr("ShortName") = ComboBoxAdditionalValue
			dtProperties.Rows.InsertAt(dr, 0)
		End If

		Cbo.DataSource = dtProperties
		Cbo.ValueMember = "PropertyID"
		Cbo.DisplayMember = "ShortName"

		Return dtProperties.Rows.Count
	End Function

#End Region

End Class
