' Models a unit record and wraps the unit calls made through RentManagerAPIHelper. These calls
' read units, tenants, leases, availability and user-defined values, and post history notes, unit
' edits and user-defined values. Most read methods build a REST path, fetch the JSON and pass the
' response through PFDataResponse.ProcessRMAPIError. They parse the JSON array into a DataTable,
' whose columns were added up front, only when ReturnCode is 0 and the body is non-empty. The
' availability path runs from three public overloads into one private method that runs a report
' and hands each result grid to a row builder, which queries MakeReady and ServiceManager per unit
' for work-order counts. The typed GetUnits and GetUserDefinedValues build their request from a
' filter object and return generic responses, and every method creates its own helper and keeps no
' state between calls.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Serves both as the unit record exchanged with the API and as the host of the API calls. Apart
''' from EditUnit, which sends the instance itself, the methods neither read nor change its
''' properties.
''' </summary>
Public Class Units
    Property UnitID As Integer
    Property PropertyID As Integer
    Property UnitTypeID As Integer
    Property Name As String
    ''' <summary>
    ''' Brackets are needed because Property is a Visual Basic keyword. The name matches the
    ''' Property embed that the typed GetUnits requests.
    ''' </summary>
    Property [Property] As Properties
    Property UnitType As UnitTypes
    Property CurrentUnitStatus As UnitStatuses
    ''' <summary>
    ''' Named after its element type. It pairs with the UnitStatuses field set and embed requested
    ''' in the typed GetUnits.
    ''' </summary>
    Property UnitStatuses As List(Of UnitStatuses)
    Property IsVacant As Boolean
    ''' <summary>
    ''' OccupancyStatusHistory and CurrentOccupancyStatus match the embed names that GetUnits asks
    ''' for when the corresponding Include flags are set.
    ''' </summary>
    Property OccupancyStatusHistory As List(Of OccupancyStatusModel)
    Property CurrentOccupancyStatus As OccupancyStatusModel
    ''' <summary>
    ''' Posts one history note for the unit whose ID is History.ParentID, not this instance's
    ''' UnitID, so the caller must set ParentID first. Unspecified zone handling writes the note's
    ''' dates without a time-zone offset. The returned response carries only the result of
    ''' ProcessRMAPIError, and no data is parsed.
    ''' </summary>
    Public Function AddUnitHistoryNote(RestURL As String, APIToken As String, History As History) As PFDataResponse
        Dim PFDR As New PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim RMresponse As RMAPIResponse
        Dim JSONSettings As New JsonSerializerSettings With {.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified}
        Dim Message As String = JsonConvert.SerializeObject(History, JSONSettings)
        Dim Rest As String = "/Units/" & History.ParentID.ToString & "/HistoryNotes"
        RMresponse = RMAPIHelper.PostRentManagerData(RestURL, APIToken, Rest, Message)

        PFDR.ProcessRMAPIError(RMresponse, False)
        Return PFDR
    End Function

    ''' <summary>
    ''' Overload for a property group. The group ID goes straight to the private worker together
    ''' with an empty property list.
    ''' </summary>
    Public Function GetUnitAvailability(RestURL As String, APIToken As String, ConnectionString As String, MaintenanceMakeReadyActionIDs As String, WhichMakeReadyActionIDsToUse As MakeReady.MakeReadyActionIDsToUse, PropertyGroupID As Integer) As PFDataResponse
        Return GetUnitAvailabilityForPropertyGroupOrProperties(RestURL, APIToken, ConnectionString, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse, PropertyGroupID, New List(Of Properties))
    End Function
    ''' <summary>
    ''' Overload for explicit properties. The -1 tells the worker there is no group, so the list
    ''' decides the filter, and an empty list falls through to an unfiltered report.
    ''' </summary>
    Public Function GetUnitAvailability(RestURL As String, APIToken As String, ConnectionString As String, MaintenanceMakeReadyActionIDs As String, WhichMakeReadyActionIDsToUse As MakeReady.MakeReadyActionIDsToUse, PropertyList As List(Of Properties)) As PFDataResponse
        Return GetUnitAvailabilityForPropertyGroupOrProperties(RestURL, APIToken, ConnectionString, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse, -1, PropertyList)
    End Function
    ''' <summary>
    ''' Overload with neither filter. The -1 and the empty list make the report run without
    ''' parameters.
    ''' </summary>
    Public Function GetUnitAvailability(RestURL As String, APIToken As String, ConnectionString As String, MaintenanceMakeReadyActionIDs As String, WhichMakeReadyActionIDsToUse As MakeReady.MakeReadyActionIDsToUse) As PFDataResponse
        Return GetUnitAvailabilityForPropertyGroupOrProperties(RestURL, APIToken, ConnectionString, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse, -1, New List(Of Properties))
    End Function

    ''' <summary>
    ''' Runs one report, then turns its grids into one DataTable of units grouped by vacancy and
    ''' pre-lease state, with work-order progress from each unit's latest make-ready. A group ID
    ''' other than -1 takes precedence over the property list, although no overload passes both. The
    ''' table is returned as ReturnDataAsDataTable whatever the API outcome, so callers must check
    ''' ReturnCode to tell an empty result from a failed call.
    ''' </summary>
    Private Function GetUnitAvailabilityForPropertyGroupOrProperties(RestURL As String, APIToken As String, ConnectionString As String, MaintenanceMakeReadyActionIDs As String, WhichMakeReadyActionIDsToUse As MakeReady.MakeReadyActionIDsToUse, PropertyGroupID As Integer, PropertyList As List(Of Properties)) As PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim Rest As String
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim AvailableUnits As New DataTable
        Rest = "/Reports/10/RunReport"
        ' For example, group 12 gives /Reports/10/RunReport?parameters=GroupID,12. With no group
        ' and a non-empty list, the PropertyIDs parameter wraps the string built by
        ' ConvertPropertyListToString in parentheses.
        If PropertyGroupID <> -1 Then
            Rest += "?parameters=GroupID," & PropertyGroupID
        Else
            If PropertyList.Count > 0 Then
                Rest += "?parameters=PropertyIDs,(" & Properties.ConvertPropertyListToString(PropertyList) & ")"
            End If
        End If

        RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, Rest)
        PFDR.ProcessRMAPIError(RMAPIResponse, False)

        ' The schema is built before the success check so callers always receive the same columns,
        ' even when the report failed and the table has no rows.
        AvailableUnits.Columns.Add("Group", Type.GetType("System.String"))
        AvailableUnits.Columns.Add("SortGroup", Type.GetType("System.Int32"))
        AvailableUnits.Columns.Add("CompleteWO", Type.GetType("System.Int32"))
        AvailableUnits.Columns.Add("TotalWO", Type.GetType("System.Int32"))
        AvailableUnits.Columns.Add("CompletePercent", Type.GetType("System.Decimal"))
        AvailableUnits.Columns.Add("Progress", Type.GetType("System.String"))
        AvailableUnits.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        AvailableUnits.Columns.Add("UnitID", Type.GetType("System.Int32"))
        AvailableUnits.Columns.Add("PropertyShortName", Type.GetType("System.String"))
        AvailableUnits.Columns.Add("Unit", Type.GetType("System.String"))
        AvailableUnits.Columns.Add("ExpectedMoveOutDate", Type.GetType("System.DateTime"))
        AvailableUnits.Columns.Add("MoveOutDate", Type.GetType("System.DateTime"))
        AvailableUnits.Columns.Add("MoveInDate", Type.GetType("System.DateTime"))
        AvailableUnits.Columns.Add("AvailableDate", Type.GetType("System.DateTime"))

        ' Only a zero ReturnCode with a non-empty body is parsed; otherwise the empty table goes
        ' back unchanged.
        If PFDR.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim JO As JObject
            Dim JA As JArray
            Dim Count As Integer
            ' The report body is a JSON object holding arrays named Grid1, Grid2 and so on. Each
            ' array is parsed on its own and passed with the vacant flag, pre-leased flag and sort
            ' group that label its rows. Rows are appended in call order, so the table holds
            ' groups 1, 1, 2, 2, 3, 4 in that sequence.
            JO = JObject.Parse(RMAPIResponse.ReturnData)
            JA = JArray.Parse(JO("Grid5").ToString)
            ' Grid5 and Grid7 both land in sort group 1, labelled Vacant & Pre-Leased.
            PopulateUnitAvailabilityDataRow(ConnectionString, RestURL, APIToken, AvailableUnits, JA, True, True, 1, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse)
            JA = JArray.Parse(JO("Grid7").ToString)
            PopulateUnitAvailabilityDataRow(ConnectionString, RestURL, APIToken, AvailableUnits, JA, True, True, 1, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse)
            ' Grid1 and Grid2 become sort group 2, labelled Vacant & Not Pre-Leased.
            For Count = 1 To 2
                JA = JArray.Parse(JO("Grid" & Count.ToString).ToString)
                PopulateUnitAvailabilityDataRow(ConnectionString, RestURL, APIToken, AvailableUnits, JA, True, False, 2, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse)
            Next
            ' Grid4 becomes sort group 3, labelled Occupied & Pre-Leased, and Grid3 becomes sort
            ' group 4, labelled Occupied & Not Pre-Leased.
            JA = JArray.Parse(JO("Grid4").ToString)
            PopulateUnitAvailabilityDataRow(ConnectionString, RestURL, APIToken, AvailableUnits, JA, False, True, 3, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse)
            JA = JArray.Parse(JO("Grid3").ToString)
            PopulateUnitAvailabilityDataRow(ConnectionString, RestURL, APIToken, AvailableUnits, JA, False, False, 4, MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse)
        End If
        PFDR.ReturnDataAsDataTable = AvailableUnits
        Return PFDR
    End Function

    ''' <summary>
    ''' Appends one row per element of Units to the caller's table and returns how many were
    ''' appended. Each row makes one make-ready lookup through the API. When that lookup finds a
    ''' single make-ready with a post ID, the row also runs one service-issue count query against
    ''' ConnectionString, so the cost grows with the number of units in the report.
    ''' </summary>
    Private Function PopulateUnitAvailabilityDataRow(ConnectionString As String, RestURL As String, APIToken As String, ByRef dt As DataTable, Units As JArray, Vacant As Boolean, PreLeased As Boolean, SortGroup As Integer, MaintenanceMakeReadyActionIDs As String, WhichMakeReadyActionIDsToUse As MakeReady.MakeReadyActionIDsToUse) As Object
        Dim dr As DataRow
        Dim RowCount As Integer
        Dim SDAL As New ServiceManager
        Dim MR As New MakeReady
        Dim MostRecentMakeReady As DataTable
        Dim ServiceCount As DataTable
        Dim JT As JToken
        For Each JT In Units
            dr = dt.NewRow
            dr.Item("SortGroup") = SortGroup
            ' Builds the label from the two flags; for example, Vacant True and PreLeased False
            ' gives Vacant & Not Pre-Leased.
            dr.Item("Group") = CStr(If(Vacant, "Vacant", "Occupied")) & " & " & CStr(If(PreLeased, "", "Not ")) & "Pre-Leased"
            ' The entityid and subentityid values fill PropertyID and UnitID. UnitID must be set
            ' here because the make-ready lookup below reads it back from the row.
            dr.Item("PropertyID") = JT("entityid")
            dr.Item("UnitID") = JT("subentityid")
            dr.Item("PropertyShortName") = JT("shortname")
            dr.Item("Unit") = JT("unitname")
            ' A missing key stores DBNull, so the date column stays empty for that unit.
            If IsNothing(JT("ExpectedMoveOutDate")) Then
                dr.Item("ExpectedMoveOutDate") = DBNull.Value
            Else
                dr.Item("ExpectedMoveOutDate") = JT("ExpectedMoveOutDate")
            End If
            If IsNothing(JT("moveoutdate")) Then
                dr.Item("MoveOutDate") = DBNull.Value
            Else
                dr.Item("MoveOutDate") = JT("moveoutdate")
            End If
            If IsNothing(JT("todate")) Then
                dr.Item("AvailableDate") = DBNull.Value
            Else
                ' The available date is one day after the report's todate. The value is converted
                ' to DateTime first so that DateAdd can add the day.
                dr.Item("AvailableDate") = DateAdd(DateInterval.Day, 1, Convert.ToDateTime(JT("todate")))
            End If
            ' Move-in dates are filled only for the pre-leased groups 1 and 3. The moveindate2
            ' value wins over moveindate1 when both exist, and the column stays DBNull for groups
            ' 2 and 4.
            If SortGroup = 1 Or SortGroup = 3 Then
                If IsNothing(JT("moveindate2")) Then
                    If IsNothing(JT("moveindate1")) Then
                        dr.Item("MoveInDate") = DBNull.Value
                    Else
                        dr.Item("MoveInDate") = JT("moveindate1")
                    End If
                Else
                    dr.Item("MoveInDate") = JT("moveindate2")
                End If
            End If

            ' Fetches the unit's latest make-ready. The work-order columns are filled only when
            ' exactly one row with a non-null MakeReadyPostID comes back; otherwise CompleteWO,
            ' TotalWO and CompletePercent stay DBNull.
            MostRecentMakeReady = MR.GetMostRecentMakeReadyForUnit(RestURL, APIToken, dr.Item("UnitID"), 3)
            If MostRecentMakeReady.Rows.Count = 1 AndAlso Not IsDBNull(MostRecentMakeReady(0).Item("MakeReadyPostID")) Then
                ' The make-ready action IDs and the choice of which set to use pass through
                ' unchanged from the public overloads.
                ServiceCount = SDAL.GetMaintenanceOpenAndTotalServiceIssueCountForMakeReadyUnit(ConnectionString, MostRecentMakeReady(0).Item("MakeReadyPostID"), MaintenanceMakeReadyActionIDs, WhichMakeReadyActionIDsToUse)

                ' Both counts are copied even when null, but the percentage is computed only when
                ' both are present.
                If ServiceCount.Rows.Count = 1 Then
                    dr.Item("CompleteWO") = ServiceCount(0).Item("Closed")
                    dr.Item("TotalWO") = ServiceCount(0).Item("Total")
                    If Not IsDBNull(ServiceCount(0).Item("Closed")) And Not IsDBNull(ServiceCount(0).Item("Total")) Then
                        ' A zero total gives 0 rather than dividing by zero. Otherwise the value
                        ' stored is a fraction, not a percentage; for example, 3 closed of 4 total
                        ' stores 0.75.
                        If ServiceCount(0).Item("Total") = 0 Then
                            dr.Item("CompletePercent") = 0
                        Else
                            dr.Item("CompletePercent") = ServiceCount(0).Item("Closed") / ServiceCount(0).Item("Total")
                        End If
                    End If
                End If
            End If
            ' RowCount counts only the rows added by this call, not the table's total, since dt
            ' may already hold rows from earlier grids.
            RowCount += 1
            dt.Rows.Add(dr)
        Next

        ' The count is returned as Object, and the callers in this class ignore it.
        Return RowCount

    End Function


    ''' <summary>
    ''' Returns UnitID, Name and PropertyID for one property's units, in the order the API returns
    ''' them. On an API error or an empty body the three-column table comes back empty.
    ''' </summary>
    Public Function GetUnitsForProperty(RestURL As String, APIToken As String, PropertyID As Integer) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim Rest As String
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim UnitInfo As New DataTable
        Rest = "/Units?fields=Name,PropertyID,UnitID&filters=PropertyID,eq," & PropertyID.ToString
        RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, Rest)

        PFDR.ProcessRMAPIError(RMAPIResponse, False)
        UnitInfo.Columns.Add("UnitID", Type.GetType("System.Int32"))
        UnitInfo.Columns.Add("Name", Type.GetType("System.String"))
        UnitInfo.Columns.Add("PropertyID", Type.GetType("System.Int32"))

        If PFDR.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim JA As JArray
            Dim JO As JObject
            JA = JArray.Parse(RMAPIResponse.ReturnData)
            Dim dr As DataRow

            For Each JO In JA
                dr = UnitInfo.NewRow
                dr.Item("UnitID") = JO("UnitID")
                dr.Item("Name") = JO("Name")
                dr.Item("PropertyID") = JO("PropertyID")
                UnitInfo.Rows.Add(dr)
            Next
        End If
        Return UnitInfo
    End Function

    ''' <summary>
    ''' Lists the units of the given properties with their property short name and first current
    ''' occupant, one row per unit.
    ''' </summary>
    Public Function GetUnitsAndTenantsForProperties(RestURL As String, APIToken As String, PropertyIDs As List(Of Properties)) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim Rest As String
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim TenantInfo As New DataTable
        Dim PropertyIDList As String = String.Empty
        ' Builds a comma-separated ID list; for example, properties 3 and 8 give 3,8 once the
        ' trailing comma is removed. An empty input leaves the list empty, so the filter reads
        ' PropertyID,in,().
        For Each Tenant In PropertyIDs
            PropertyIDList &= Tenant.PropertyID.ToString & ","
        Next
        If PropertyIDList.Length > 0 Then
            PropertyIDList = PropertyIDList.Remove(PropertyIDList.Length - 1)
        End If

        ' CurrentOccupants and Property are embedded so the short name and tenant names arrive in
        ' the same response. The fields list limits each embed to the values copied below.
        Rest = "/Units?filters=PropertyID,in,(" & PropertyIDList & ")&embeds=CurrentOccupants,Property&fields=CurrentOccupants.TenantID,CurrentOccupants.FirstName,CurrentOccupants.LastName,Name,PropertyID,UnitID,Property.ShortName"
        RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, Rest)

        PFDR.ProcessRMAPIError(RMAPIResponse, False)
        TenantInfo.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        TenantInfo.Columns.Add("ShortName", Type.GetType("System.String"))
        TenantInfo.Columns.Add("UnitID", Type.GetType("System.Int32"))
        TenantInfo.Columns.Add("Unit", Type.GetType("System.String"))
        TenantInfo.Columns.Add("TenantID", Type.GetType("System.Int32"))
        TenantInfo.Columns.Add("FirstName", Type.GetType("System.String"))
        TenantInfo.Columns.Add("LastName", Type.GetType("System.String"))
        TenantInfo.Columns.Add("FullName", Type.GetType("System.String"))

        If PFDR.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim JA As JArray
            Dim JO As JObject
            JA = JArray.Parse(RMAPIResponse.ReturnData)
            Dim JArrayNestedTenants As JArray
            Dim JOUnitOrNestedTenant As JObject
            Dim dr As DataRow
            Dim JONestedProperty As JObject
            For Each JO In JA
                dr = TenantInfo.NewRow
                dr.Item("PropertyID") = JO("PropertyID")
                dr.Item("UnitID") = JO("UnitID")
                dr.Item("Unit") = JO("Name")
                JONestedProperty = JO("Property")
                ' A Property object with no values stores an empty short name instead of leaving
                ' the column null.
                If JONestedProperty.HasValues Then
                    dr.Item("ShortName") = JONestedProperty("ShortName")
                Else
                    dr.Item("ShortName") = String.Empty
                End If

                JArrayNestedTenants = JO("CurrentOccupants")
                ' Only the first current occupant is used, so a unit with several occupants still
                ' yields one row. FullName is the last name, a comma and a space, then the first
                ' name.
                If JArrayNestedTenants.HasValues Then
                    JOUnitOrNestedTenant = JArrayNestedTenants(0)
                    dr.Item("TenantID") = JOUnitOrNestedTenant("TenantID")
                    dr.Item("FirstName") = JOUnitOrNestedTenant("FirstName")
                    dr.Item("LastName") = JOUnitOrNestedTenant("LastName")
                    dr.Item("FullName") = dr.Item("LastName") & ", " & dr.Item("FirstName")
                Else
                    ' Units with no occupant get TenantID -1 and empty name strings, so every
                    ' column is set.
                    dr.Item("TenantID") = -1
                    dr.Item("FirstName") = String.Empty
                    dr.Item("LastName") = String.Empty
                    dr.Item("FullName") = String.Empty
                End If

                TenantInfo.Rows.Add(dr)
            Next
        End If
        Return TenantInfo
    End Function

    ''' <summary>
    ''' Lists the units on the tenant's leases with a display label, sorted by property short name
    ''' and then unit name. With ActiveOnly, which is the default, a second filter clause compares
    ''' MoveOutDate to today's date in yyyy-MM-dd form, joined to the first clause by a semicolon.
    ''' </summary>
    Public Function GetUnitsForTenant(RestURL As String, APIToken As String, TenantID As Integer, Optional ActiveOnly As Boolean = True) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim Rest As String
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim UnitInfo As New DataTable()
        Dim dv As DataView

        Rest = "/Leases/Search?embeds=Property,Unit&filterExpression=TenantID,eq," & TenantID.ToString & If(ActiveOnly = True, ";MoveOutDate,gen," & Today.ToString("yyyy-MM-dd"), String.Empty) & "&fields=PropertyID,UnitID,Unit.Name,Property.Shortname"

        RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, Rest)

        PFDR.ProcessRMAPIError(RMAPIResponse, False)
        UnitInfo.Columns.Add("UnitID", Type.GetType("System.Int32"))
        UnitInfo.Columns.Add("Unit", Type.GetType("System.String"))
        UnitInfo.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        UnitInfo.Columns.Add("ShortName", Type.GetType("System.String"))
        UnitInfo.Columns.Add("PropertyUnit", Type.GetType("System.String"))

        If PFDR.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim JA As JArray
            Dim JO As JObject
            JA = JArray.Parse(RMAPIResponse.ReturnData)
            Dim dr As DataRow
            For Each JO In JA
                dr = UnitInfo.NewRow
                dr.Item("UnitID") = JO("UnitID")
                ' Unit and property names come from the embedded Unit and Property objects.
                ' PropertyUnit combines them; for example, unit 101 in property OAK gives 101
                ' (OAK).
                dr.Item("Unit") = JO("Unit")("Name")
                dr.Item("PropertyID") = JO("PropertyID")
                dr.Item("ShortName") = JO("Property")("ShortName")
                dr.Item("PropertyUnit") = JO("Unit")("Name").ToString & " (" & JO("Property")("ShortName").ToString & ")"
                UnitInfo.Rows.Add(dr)
            Next
        End If
        ' Sorting through a DataView and ToTable returns a new, sorted table, and the unsorted
        ' UnitInfo is not returned.
        dv = New DataView(UnitInfo)
        dv.Sort = "ShortName,Unit"
        Return dv.ToTable
    End Function
    ''' <summary>
    ''' Same shape as GetUnitsForTenant plus a LeaseID column. It filters on one lease with no
    ''' move-out condition, so it returns that lease's unit rows whatever their dates.
    ''' </summary>
    Public Function GetUnitsForLease(RestURL As String, APIToken As String, LeaseID As Integer) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim Rest As String
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim UnitInfo As New DataTable()
        Dim dv As DataView

        Rest = "/Leases/Search?embeds=Property,Unit&filterExpression=LeaseID,eq," & LeaseID.ToString & "&fields=PropertyID,UnitID,Unit.Name,Property.Shortname,LeaseID"

        RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, Rest)

        PFDR.ProcessRMAPIError(RMAPIResponse, False)
        UnitInfo.Columns.Add("UnitID", Type.GetType("System.Int32"))
        UnitInfo.Columns.Add("Unit", Type.GetType("System.String"))
        UnitInfo.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        UnitInfo.Columns.Add("ShortName", Type.GetType("System.String"))
        UnitInfo.Columns.Add("PropertyUnit", Type.GetType("System.String"))
        UnitInfo.Columns.Add("LeaseID", Type.GetType("System.Int32"))

        If PFDR.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim JA As JArray
            Dim JO As JObject
            JA = JArray.Parse(RMAPIResponse.ReturnData)
            Dim dr As DataRow
            For Each JO In JA
                dr = UnitInfo.NewRow
                dr.Item("UnitID") = JO("UnitID")
                dr.Item("Unit") = JO("Unit")("Name")
                dr.Item("PropertyID") = JO("PropertyID")
                dr.Item("ShortName") = JO("Property")("ShortName")
                dr.Item("PropertyUnit") = JO("Unit")("Name").ToString & " (" & JO("Property")("ShortName").ToString & ")"
                dr.Item("LeaseID") = JO("LeaseID")
                UnitInfo.Rows.Add(dr)
            Next
        End If
        dv = New DataView(UnitInfo)
        dv.Sort = "ShortName,Unit"
        Return dv.ToTable
    End Function
    ''' <summary>
    ''' Returns every unit with its property short name and a unit-plus-short-name label, sorted by
    ''' short name and then unit. By default only units of active properties are requested; passing
    ''' False drops the filterExpression entirely.
    ''' </summary>
    Public Function GetUnits(RestURL As String, APIToken As String, Optional ActivePropertiesOnly As Boolean = True) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim Rest As String
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim UnitInfo As New DataTable()
        Dim dv As DataView

        Rest = "/Units/Search?embeds=Property" & If(ActivePropertiesOnly, "&filterExpression=Property.IsActive,eq,true", String.Empty) & "&fields=Name,PropertyID,UnitID,Property.Shortname"

        RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, Rest)

        PFDR.ProcessRMAPIError(RMAPIResponse, False)
        UnitInfo.Columns.Add("UnitID", Type.GetType("System.Int32"))
        UnitInfo.Columns.Add("Unit", Type.GetType("System.String"))
        UnitInfo.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        UnitInfo.Columns.Add("ShortName", Type.GetType("System.String"))
        UnitInfo.Columns.Add("PropertyUnit", Type.GetType("System.String"))

        If PFDR.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim JA As JArray
            Dim JO As JObject
            JA = JArray.Parse(RMAPIResponse.ReturnData)
            Dim dr As DataRow
            For Each JO In JA
                dr = UnitInfo.NewRow
                dr.Item("UnitID") = JO("UnitID")
                ' Here the unit name is the top-level Name field, since this call searches Units
                ' rather than Leases.
                dr.Item("Unit") = JO("Name")
                dr.Item("PropertyID") = JO("PropertyID")
                dr.Item("ShortName") = JO("Property")("ShortName")
                dr.Item("PropertyUnit") = JO("Name").ToString & " (" & JO("Property")("ShortName").ToString & ")"
                UnitInfo.Rows.Add(dr)
            Next
        End If
        dv = New DataView(UnitInfo)
        dv.Sort = "ShortName,Unit"
        Return dv.ToTable
    End Function

    ''' <summary>
    ''' Typed search that builds a filter expression, field list and embed list from the filter
    ''' object and posts them as a GetOptionsModel, returning deserialized Units. Filter must not be
    ''' Nothing, since its members are read directly.
    ''' </summary>
    Public Function GetUnits(RestURL As String, APIToken As String, Filter As UnitFilterParms) As PFDataResponse(Of Units)
        Dim Embeds As String
        Dim FilterCriteria As String = String.Empty
        Dim UnitIDList As String = String.Empty
        ' Each clause ends in a semicolon, and the final one is trimmed. For example, PropertyIDs
        ' 1 and 2 with IsPropertyActive True gives PropertyID,in,(1,2);Property.IsActive,eq,True.
        If Filter.UnitIDs IsNot Nothing AndAlso Filter.UnitIDs.Count > 0 Then
            UnitIDList = "UnitID,in,(" & String.Join(",", Filter.UnitIDs.Select(Function(x) x.ToString).ToArray()) & ");"
        End If
        Dim PropertyIDList As String = String.Empty
        If Filter.PropertyIDs IsNot Nothing AndAlso Filter.PropertyIDs.Count > 0 Then
            PropertyIDList = "PropertyID,in,(" & String.Join(",", Filter.PropertyIDs.Select(Function(x) x.ToString).ToArray()) & ");"
        End If
        Dim IsOtherRentableItemFilter As String = String.Empty
        ' Nullable filters add a clause only when set. Nothing means no condition, while False
        ' filters for the false case; the Boolean is written as True or False.
        If Not IsNothing(Filter.IsOtherRentableItem) Then
            IsOtherRentableItemFilter = "UnitType.IsOtherRentableItem,eq," & Filter.IsOtherRentableItem.ToString & ";"
        End If
        Dim IsPropertyActiveFilter As String = String.Empty
        If Not IsNothing(Filter.IsPropertyActive) Then
            IsPropertyActiveFilter = "Property.IsActive,eq," & Filter.IsPropertyActive.ToString & ";"
        End If
        Dim HasCurrentStatusFilter As String = String.Empty
        If Not IsNothing(Filter.HasCurrentStatus) Then
            HasCurrentStatusFilter = "CurrentUnitStatus,hv," & Filter.HasCurrentStatus.ToString & ";"
        End If
        Dim HasCurrentOccupancyStatusFilter As String = String.Empty
        If Not IsNothing(Filter.HasCurrentOccupancyStatus) Then
            HasCurrentOccupancyStatusFilter = "CurrentOccupancyStatus,hv," & Filter.HasCurrentOccupancyStatus.ToString & ";"
        End If

        ' Clauses are joined in a fixed order, with UnitIDs last, whichever of them were set. With
        ' none set the expression is empty.
        FilterCriteria = (PropertyIDList & IsOtherRentableItemFilter & IsPropertyActiveFilter &
        HasCurrentStatusFilter & HasCurrentOccupancyStatusFilter & UnitIDList).TrimEnd(";")

        ' The base fields are always requested, and each Include flag appends its field set here
        ' and its embed below. The two lists must be changed together so that every requested
        ' nested field has a matching embed. The trailing comma is trimmed.
        Dim RestFields As String = ("UnitID,Name,PropertyID,UnitTypeID,SortOrder,IsVacant," &
            If(Filter.IncludePropertyInfo, "Property(Name,ShortName,IsActive,PropertyType),", String.Empty) &
            If(Filter.IncludeCurrentUnitStatusInfo, "CurrentUnitStatus(UnitStatusID,UnitStatusTypeID,FromDate,ToDate),", String.Empty) &
            If(Filter.IncludeCurrentUnitStatusTypeInfo, "CurrentUnitStatus.UnitStatusType.UnitStatusTypeID,CurrentUnitStatus.UnitStatusType.Name,CurrentUnitStatus.UnitStatusType.IsVacant,CurrentUnitStatus.UnitStatusType.IsAvailable,", String.Empty) &
            If(Filter.IncludeUnitStatusesInfo, "UnitStatuses(UnitStatusID,UnitStatusTypeID,FromDate,ToDate),", String.Empty) &
            If(Filter.IncludeUnitTypeInfo, "UnitType(Name,IsOtherRentableItem),", String.Empty) &
            If(Filter.IncludeCurrentOccupancyStatusInfo, "CurrentOccupancyStatus,", String.Empty) &
            If(Filter.IncludeCurrentOccupantsInfo, "CurrentOccupants,", String.Empty) &
            If(Filter.IncludeOccupancyStatusHistoryInfo, "OccupancyStatusHistory,", String.Empty) &
            If(Filter.IncludeAddresses, "Addresses(AddressID,AddressTypeID,Address,Street,City,State,PostalCode,IsPrimary,ParentID,ParentType),", String.Empty)).TrimEnd(",")

        Embeds = (If(Filter.IncludePropertyInfo, "Property,", String.Empty) &
            If(Filter.IncludeCurrentUnitStatusInfo, "CurrentUnitStatus,", String.Empty) &
            If(Filter.IncludeCurrentUnitStatusTypeInfo, "CurrentUnitStatus.UnitStatusType,", String.Empty) &
            If(Filter.IncludeUnitStatusesInfo, "UnitStatuses,", String.Empty) &
            If(Filter.IncludeUnitTypeInfo, "UnitType,", String.Empty) &
            If(Filter.IncludeCurrentOccupancyStatusInfo, "CurrentOccupancyStatus,", String.Empty) &
            If(Filter.IncludeCurrentOccupantsInfo, "CurrentOccupants,", String.Empty) &
            If(Filter.IncludeOccupancyStatusHistoryInfo, "OccupancyStatusHistory,", String.Empty) &
            If(Filter.IncludeAddresses, "Addresses,", String.Empty)).TrimEnd(",")

        Dim Rest As String = "/Units/Search"
        ' Paging values of -1 are sent as they are; GetUnitsForPropertiesAndIsOtherRentableItem
        ' uses the same values as its defaults.
        Dim GetOptions = New RentManagerAPIHelper.GetOptionsModel With
        {
            .Embeds = Embeds,
            .FilterExpression = FilterCriteria,
            .Fields = RestFields,
            .PageNumber = -1,
            .PageSize = -1
        }
        Dim RMAPIHelper As New RentManagerAPIHelper
        ' The generic PostRentManagerData returns the typed response directly, so there is no
        ' ProcessRMAPIError or DataTable step here.
        Return RMAPIHelper.PostRentManagerData(Of Units)(RestURL, APIToken, Rest, GetOptions)
    End Function

    ''' <summary>
    ''' Returns the API response wrapped in a PFDataResponse without parsing it into a table.
    ''' </summary>
    Public Function GetUnitsForPropertiesAndIsOtherRentableItem(RestURL As String, APIToken As String, PropertyList As List(Of Properties), IsOtherRentableItem As Boolean, Optional PageNumber As Integer = -1, Optional PageSize As Integer = -1) As PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim Rest As String
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim UnitInfo As New DataTable()

        ' The query string repeats the IsOtherRentableItem filter and asks for a page size of
        ' 5000. The posted body carries the full filter with the property list and the caller's
        ' paging.
        Rest = "/Units/Search?filterExpression=UnitType.IsOtherRentableItem,eq," & IsOtherRentableItem.ToString & "&fields=Name,PropertyID,UnitID,UnitTypeID" & "&PageSize=5000"

        'Changed to PostRentManagerData because there can be a lot of properties and the filter gets too long for GetRentManagerData, leading to the error 'HTTP Request is too long (-8)'
        Dim RMGetOptions = New RentManagerAPIHelper.GetOptionsModel
        ' For example, IsOtherRentableItem False gives
        ' UnitType.IsOtherRentableItem,eq,False;PropertyID,in,( followed by the
        ' ConvertPropertyListToString result and a closing parenthesis.
        RMGetOptions.FilterExpression = "UnitType.IsOtherRentableItem,eq," & IsOtherRentableItem.ToString & ";PropertyID,in,(" & Properties.ConvertPropertyListToString(PropertyList) & ")"
        RMGetOptions.Fields = "Name,PropertyID,UnitID,UnitTypeID"
        RMGetOptions.PageNumber = PageNumber
        RMGetOptions.PageSize = PageSize
        Dim Message As String = JsonConvert.SerializeObject(RMGetOptions)
        RMAPIResponse = RMAPIHelper.PostRentManagerData(RestURL, APIToken, Rest, Message)

        PFDR.ProcessRMAPIError(RMAPIResponse, False)
        Return PFDR
    End Function

    ''' <summary>
    ''' Posts this whole instance as JSON, with FieldsToSave passed as the fields query parameter.
    ''' Nested members such as Property or the status lists are serialized too when they are set.
    ''' </summary>
    Public Function EditUnit(RestURL As String, APIToken As String, FieldsToSave As String) As PFDataResponse
        Dim PFDR As New PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim RMresponse As RMAPIResponse
        Dim Message As String = JsonConvert.SerializeObject(Me)
        Dim Rest As String = "/Units?fields=" & FieldsToSave
        RMresponse = RMAPIHelper.PostRentManagerData(RestURL, APIToken, Rest, Message)

        PFDR.ProcessRMAPIError(RMresponse, False)
        Return PFDR
    End Function


    ''' <summary>
    ''' Flat shape that carries the property name beside the unit fields rather than a nested
    ''' property object.
    ''' </summary>
    Public Class UnitsFlattenedModel
        Property UnitID As Integer
        Property Name As String
        Property PropertyID As Integer
        Property PropertyName As String
        Property UnitTypeID As Integer
    End Class

    ''' <summary>
    ''' One entry of a unit's occupancy data, typed by OccupancyType. EndDate is its only nullable
    ''' date.
    ''' </summary>
    Public Class OccupancyStatusModel
        Property UnitID As Integer
        Property TenantID As Integer
        Property ProspectID As Integer
        Property UnitStatusID As Integer
        Property OccupancyType As eOccupancyType
        Property StartDate As Date
        Property EndDate As Date?
        Property ExpectedMoveOutDate As Date
        Property NoticeDate As Date
    End Class

    ''' <summary>
    ''' Input for the typed GetUnits. The lists and nullable members narrow the search when set, and
    ''' the Include flags add fields and embeds. The flags default to False, so a new instance
    ''' requests only the base fields.
    ''' </summary>
    Public Class UnitFilterParms
        Property UnitIDs As List(Of Integer)
        Property PropertyIDs As List(Of Integer)
        Property IsOtherRentableItem As Boolean?
        Property IsPropertyActive As Boolean?
        Property HasCurrentStatus As Boolean?
        Property HasCurrentOccupancyStatus As Boolean?
        Property IncludeAddresses As Boolean
        Property IncludePropertyInfo As Boolean
        Property IncludeCurrentUnitStatusInfo As Boolean
        Property IncludeCurrentUnitStatusTypeInfo As Boolean
        Property IncludeUnitStatusesInfo As Boolean
        Property IncludeUnitTypeInfo As Boolean
        Property IncludeCurrentOccupancyStatusInfo As Boolean
        Property IncludeCurrentOccupantsInfo As Boolean
        Property IncludeOccupancyStatusHistoryInfo As Boolean
    End Class

    ''' <summary>
    ''' Values run in threes (past, current, future) for unit statuses, occupants and prospect
    ''' reservations in turn, and 0 means unset.
    ''' </summary>
    Public Enum eOccupancyType As Integer
        NotSet = 0
        PastUnitStatus = 1
        CurrentUnitStatus = 2
        FutureUnitStatus = 3
        PastOccupant = 4
        CurrentOccupant = 5
        FutureOccupant = 6
        PastProspectReservation = 7
        CurrentProspectReservation = 8
        FutureProspectReservation = 9
    End Enum

    ''' <summary>
    ''' Reads unit user-defined values with a GET, filtering by unit and field IDs and optionally
    ''' embedding the unit's ID and name.
    ''' </summary>
    Public Function GetUserDefinedValues(RestURL As String, APIToken As String, Filter As UserDefinedFields.GetUserDefinedValueParms) As PFDataResponse(Of UserDefinedFields.UserDefinedValue)
        Dim Rest As String
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim PropertyIDsList As String = String.Empty
        Dim UnitIDsList As String = String.Empty
        ' For example, UnitIDs 5 and 9 with field ID 2 gives
        ' Unit.UnitID,in,(5,9);UserDefinedFieldID,in,(2) after the last semicolon is trimmed.
        If Filter.UnitIDs IsNot Nothing AndAlso Filter.UnitIDs.Count > 0 Then
            UnitIDsList = "Unit.UnitID,in,(" & String.Join(",", Filter.UnitIDs.Select(Function(x) x.ToString).ToArray()) & ");"
        End If
        Dim UserDefinedFieldIDsList As String = String.Empty
        If Filter.UserDefinedFieldIDs IsNot Nothing AndAlso Filter.UserDefinedFieldIDs.Count > 0 Then
            UserDefinedFieldIDsList = "UserDefinedFieldID,in,(" & String.Join(",", Filter.UserDefinedFieldIDs.Select(Function(x) x.ToString).ToArray()) & ");"
        End If
        Dim FilterCriteria As String = (PropertyIDsList & UnitIDsList & UserDefinedFieldIDsList).TrimEnd(";")
        Dim Fields As String = "UserDefinedValueID,UserDefinedFieldID,ParentID,Name,Value," & If(Filter.IncludeUnitInfo, "Unit(UnitID,Name),", String.Empty)
        Dim Embeds As String = If(Filter.IncludeUnitInfo, "Unit,", String.Empty)

        Dim Fields2 As String = Fields.TrimEnd(",")
        Dim Embeds2 As String = Embeds.TrimEnd(",")
        ' The filters and embeds parameters are added only when non-empty, so with no IDs every
        ' value is requested.
        Rest = "/Units/UserDefinedValues" & "?fields=" & Fields2 & If(FilterCriteria.Length > 0, "&filters=" & FilterCriteria, String.Empty) & If(Embeds2.Length > 0, "&embeds=" & Embeds2, String.Empty)
        Return RMAPIHelper.GetRentManagerData(Of UserDefinedFields.UserDefinedValue)(RestURL, APIToken, Rest)
    End Function

    ''' <summary>
    ''' Joins unit IDs with commas; for example, units 5 and 9 give 5,9. An empty list returns an
    ''' empty string.
    ''' </summary>
    Public Shared Function ConvertUnitListToString(UnitList As List(Of Units)) As String
        Dim UnitIDList As String = String.Empty
        For Each Unit In UnitList
            UnitIDList &= Unit.UnitID.ToString & ","
        Next
        If UnitIDList.Length > 0 Then
            UnitIDList = UnitIDList.TrimEnd(CChar(","))
        End If
        Return UnitIDList
    End Function

    ''' <summary>
    ''' Posts the whole list as one JSON array in a single request. The result reflects only the
    ''' error processing, and no data is parsed.
    ''' </summary>
    Public Function SetUserDefinedValues(RestURL As String, APIToken As String, UDVs As List(Of UserDefinedFields.UserDefinedValue)) As PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim RMAPIResponse As RMAPIResponse
        Dim PFDR As New PFDataResponse
        Dim Rest As String = "/Units/UserDefinedValues"

        Dim Message As String = JsonConvert.SerializeObject(UDVs)
        RMAPIResponse = RMAPIHelper.PostRentManagerData(RestURL, APIToken, Rest, Message)

        PFDR.ProcessRMAPIError(RMAPIResponse, False)
        Return PFDR
    End Function
End Class
