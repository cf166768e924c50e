' Restores the form's saved size, loads lookup data and fills the grids when the window opens. It
' fetches asset user-defined fields, unit user-defined fields and asset types at the same time,
' then waits for all three. The field lists fill two ID/name tables. The asset types bind to a
' grid, with previously chosen types listed first.
Partial Public Class CYNORIAEnergiesCompare
    Inherits System.Windows.Forms.Form

    Private Sub CYNORIAEnergies_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor

        ' The saved size is clamped so it never falls below the minimum; a saved width of 300 with
        ' a minimum of 640 gives 640.
        Width = Math.Max(MinimumSize.Width, My.Settings.CYNORIAEnergiesCompare_Width)
        Height = Math.Max(MinimumSize.Height, My.Settings.CYNORIAEnergiesCompare_Height)

        Dim propertyFuzeUDFAssets As New RenriBex.UserDefinedFields
        Dim propertyFuzeAssetTypes As New RenriBex.AssetType

        ' These three requests run on thread-pool tasks so they overlap, while the WaitAll below
        ' blocks the UI thread until all finish, which is why the wait cursor is set first.
        Dim getAssetUDFs = Task.Run(Function() propertyFuzeUDFAssets.GetUserDefinedFields(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New RenriBex.UserDefinedFields.GetUserDefinedFieldParams With {.ParentType = RenriBex.Structs.SearchType_Asset}))
        Dim getUnitUDFs = Task.Run(Function() propertyFuzeUDFAssets.GetUserDefinedFields(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New RenriBex.UserDefinedFields.GetUserDefinedFieldParams With {.ParentType = RenriBex.Structs.SearchType_Unit}))
        Dim getAssetTypes = Task.Run(Function() propertyFuzeAssetTypes.GetAssetTypes(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New RenriBex.AssetType.GetAssetTypesParms))
        ' If any request throws, WaitAll raises an AggregateException and the cursor is never
        ' reset.
        Task.WaitAll(getAssetUDFs, getUnitUDFs, getAssetTypes)
        Dim AssetUDFs As RenriBex.PFDataResponse(Of RenriBex.UserDefinedFields) = getAssetUDFs.Result
        Dim UnitUDFs As RenriBex.PFDataResponse(Of RenriBex.UserDefinedFields) = getUnitUDFs.Result
        Dim AssetTypes As RenriBex.PFDataResponse(Of RenriBex.AssetType) = getAssetTypes.Result

        ' The columns are added here, so the table must not already have them, because adding a
        ' column with an existing name throws.
        dtAssetUDFs.Columns.Add("UserDefinedFieldID", GetType(Integer))
        dtAssetUDFs.Columns.Add("Name", GetType(String))
        For Each udf As RenriBex.UserDefinedFields In AssetUDFs.ValueListOrEmpty
            Dim newrow As DataRow = dtAssetUDFs.NewRow
            newrow("UserDefinedFieldID") = udf.UserDefinedFieldID
            newrow("Name") = udf.Name
            dtAssetUDFs.Rows.Add(newrow)
        Next

        dtUnitUDFs.Columns.Add("UserDefinedFieldID", GetType(Integer))
        dtUnitUDFs.Columns.Add("Name", GetType(String))
        For Each udf As RenriBex.UserDefinedFields In UnitUDFs.ValueListOrEmpty
            Dim newrow As DataRow = dtUnitUDFs.NewRow
            newrow("UserDefinedFieldID") = udf.UserDefinedFieldID
            newrow("Name") = udf.Name
            dtUnitUDFs.Rows.Add(newrow)
        Next

        Dim DgvAssetTypesSelectedList As List(Of Integer)
        ' The setting holds comma-separated IDs, so "3,7" becomes [3, 7]; an empty string gives an
        ' empty list, and a non-numeric piece makes Integer.Parse throw.
        If My.Settings.CYNORIAEnergiesCompare_DgvAssetTypes_SelectedValues.ToString.Length > 0 Then
            DgvAssetTypesSelectedList = My.Settings.CYNORIAEnergiesCompare_DgvAssetTypes_SelectedValues.ToString.Split(","c).Select(Function(x) Integer.Parse(x)).ToList
        Else
            DgvAssetTypesSelectedList = New List(Of Integer)
        End If

        With DgvAssetTypes
            ' Selected is 1 for saved IDs, so sorting by it descending lists chosen types first,
            ' then all types by name.
            .DataSource = AssetTypes.ValueListOrEmpty.
                Select(Function(x) New With {.AssetTypeID = x.AssetTypeID, .Name = x.Name, .Selected = If(DgvAssetTypesSelectedList.Contains(x.AssetTypeID), 1, 0)}).
                OrderByDescending(Function(x) x.Selected).
                ThenBy(Function(y) y.Name).
                ToList
            ' The ID and flag stay in the bound rows but are hidden, so only names are shown.
            .Columns("AssetTypeID").Visible = False
            .Columns("Selected").Visible = False
        End With

        Cursor = Cursors.Default
    End Sub
End Class
