Imports System.IO

Public Class WEEnergiesCompareTests

    ''' <summary>Writes a WE Energies CSV into the temp folder and hands back its path.</summary>
    Friend Shared Function Csv(ParamArray lines As String()) As String
        ' Mono's file dialog hangs when the folder it last showed is gone: it starts without its saved state.
        Dim dialogState = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".mono", "mwf_config")
        If File.Exists(dialogState) Then File.Delete(dialogState)
        Dim fileName = Path.Combine(Path.GetTempPath(), "we-" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(fileName, lines)
        Return fileName
    End Function

    ''' <summary>Answers the program's open-file dialog: types the path and presses Open.</summary>
    Friend Shared Function PickFile(fileName As String) As Action(Of Form)
        Return Sub(f)
                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                   CType(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    ''' <summary>The rows of a grid, one line each, as the named cells joined by spaces.</summary>
    Friend Shared Function Lines(grid As DataGridView, ParamArray columns As String()) As String
        Return String.Join("; ", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(" ", columns.Select(Function(c) r.Cells(c).Value))))
    End Function

    ''' <summary>Opens the compare tool, loads the CSV, maps its columns and the WE UDFs, selects the asset types, and compares.</summary>
    Private Shared Function Compare(rm As StandIn, assetTypeIDs As Integer(), ParamArray rows As String()) As EllaLin.CYNORIAEnergiesCompare
        Dim main = rm.LogIn()
        Dim form = StandIn.OpenTool(Of EllaLin.CYNORIAEnergiesCompare)(main, main.TsbWEEnergiesCompare)
        Dim fileName = Csv({"Property,Unit,Premise ID,Account Number,Account Status"}.Concat(rows).ToArray())
        Using New Dialogs(PickFile(fileName))
            form.CbSelectImportFile.PerformClick()
        End Using
        File.Delete(fileName)
        form.CboWEEnergiesColumnProperty.Text = "Property"
        form.CboWEEnergiesColumnUnit.Text = "Unit"
        form.CboWEEnergiesColumnPremiseID.Text = "Premise ID"
        form.CboWEEnergiesColumnCompare.Text = "Account Number"
        form.CboWEEnergiesColumnAccountStatus.Text = "Account Status"
        form.CboRentManagerAssetUDFPremiseID.SelectedValue = 31
        form.CboRentManagerAssetUDFCompare.SelectedValue = 32
        form.CboRentManagerUnitUDFPremiseID.SelectedValue = 21
        form.CboRentManagerUnitUDFCompare.SelectedValue = 22
        For Each row As DataGridViewRow In form.DgvAssetTypes.Rows
            row.Selected = assetTypeIDs.Contains(CInt(row.Cells("AssetTypeID").Value))
        Next
        form.CbCompare.PerformClick()
        Return form
    End Function

    <Fact>
    Public Sub CompareListsTheChangesThatUpdateWritesAndEmailSends()
        Using rm As New StandIn
            Dim form = Compare(rm, {1, 2}, "MAPLE,101,4400101,WE-1001,A", "MAPLE,102,4400102,WE-1002,A", "MAPLE,103,4400103,WE-1003,A",
                               "OAK,A1,4400201,WE-2001,A", "OAK,A2,4400202,WE-2002,A", "PINE,1,4400301,WE-3001,A", "PINE,2,4400302,WE-3002,A",
                               "MAPLE,WEAccount#9001,5500100,WE-9001,A", "OAK,WEAccount#9002,5500200,WE-9002,A")
            Assert.Equal("MAPLE 103 Carla Gomez WE-1003 ; OAK A2 Emma Brown WE-2002 WE-2099; OAK WEAccount#9002  WE-9002 WE-9099",
                         Lines(form.DgvDataChanged, "RMPropertyShortName", "RMUnitName", "RMTenantName", "WECompareValue", "RMCompareValue"))
            Assert.Equal("OAK 5500400", Lines(form.DgvMissingInWE, "RMPropertyShortName", "RMPremiseID"))
            Assert.Equal("Missing in Rent Manager (0)", form.TpMissingInRM.Text)

            form.DgvDataChanged.SelectAll()
            Using answered As New Dialogs(Sub(f)
                                              CType(f, EllaLin.FEnterText).TxText.Text = "ops@caldezoproperties.example"
                                              f.DialogResult = DialogResult.OK
                                          End Sub, Dialogs.Yes)
                form.TsmiEmailSelectedChanges.PerformClick()
                Assert.Contains("Email successfully sent", answered.Text)
            End Using
            Dim email = File.ReadAllText(Directory.GetFiles(rm.Outbox).Single())
            Assert.Contains("""ToAddresses"": ""ops@caldezoproperties.example""", email)
            Assert.Contains("Total Number of Changes: 3", email)
            Assert.Contains("<td>WE-2002</td>", email)

            Using New Dialogs(Dialogs.Yes)
                form.TsmiUpdateSelectedUDVsInRentManager.PerformClick()
            End Using
            Assert.Equal("Update Successful; Update Successful; Update Successful", Lines(form.DgvDataChanged, "UpdateStatus"))
            Dim value = Function(resource As String, field As Integer, parent As Integer) rm.Rows(resource).Single(Function(v) CInt(v("UserDefinedFieldID")) = field AndAlso CInt(v("ParentID")) = parent)("Value").ToString()
            Assert.Equal("WE-1003", value("Units/UserDefinedValues", 22, 3))
            Assert.Equal("WE-2002", value("Units/UserDefinedValues", 22, 6))
            Assert.Equal("WE-9002", value("Assets/UserDefinedValues", 32, 2))

            form.CbCompare.PerformClick()
            Assert.Equal("Data Changed (0)", form.TpDataChanged.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CompareLeavesOutClosedAccountsNonePremisesAndUnselectedAssetTypesAndMatchesPropertyRowsToAssets()
        Using rm As New StandIn
            Dim form = Compare(rm, {1}, "MAPLE,104,4400104,WE-1004,A", "PINE,1,4400301,WE-3999,F",
                               "PINE,WEAccount#9003,5500300,WE-9003,A", "OAK,WEAccount#9002,5500200,WE-9099,A")
            Assert.Equal(0, form.DgvDataChanged.Rows.Count)
            Assert.Equal("MAPLE 104; PINE WEAccount#9003", Lines(form.DgvMissingInRM, "WEPropertyShortName", "WEUnitName"))
            Assert.Equal("MAPLE  5500100; MAPLE 101 4400101; MAPLE 102 4400102; MAPLE 103 4400103; OAK A1 4400201; OAK A2 4400202; PINE 1 4400301; PINE 2 4400302",
                         Lines(form.DgvMissingInWE, "RMPropertyShortName", "RMUnitName", "RMPremiseID"))
        End Using
    End Sub

    ''' <summary>A vacant unit's change is listed without a tenant; a unit whose premise IDs differ is missing on both sides.</summary>
    <Fact>
    Public Sub CompareListsVacantUnitsAndUnitsWhosePremiseIDsDiffer()
        Using rm As New StandIn
            rm.Rows("OccupancyStatusHistory").RemoveAll(Function(o) CInt(o("UnitID")) = 5)
            Dim form = Compare(rm, {1}, "OAK,A1,4400201,WE-2999,A", "PINE,2,4400399,WE-3002,A")
            Assert.Equal("OAK A1  WE-2999 WE-2001", Lines(form.DgvDataChanged, "RMPropertyShortName", "RMUnitName", "RMTenantName", "WECompareValue", "RMCompareValue"))
            Assert.Equal("PINE 2 4400399", Lines(form.DgvMissingInRM, "WEPropertyShortName", "WEUnitName", "WEPremiseID"))
            Assert.Contains("PINE 2 4400302", Lines(form.DgvMissingInWE, "RMPropertyShortName", "RMUnitName", "RMPremiseID"))
        End Using
    End Sub
End Class
