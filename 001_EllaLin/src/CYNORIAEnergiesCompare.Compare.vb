' Compares two sources of premise records when the compare button is clicked: assets, units and
' their user-defined values fetched over REST under the RM prefix, and the rows of dtWEEnergies.
' Four fetches run in parallel and the handler waits for all of them. Both sides are filtered and
' split into property-level and unit-level sets, then matched on property short name and premise
' ID (plus unit name for units). The handler builds three result sets: matched records whose
' compare values differ, WE rows with no RM match, and RM records with no WE row. The combo boxes
' supply both the field IDs to fetch and the dtWEEnergies column names to read, so they must be
' filled before the click.
Imports RenriBex

Partial Public Class CYNORIAEnergiesCompare
    Inherits Form

    ''' <summary>
    ''' Runs entirely on the UI thread, because Task.WaitAll blocks it until every fetch has
    ''' returned, so the form does not repaint during the fetch. A tenant lookup then follows one at
    ''' a time.
    ''' </summary>
    Private Sub CbCompare_Click(sender As Object, e As EventArgs) Handles CbCompare.Click

        ' Only a negative result from ValidateCompareInputs skips the comparison. Zero or any
        ' positive value lets it run.
        If ValidateCompareInputs() >= 0 Then
            ' The wait cursor is set before the Try, so the Finally below always has something to
            ' restore.
            Me.Cursor = Cursors.WaitCursor
            Try
            ' The premise field and the compare field are requested in one call. Later queries
            ' split the single response by UserDefinedFieldID, so one list serves both the premise
            ' join and the compare join.
            Dim RMAssetPremiseUDV_IDsForSearch As List(Of Integer) = New List(Of Integer) From {CboRentManagerAssetUDFPremiseID.SelectedValue, CboRentManagerAssetUDFCompare.SelectedValue}
            Dim RMUnitPremiseUDV_IDsForSearch As List(Of Integer) = New List(Of Integer) From {CboRentManagerUnitUDFPremiseID.SelectedValue, CboRentManagerUnitUDFCompare.SelectedValue}

            ' Only asset types selected in DgvAssetTypes are requested, each read from the row's
            ' AssetTypeID cell. Units get no type filter of this kind.
            Dim RMAssetTypeIDsForSearch As List(Of Integer) = DgvAssetTypes.SelectedRows.Cast(Of DataGridViewRow).Select(Function(x) CInt(x.Cells("AssetTypeID").Value)).ToList

            Dim RMAssetTask As Task(Of PFDataResponse(Of Asset))
            Dim RMAssetUDVTask As Task(Of PFDataResponse(Of UserDefinedFields.UserDefinedValue))
            Dim RMUnitTask As Task(Of PFDataResponse(Of Units))
            Dim RMUnitUDVTask As Task(Of PFDataResponse(Of UserDefinedFields.UserDefinedValue))

            ' One Asset instance and one Units instance are each shared by two tasks that run at
            ' the same time: the record fetch and the user-defined value fetch.
            Dim RMAssets As New Asset
            Dim RMAssetResults As PFDataResponse(Of Asset)

            Dim RMUnits As New Units
            Dim RMUnitResults As PFDataResponse(Of Units)

            ' The current location history is requested because the asset query reads the property
            ' ID and short name from CurrentAssetLocationHistory, not from the asset itself.
            RMAssetTask = Task.Run(Function() RMAssets.GetAssets(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New Asset.GetAssetParms With {.IncludeCurrentAssetLocationHistoryProperty = True, .AssetTypeIDs = RMAssetTypeIDsForSearch}))
            RMAssetUDVTask = Task.Run(Function() RMAssets.GetUserDefinedValues(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New UserDefinedFields.GetUserDefinedValueParms With {.UserDefinedFieldIDs = RMAssetPremiseUDV_IDsForSearch}))

            ' Property info and occupancy history are requested because the unit query reads
            ' Property.ShortName and picks a move-in and move-out record from
            ' OccupancyStatusHistory.
            RMUnitTask = Task.Run(Function() RMUnits.GetUnits(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New Units.UnitFilterParms With {.IncludePropertyInfo = True, .IncludeOccupancyStatusHistoryInfo = True}))
            RMUnitUDVTask = Task.Run(Function() RMUnits.GetUserDefinedValues(PFSettings.RentManagerRestURL, PFSecurity.APIToken, New UserDefinedFields.GetUserDefinedValueParms With {.UserDefinedFieldIDs = RMUnitPremiseUDV_IDsForSearch}))

            ' If any task faults, WaitAll still waits for the rest and then throws an
            ' AggregateException. No Catch handles it, so it leaves the handler after the Finally
            ' restores the cursor, and the grids keep their earlier results.
            Task.WaitAll(RMAssetTask, RMAssetUDVTask, RMUnitTask, RMUnitUDVTask)

            ' Reading Result here does not block again, because WaitAll has already completed all
            ' four tasks.
            RMAssetResults = RMAssetTask.Result
            RMUnitResults = RMUnitTask.Result
            Dim RMAssetUDVResults As PFDataResponse(Of UserDefinedFields.UserDefinedValue) = RMAssetUDVTask.Result
            Dim RMUnitUDVResults As PFDataResponse(Of UserDefinedFields.UserDefinedValue) = RMUnitUDVTask.Result

            ' The inner Join keeps only assets that have a premise UDV whose value is not "NONE",
            ' ignoring case. An asset with two such UDVs yields two rows. The Group Join with
            ' DefaultIfEmpty keeps assets that have no compare UDV, marking them with the compare
            ' field, a -1 value ID (a new value) and an empty CompareValue.
            Dim RMAssetsFiltered = (From asst In RMAssetResults.ValueListOrEmpty
                                    Join udv In RMAssetUDVResults.ValueListOrEmpty.Where(Function(x) x.UserDefinedFieldID = CboRentManagerAssetUDFPremiseID.SelectedValue And x.Value.ToUpper <> "NONE".ToUpper) On asst.AssetID Equals udv.ParentID
                                    Group Join udvCompare In RMAssetUDVResults.ValueListOrEmpty.Where(Function(x) x.UserDefinedFieldID = CboRentManagerAssetUDFCompare.SelectedValue) On asst.AssetID Equals udvCompare.ParentID
                                    Into UDVCompareGroup = Group
                                    From Compare In UDVCompareGroup.DefaultIfEmpty
                                    Select New RMAsset() With {.PropertyID = asst.CurrentAssetLocationHistory.PropertyID,
                                        .PropertyShortName = asst.CurrentAssetLocationHistory.Property.ShortName,
                                        .AssetID = asst.AssetID,
                                        .PremiseID = udv.Value,
                                        .CompareUDFID = If(Compare Is Nothing, CboRentManagerAssetUDFCompare.SelectedValue, Compare.UserDefinedFieldID),
                                        .CompareUDVID = If(Compare Is Nothing, -1, Compare.UserDefinedValueID),
                                        .CompareValue = If(Compare Is Nothing, String.Empty, Compare.Value)}).ToList

            ' For each unit, the Let picks the occupancy record to report. OrderBy on
            ' EndDate.HasValue sorts open records (False) ahead of closed ones, and
            ' ThenByDescending puts the latest end date first. So a unit with one open record and
            ' two closed ones reports the open record. A unit whose records all ended, one in
            ' March and one in June of the same year, reports June. A unit with a missing or empty
            ' history gets a placeholder with TenantID -1 and default dates, which later keeps it
            ' out of the tenant lookup.
            Dim RMUnitsFiltered = (From unit In RMUnitResults.ValueListOrEmpty
                                   Join udvPremiseID In RMUnitUDVResults.ValueListOrEmpty.Where(Function(x) x.UserDefinedFieldID = CboRentManagerUnitUDFPremiseID.SelectedValue And x.Value.ToUpper <> "NONE".ToUpper) On unit.UnitID Equals udvPremiseID.ParentID
                                   Group Join udvCompare In RMUnitUDVResults.ValueListOrEmpty.Where(Function(x) x.UserDefinedFieldID = CboRentManagerUnitUDFCompare.SelectedValue) On unit.UnitID Equals udvCompare.ParentID
                                   Into UDVCompareGroup = Group
                                   From Compare In UDVCompareGroup.DefaultIfEmpty
                                   Let maxOrNullOccupancyObject As Units.OccupancyStatusModel = If(unit.OccupancyStatusHistory IsNot Nothing AndAlso unit.OccupancyStatusHistory.Count > 0,
                                        unit.OccupancyStatusHistory _
                                        .OrderBy(Function(mo) mo.EndDate.HasValue) _
                                        .ThenByDescending(Function(mo) mo.EndDate) _
                                        .FirstOrDefault(),
                                        New Units.OccupancyStatusModel() _
                                        With {
                                            .TenantID = -1
                                        })
                                   Select New RMUnit() With {.PropertyID = unit.PropertyID,
                                        .PropertyShortName = unit.Property.ShortName,
                                        .UnitID = unit.UnitID,
                                        .UnitName = unit.Name,
                                        .TenantID = maxOrNullOccupancyObject.TenantID,
                                        .TenantName = String.Empty,
                                        .LastMoveInDate = maxOrNullOccupancyObject.StartDate,
                                        .LastMoveOutDate = maxOrNullOccupancyObject.EndDate,
                                        .PremiseID = udvPremiseID.Value,
                                        .CompareUDFID = If(Compare Is Nothing, CboRentManagerUnitUDFCompare.SelectedValue, Compare.UserDefinedFieldID),
                                        .CompareUDVID = If(Compare Is Nothing, -1, Compare.UserDefinedValueID),
                                        .CompareValue = If(Compare Is Nothing, String.Empty, Compare.Value)}).ToList

            ' A row is property-level when its unit column contains "WEAccount#" in any case, and
            ' the next query takes the complement as units. Rows whose account status column
            ' equals exactly "F" are dropped from both sets. Every column is looked up by the text
            ' shown in its combo box.
            Dim WEPropertiesFiltered = (From x In dtWEEnergies
                                        Where x.Field(Of String)(CboWEEnergiesColumnUnit.Text).ToUpper.Contains("WEAccount#".ToUpper) And Not x.Field(Of String)(CboWEEnergiesColumnAccountStatus.Text) = "F"
                                        Select New WEProperty() With {.PropertyShortName = x.Field(Of String)(CboWEEnergiesColumnProperty.Text),
                                            .MeterName = x.Field(Of String)(CboWEEnergiesColumnUnit.Text),
                                            .PremiseID = x.Field(Of String)(CboWEEnergiesColumnPremiseID.Text).ToString,
                                            .CompareValue = x.Field(Of String)(CboWEEnergiesColumnCompare.Text)}).ToList

            ' These rows keep their unit column value as UnitName, so they can only match an RM
            ' unit whose Name is the same string.
            Dim WEUnitsFiltered = (From x In dtWEEnergies
                                   Where Not x.Field(Of String)(CboWEEnergiesColumnUnit.Text).ToUpper.Contains("WEAccount#".ToUpper) And Not x.Field(Of String)(CboWEEnergiesColumnAccountStatus.Text) = "F"
                                   Select New WEUnit() With {.PropertyShortName = x.Field(Of String)(CboWEEnergiesColumnProperty.Text),
                                       .UnitName = x.Field(Of String)(CboWEEnergiesColumnUnit.Text),
                                       .PremiseID = x.Field(Of String)(CboWEEnergiesColumnPremiseID.Text).ToString,
                                       .CompareValue = x.Field(Of String)(CboWEEnergiesColumnCompare.Text)}).ToList

            'Check If All UDV Compare Values Match
            Dim DataChangedAssets = (From we In WEPropertiesFiltered
                                     Join rm In RMAssetsFiltered On we.PropertyShortName Equals rm.PropertyShortName And we.PremiseID Equals rm.PremiseID
                                     Where we.CompareValue <> rm.CompareValue
                                     Select New DataChangedModel() With {.RMPropertyID = rm.PropertyID,
                                         .RMPropertyShortName = rm.PropertyShortName,
                                         .RMAssetID = rm.AssetID,
                                         .RMUnitID = -1,
                                         .RMUnitName = we.MeterName,
                                         .RMTenantID = -1,
                                         .RMTenantName = String.Empty,
                                         .LastMoveInDate = New Date,
                                         .LastMoveOutDate = Nothing,
                                         .RMPremiseID = rm.PremiseID,
                                         .WECompareValue = we.CompareValue,
                                         .RMCompareUDFID = rm.CompareUDFID,
                                         .RMCompareUDVID = rm.CompareUDVID,
                                         .RMCompareValue = rm.CompareValue}).ToList


            ' Each WE row scans the whole RM asset list, so the work grows with the product of the
            ' two list sizes. Assets match on property short name and premise ID only, because the
            ' WE meter name has no RM asset counterpart.
            Dim WEPropertiesNotInRM = (From WEProp In WEPropertiesFiltered
                                       Where Not RMAssetsFiltered.Where(Function(x) x.PropertyShortName = WEProp.PropertyShortName And x.PremiseID = WEProp.PremiseID).Any
                                       Select New WENotInRMModel() With {.WEPropertyShortName = WEProp.PropertyShortName,
                                           .WEUnitName = WEProp.MeterName,
                                           .WEPremiseID = WEProp.PremiseID,
                                           .WECompareValue = WEProp.CompareValue}).ToList

            ' Asset rows carry RMUnitID -1 and an empty unit name. Here and in the other asset
            ' rows, -1 in a unit or asset ID column marks the other kind of record.
            Dim RMAssetsNotInWE = (From RMProp In RMAssetsFiltered
                                   Where Not WEPropertiesFiltered.Where(Function(x) x.PropertyShortName = RMProp.PropertyShortName And x.PremiseID = RMProp.PremiseID).Any
                                   Select New RMNotInWEModel() With {.RMPropertyID = RMProp.PropertyID,
                                       .RMPropertyShortName = RMProp.PropertyShortName,
                                       .RMAssetID = RMProp.AssetID,
                                       .RMUnitID = -1,
                                       .RMUnitName = String.Empty,
                                       .RMPremiseID = RMProp.PremiseID,
                                       .RMCompareValue = RMProp.CompareValue}).ToList

            ' A unit without a compare value on the RM side has an empty CompareValue and
            ' CompareUDVID -1. Any WE row with a non-empty compare value therefore counts as
            ' changed, and it carries the -1 that marks a value still to be created.
            Dim DataChangedUnits = (From we In WEUnitsFiltered
                                    Join rm In RMUnitsFiltered On we.PropertyShortName Equals rm.PropertyShortName And we.UnitName Equals rm.UnitName And we.PremiseID Equals rm.PremiseID
                                    Where we.CompareValue <> rm.CompareValue
                                    Select New DataChangedModel() With {.RMPropertyID = rm.PropertyID,
                                        .RMPropertyShortName = rm.PropertyShortName,
                                        .RMAssetID = -1,
                                        .RMUnitID = rm.UnitID,
                                        .RMUnitName = rm.UnitName,
                                        .RMTenantID = rm.TenantID,
                                        .RMTenantName = rm.TenantName,
                                        .LastMoveInDate = rm.LastMoveInDate,
                                        .LastMoveOutDate = rm.LastMoveOutDate,
                                        .RMPremiseID = rm.PremiseID,
                                        .WECompareValue = we.CompareValue,
                                        .RMCompareUDFID = rm.CompareUDFID,
                                        .RMCompareUDVID = rm.CompareUDVID,
                                        .RMCompareValue = rm.CompareValue}).ToList

            ' Tenant names are fetched after the parallel fetches, and only for changed units
            ' whose occupancy record gave a real tenant ID. A tenant with several changed units is
            ' listed once per unit.
            Dim PF_Tenants As New Tenants
            Dim TenantResults As PFDataResponse(Of Tenants) = PF_Tenants.GetTenants(EllaLinGlobal.PFSettings.RentManagerRestURL, EllaLinGlobal.PFSecurity.APIToken, New Tenants.GetTenantsParameters With {.TenantIDs = (From x In DataChangedUnits Where x.RMTenantID <> -1 Select x.RMTenantID).ToList})

            ' This is a Group Join, so changed units whose tenant did not come back from the lookup,
            ' such as vacant units, keep an empty tenant name. A tenant returned twice would
            ' duplicate its unit row.
            Dim DataChangedUnitsWithTenantNames = (From cu In DataChangedUnits
                                                   Group Join tnJoin In TenantResults.ValueListOrEmpty On cu.RMTenantID Equals tnJoin.TenantID
                                                   Into TenantGroup = Group
                                                   From tn In TenantGroup.DefaultIfEmpty
                                                   Select New DataChangedModel() With {.RMPropertyID = cu.RMPropertyID,
                                                       .RMPropertyShortName = cu.RMPropertyShortName,
                                                       .RMAssetID = -1,
                                                       .RMUnitID = cu.RMUnitID,
                                                       .RMUnitName = cu.RMUnitName,
                                                       .RMTenantID = cu.RMTenantID,
                                                       .RMTenantName = If(tn Is Nothing, String.Empty, tn.Name),
                                                       .LastMoveInDate = cu.LastMoveInDate,
                                                       .LastMoveOutDate = cu.LastMoveOutDate,
                                                       .RMPremiseID = cu.RMPremiseID,
                                                       .WECompareValue = cu.WECompareValue,
                                                       .RMCompareUDFID = cu.RMCompareUDFID,
                                                       .RMCompareUDVID = cu.RMCompareUDVID,
                                                       .RMCompareValue = cu.RMCompareValue}).ToList

            ' The missing-unit lists match on property, unit name and premise ID, the same key as
            ' the unit change join. A unit that matches by name but has different premise IDs on
            ' the two sides therefore appears in both missing lists.
            Dim WEUnitsNotInRM = (From WEUnitNotInRM In WEUnitsFiltered
                                  Where Not RMUnitsFiltered.Where(Function(x) x.PropertyShortName = WEUnitNotInRM.PropertyShortName And x.UnitName = WEUnitNotInRM.UnitName And x.PremiseID = WEUnitNotInRM.PremiseID).Any
                                  Select New WENotInRMModel() With {.WEPropertyShortName = WEUnitNotInRM.PropertyShortName,
                                      .WEUnitName = WEUnitNotInRM.UnitName,
                                      .WEPremiseID = WEUnitNotInRM.PremiseID,
                                      .WECompareValue = WEUnitNotInRM.CompareValue}).ToList

            ' Mirrors WEUnitsNotInRM in the other direction, with the same three-part key and the
            ' same scan of the whole list for each row.
            Dim RMUnitsNotInWE = (From RMUnitNotInWE In RMUnitsFiltered
                                  Where Not WEUnitsFiltered.Where(Function(x) x.PropertyShortName = RMUnitNotInWE.PropertyShortName And x.UnitName = RMUnitNotInWE.UnitName And x.PremiseID = RMUnitNotInWE.PremiseID).Any
                                  Select New RMNotInWEModel() With {.RMPropertyID = RMUnitNotInWE.PropertyID,
                                      .RMPropertyShortName = RMUnitNotInWE.PropertyShortName,
                                      .RMAssetID = -1,
                                      .RMUnitID = RMUnitNotInWE.UnitID,
                                      .RMUnitName = RMUnitNotInWE.UnitName,
                                      .RMPremiseID = RMUnitNotInWE.PremiseID,
                                      .RMCompareValue = RMUnitNotInWE.CompareValue}).ToList


            ' Asset and unit changes are combined by Union, which drops any elements that their
            ' Equals treats as equal. The result is then sorted by property and unit name. Changed
            ' assets carry the WE meter name as RMUnitName, so within a property they sort among
            ' the units by that name.
            Dim DataChangedModels As List(Of DataChangedModel) = (From a In DataChangedAssets.Union(DataChangedUnitsWithTenantNames)
                                                                  Order By a.RMPropertyShortName, a.RMUnitName).ToList
            ' WE rows with no match are combined the same way. Property-level rows sort by meter
            ' name alongside unit rows within their property.
            Dim WENotInRMModels As List(Of WENotInRMModel) = (From a In WEPropertiesNotInRM.Union(WEUnitsNotInRM)
                                                              Order By a.WEPropertyShortName, a.WEUnitName).ToList
            ' RM assets with no WE row have an empty unit name, so within each property they sort
            ' ahead of every named unit.
            Dim RMNotInWEModels As List(Of RMNotInWEModel) = (From a In RMAssetsNotInWE.Union(RMUnitsNotInWE)
                                                              Order By a.RMPropertyShortName, a.RMUnitName).ToList

            ' Each grid's DataSource is replaced, so rows from an earlier comparison do not
            ' remain. The changed grid is built by CreateDataChangedDatatable, and the two missing
            ' grids by the generic ListToDataTable.
            Dim PFDataStructureHelper As New DataStructureHelper
            DgvDataChanged.DataSource = CreateDataChangedDatatable(DataChangedModels)
            DgvMissingInRM.DataSource = PFDataStructureHelper.ListToDataTable(WENotInRMModels)
            DgvMissingInWE.DataSource = PFDataStructureHelper.ListToDataTable(RMNotInWEModels)

            ' Counts use the "N0" format: 1234 shows as "(1,234)" under a culture that uses a
            ' comma as the group separator. Note that the missing-in-WE tab counts the RM-side
            ' list and the missing-in-RM tab counts the WE-side list.
            TpDataChanged.Text = $"{TabTextDataChanged} ({DataChangedModels.Count.ToString("N0")})"
            TpMissingInWE.Text = $"{TabTextMissingInWE} ({RMNotInWEModels.Count.ToString("N0")})"
            TpMissingInRM.Text = $"{TabTextMissingInRM} ({WENotInRMModels.Count.ToString("N0")})"

            ' Each grid is formatted only while its flag is False. This runs after the new
            ' DataSource is bound, so the generated columns exist when formatting touches them.
            If Not DataChangedGridFormatted Then FormatDataChangedGrid()
            If Not MissingInWEGridFormatted Then FormatMissingInWEGrid()
            If Not MissingInRMGridFormatted Then FormatMissingInRMGrid()

            ' Both actions act on the result grids, so they are enabled only once a comparison has
            ' reached this point without throwing.
            TsmiUpdateSelectedUDVsInRentManager.Enabled = True
            TsmiEmailSelectedChanges.Enabled = True

            ' The cursor is restored on every path, including when a fetch or query throws.
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

End Class
