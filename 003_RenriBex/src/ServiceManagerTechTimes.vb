' Reads service-issue technician time for reports, and reads, edits and deletes single time
' entries through a REST API. Each reporting function builds one SQL string from its arguments,
' runs it through MySQLHelper.GetDataTable and returns the DataTable. Two of these functions then
' add Percent and Amount columns in code, which spread a supervision dollar total by each row's
' share of tech hours. The owner queries split each entry's hours by the owning contract's
' Percentage, and each ServiceIssue or PropertyUnit variant repeats its owner query at issue level
' for one owner. DeleteTechTime and EditTechTime act on the current instance's own properties,
' while GetTechTimes turns a GetTechTimesParameters object into a filter, field list and embeds
' for a search through RentManagerAPIHelper.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports RenriBex.IxbeTixCoreData
''' <summary>
''' An instance holds one tech time record. EditTechTime serializes the whole object and
''' DeleteTechTime reads its ServiceManagerTechTimeID, so set those properties before calling them.
''' The query functions use only their arguments and ignore instance state.
''' </summary>
Public Class ServiceManagerTechTimes
    Public Property ServiceManagerTechTimeID As Integer
    Public Property ServiceManagerIssueID As Integer
    Public Property UserID As Integer
    Public Property CheckInTime As Date
    Public Property CheckOutTime As Date
    Public Property Hours As Decimal
    Public Property Comment As String
    Public Property TechUserID As Integer
    ''' <summary>
    ''' GetTechTimes requests this nested object, and ServiceManagerIssue below, only when the
    ''' matching Include flag in GetTechTimesParameters is set.
    ''' </summary>
    Public Property TechUser As Users
    Public Property ServiceManagerIssue As ServiceManager

    ''' <summary>
    ''' Totals billable hours and dollars per vendor account. UDV2 supplies each user's bill rate
    ''' and UDV3 the vendor account the user belongs to, each picked by the field ID passed in, so
    ''' users lacking either value drop out through the inner joins. The start test compares the raw
    ''' CheckInTime with midnight of StartDate, and the end test casts CheckOutTime to a date, so
    ''' all of EndDate counts. Example: 3 hours at a rate of 42.50 add 127.50 to that vendor's
    ''' Amount.
    ''' </summary>
    Public Function GetTechTimesForDateRangeByVendor(ByVal ConnectionString As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal UserUDFIDBillRate As Decimal, ByVal UserUDFIDVendorID As Integer, ByVal PropertyManagementCompanyVendorID As Integer) As DataTable
        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        SQL = "SELECT A.AccountID as VendorID," & _
        " A.Name as Vendor," & _
        " sum(TT.Hours) as Hours," & _
        " sum(Cast(UDV2.UDFValue * TT.Hours as Decimal(7,2))) AS Amount" & _
        " From ServiceManagerTechTimes TT " & _
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
        " INNER Join Users U ON TT.UserID = U.UserID" & _
        " INNER Join UserDefinedValues UDV2 ON U.UserID = UDV2.EntityKeyID" & _
        " INNER Join UserDefinedValues UDV3 ON U.UserID = UDV3.EntityKeyID" & _
        " INNER Join Accounts A ON UDV3.UDFValue = A.AccountID" & _
        " WHERE TT.CheckInTime >= '" & StartDate.ToString("yyyy-MM-dd") & "'" & _
        " And Cast(TT.CheckOutTime As Date) <= '" & EndDate.ToString("yyyy-MM-dd") & "'" & _
        " And UDV2.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() & _
        " And UDV3.UserDefinedFieldID = " & UserUDFIDVendorID.ToString() & _
        " And A.AccountID <> " & PropertyManagementCompanyVendorID.ToString() & _
        " GROUP BY A.AccountID, A.NAME" & _
        " ORDER BY A.Name "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' Breaks one vendor's time down per user, property, unit and issue, with the same rate, vendor
    ''' and date rules as the per-vendor total. The Amount here sums first and casts afterward. Two
    ''' entries worth 10.004 each therefore give 20.01, where the per-vendor query, which rounds
    ''' each entry, gives 20.00. The left join to SubEntities keeps issues with no unit, and their
    ''' UnitID and Unit come back null.
    ''' </summary>
    Public Function GetTechTimesForDateRangeAndVendor(ByVal ConnectionString As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal VendorID As Integer, ByVal UserUDFIDBillRate As Decimal, ByVal UserUDFIDVendorID As Integer, ByVal PropertyManagementCompanyVendorID As Integer) As DataTable

        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        SQL = "SELECT A.AccountID as VendorID," & _
            " V.Is1099," & _
            " U.UserID," & _
            " U.UserName AS User," & _
            " E.EntityID as PropertyID," & _
            " E.ShortName AS Property," & _
            " s.SubEntityID as UnitID," & _
            " s.NAME As Unit," & _
            " I.ServiceManagerIssueID," & _
            " I.Title As Issue," & _
            " I.ServiceManagerCategoryID," & _
            " sum(TT.Hours) As Hours," & _
            " Cast(sum(UDV2.UDFValue * TT.Hours) as Decimal(7,2)) As Amount" & _
            " From ServiceManagerTechTimes TT" & _
            " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
            " INNER Join Users U ON TT.UserID = U.UserID" & _
            " INNER Join UserDefinedValues UDV2 ON U.UserID = UDV2.EntityKeyID" & _
            " INNER Join UserDefinedValues UDV3 ON U.UserID = UDV3.EntityKeyID" & _
            " INNER Join Accounts A ON UDV3.UDFValue = A.AccountID" & _
            " INNER Join Vendors V ON A.AccountID = V.VendorID" & _
            " INNER Join Entities E ON E.EntityID = I.EntityID" & _
            " Left OUTER JOIN SubEntities S ON S.SubentityID = I.SubEntityID" & _
            " WHERE TT.CheckInTime >= '" & StartDate.ToString("yyyy-MM-dd") & "'" & _
            " And Cast(TT.CheckOutTime As Date) <= '" & EndDate.ToString("yyyy-MM-dd") & "'" & _
            " AND A.AccountID = " & VendorID.ToString() & _
            " And UDV2.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() & _
            " And UDV3.UserDefinedFieldID = " & UserUDFIDVendorID.ToString() & _
            " And A.AccountID <> " & PropertyManagementCompanyVendorID.ToString() & _
            " Group By A.AccountID, U.UserID, U.UserName, E.EntityID, E.ShortName, s.SubEntityID, s.NAME, I.ServiceManagerIssueID, I.Title" & _
            " ORDER BY U.UserName, E.ShortName, s.Name "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' Prices time on issues in one category with each user's pay-rate field, and applies no vendor
    ''' filter. Both ends of the range use Date(), so entries on FromDate and on ToDate count
    ''' whatever their time of day. Users with no value for that field are dropped by the inner
    ''' join.
    ''' </summary>
    Public Function GetMaintenanceSupervisionTimeForDateRange(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal MaintenanceSupervisionCategoryID As Integer, ByVal VendorPayRateUDFID As Integer) As DataTable

        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        SQL = "SELECT U.UserName," & _
        " I.ServiceManagerIssueID," & _
        " I.Title," & _
        " SUM(TT.Hours) AS Hours," & _
        " Cast(SUM(TT.Hours * UDV.UDFValue) as Decimal(7,2)) AS Amount" & _
        " From ServiceManagerTechTimes TT" & _
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
        " INNER Join Users U ON TT.UserID = U.UserID" & _
        " INNER Join UserDefinedValues UDV ON UDV.EntityKeyID = U.UserID" & _
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" & _
        " And Date(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" & _
        " And I.ServiceManagerCategoryID = " & MaintenanceSupervisionCategoryID.ToString() & _
        " And UDV.UserDefinedFieldID = " & VendorPayRateUDFID.ToString() & _
        " GROUP BY U.UserName, I.ServiceManagerIssueID, I.Title "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function


    ''' <summary>
    ''' Spreads a supervision dollar total over owners in proportion to their share of maintenance
    ''' tech hours. The SQL counts only users holding the given role, skips the management company's
    ''' own property, and uses a contract only while ContractTo is null or falls on or after the
    ''' entry's check-in date.
    ''' </summary>
    Public Function GetMaintenanceTechTimeByOwnerForDateRange(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal TotalMaintenanceSupervisionDollars As Decimal, ByVal MaintenanceTechRoleID As Integer, ByVal PropertyManagementPropertyID As Integer) As DataTable

        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        Dim DataStructureHelpObj As New DataStructureHelper
        Dim Percent As Decimal
        Dim TotalTechTimeHours As Decimal

        SQL = "SELECT OC.OwnerID," & _
        " A.NAME AS Owner," & _
        " SUM(OC.Percentage / 100 * TT.Hours) AS Hours" & _
        " From ServiceManagerTechTimes TT" & _
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
        " INNER Join UserRoles UR ON TT.UserID = UR.UserID" & _
        " INNER Join OwnerContracts OC ON I.EntityID = OC.PropertyID" & _
        " INNER Join Accounts A ON OC.OwnerID = A.AccountID" & _
        " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" & _
        " Left OUTER JOIN SubEntities SE ON I.SubEntityID = SE.SubEntityID" & _
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" & _
        " And Date(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" & _
        " And UR.RoleID = " & MaintenanceTechRoleID.ToString() & _
        " And I.EntityID <> " & PropertyManagementPropertyID.ToString() & _
        " AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(TT.CheckInTime))" & _
        " GROUP BY OC.OwnerID" & _
        " ORDER BY A.Name "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        ' These columns are computed in code after the query, so they are added to the returned
        ' table before the loop fills them.
        ReturnTable.Columns.Add("Percent", Type.GetType("System.Decimal"))
        ReturnTable.Columns.Add("Amount", Type.GetType("System.Decimal"))

        ' The divisor is the sum of Hours over every owner row in this result. Each Percent is
        ' therefore a share of all tech hours in the range, and the shares add up to 1.
        TotalTechTimeHours = DataStructureHelpObj.GetColumnSum(ReturnTable, "Hours")
        For Each OwnerTechTimeRow In ReturnTable.Rows
            ' Example: owners with 6 and 4 hours against a total of 10 get 0.6 and 0.4. With
            ' 500.00 of supervision dollars they receive 300.00 and 200.00. An empty result skips
            ' the loop and returns the table with the added columns empty.
            Percent = OwnerTechTimeRow("Hours") / TotalTechTimeHours
            OwnerTechTimeRow("Percent") = Percent
            ' Each amount is rounded on its own. Three owners with a third each of 100.00 get
            ' 33.33 apiece, which totals 99.99.
            OwnerTechTimeRow("Amount") = Math.Round(Percent * TotalMaintenanceSupervisionDollars, 2)
        Next


        Return ReturnTable

    End Function

    ''' <summary>
    ''' Issue-level detail for one owner, with the same role, property, date and contract filters as
    ''' the owner allocation plus the OwnerID test. Unlike the owner method, the divisor is the
    ''' caller's TotalMaintenanceTechHours rather than a sum of this table. Passing the all-owner
    ''' hour total makes the issue amounts add up to that owner's allocated amount.
    ''' </summary>
    Public Function GetMaintenanceTechTimeByPropertyUnitForDateRangeAndOwner(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal OwnerID As Integer, ByVal TotalMaintenanceSupervisionDollars As Decimal, ByVal TotalMaintenanceTechHours As Decimal, ByVal MaintenanceTechRoleID As Integer, ByVal PropertyManagementCompanyPropertyID As Integer) As DataTable

        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        Dim DataStructureHelpObj As New DataStructureHelper
        Dim Percent As Decimal

        SQL = "SELECT OC.OwnerID," & _
        " A.NAME AS Owner," & _
        " E.EntityID AS PropertyID," & _
        " E.ShortName AS PropertyShortName," & _
        " SE.SubEntityID AS UnitID," & _
        " SE.NAME AS Unit," & _
        " I.ServiceManagerIssueID," & _
        " I.Title as Issue," & _
        " SUM(OC.Percentage / 100 * TT.Hours) AS Hours" & _
        " From ServiceManagerTechTimes TT" & _
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
        " INNER Join UserRoles UR ON TT.UserID = UR.UserID" & _
        " INNER Join OwnerContracts OC ON I.EntityID = OC.PropertyID" & _
        " INNER Join Accounts A ON OC.OwnerID = A.AccountID" & _
        " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" & _
        " Left OUTER JOIN SubEntities SE ON I.SubEntityID = SE.SubEntityID" & _
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" & _
        " AND Date(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" & _
        " And UR.RoleID = " & MaintenanceTechRoleID.ToString() & _
        " And I.EntityID <> " & PropertyManagementCompanyPropertyID.ToString() & _
        " And OC.OwnerID = " & OwnerID.ToString() & _
        " AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(TT.CheckInTime))" & _
        " GROUP BY A.NAME, E.ShortName, SE.Name, I.ServiceManagerIssueID "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        ReturnTable.Columns.Add("Percent", Type.GetType("System.Decimal"))
        ReturnTable.Columns.Add("Amount", Type.GetType("System.Decimal"))

        For Each OwnerTechTimeRow In ReturnTable.Rows
            ' Example: with 10 total hours and 500.00 of dollars, an owner's issues of 4 and 2
            ' hours get 200.00 and 100.00. That is the owner's 300.00 from the owner-level split.
            Percent = OwnerTechTimeRow("Hours") / TotalMaintenanceTechHours
            OwnerTechTimeRow("Percent") = Percent
            OwnerTechTimeRow("Amount") = Math.Round(Percent * TotalMaintenanceSupervisionDollars, 2)
        Next


        Return ReturnTable

    End Function

    ''' <summary>
    ''' Up-charge per owner for techs whose vendor is not the management company. VendorPaid is
    ''' share hours times the tech's bill rate. PMPay is share hours times the property's
    ''' maintenance rate minus that bill rate. Example: a 100 percent owner, 2 hours, property rate
    ''' 60 and bill rate 45 give VendorPaid 90.00 and PMPay 30.00.
    ''' </summary>
    Public Function GetPMMaintenanceUpChargeDollarsByOwner(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal UserUDFIDBillRate As Decimal, ByVal PropertyUDFIDMaintenanceRate As Integer, ByVal UserUDFIDVendorID As Integer, ByVal PropertyManagementCompanyVendorID As Integer) As DataTable
        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        Dim DataStructureHelpObj As New DataStructureHelper

        SQL = "SELECT OC.OwnerID," &
        " A.NAME AS Owner," &
        " sum(OC.Percentage / 100 * TT.Hours) AS Hours," &
        " SUM(Cast(OC.Percentage / 100 * TT.Hours * UDV2.UDFValue as Decimal(7,2))) AS VendorPaid," &
        " Cast(SUM(OC.Percentage / 100 * TT.Hours * (UDV.UDFValue - UDV2.UDFValue)) as Decimal(7,2)) As PMPay" &
        " From ServiceManagerTechTimes TT" &
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" &
        " INNER Join OwnerContracts OC ON I.EntityID = OC.PropertyID" &
        " INNER Join Accounts A ON OC.OwnerID = A.AccountID" &
        " INNER Join Users U ON U.UserID = TT.UserID" &
        " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" &
        " Left OUTER JOIN SubEntities SE ON I.SubEntityID = SE.SubEntityID" &
        " INNER Join UserDefinedValues UDV ON UDV.EntityKeyID = E.EntityID" &
        " INNER Join UserDefinedValues UDV2 On UDV2.EntityKeyID = U.UserID" &
        " INNER Join UserDefinedValues UDV3 On UDV3.EntityKeyID = U.UserID" &
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" &
        " AND Date(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" &
        " And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceRate.ToString() &
        " And UDV2.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() &
        " And UDV3.UserDefinedFieldID = " & UserUDFIDVendorID.ToString() &
        " And UDV3.UDFValue <> " & PropertyManagementCompanyVendorID &
        " And UDV.UDFValue > 0" &
        " AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(TT.CheckInTime))" &
        " GROUP BY OC.OwnerID "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' Up-charge detail for one owner per property, unit, user and issue, using the same rate rules
    ''' as the per-owner up-charge. VendorRate and PMRate are the two rates behind each row, cast to
    ''' six decimals so that fractional rates stay visible. Rows are sorted in the same order they
    ''' are grouped.
    ''' </summary>
    Public Function GetPMMaintenanceUpChargeDollarsByServiceIssue(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal OwnerID As Integer, ByVal UserUDFIDBillRate As Decimal, ByVal PropertyUDFIDMaintenanceRate As Integer, ByVal UserUDFIDVendorID As Integer, ByVal PropertyManagementCompanyVendorID As Integer) As DataTable

        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        Dim DataStructureHelpObj As New DataStructureHelper

        SQL = "SELECT OC.OwnerID," & _
        " A.NAME AS Owner," & _
        " U.UserName," & _
        " E.EntityID AS PropertyID," & _
        " E.ShortName AS PropertyShortName," & _
        " SE.SubEntityID AS UnitID," & _
        " SE.NAME As Unit," & _
        " I.ServiceManagerIssueID," & _
        " I.Title As Issue," & _
        " I.ServiceManagerCategoryID," & _
        " sum(OC.Percentage / 100 * TT.Hours) As Hours," & _
        " Cast(UDV2.UDFValue as Decimal(9,6)) As VendorRate," & _
        " Cast(SUM(OC.Percentage / 100 * TT.Hours * UDV2.UDFValue) as Decimal(7,2)) As VendorPaid," & _
        " Cast(UDV.UDFValue as Decimal(9,6)) AS PMRate," & _
        " Cast(SUM(OC.Percentage / 100 * TT.Hours * (UDV.UDFValue - UDV2.UDFValue)) as Decimal(7,2)) AS PMPay" & _
        " From ServiceManagerTechTimes TT" & _
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
        " INNER Join OwnerContracts OC ON I.EntityID = OC.PropertyID" & _
        " INNER Join Accounts A ON OC.OwnerID = A.AccountID" & _
        " INNER Join Users U ON U.UserID = TT.UserID" & _
        " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" & _
        " Left OUTER JOIN SubEntities SE ON I.SubEntityID = SE.SubEntityID" & _
        " INNER Join UserDefinedValues UDV ON UDV.EntityKeyID = E.EntityID" & _
        " INNER Join UserDefinedValues UDV2 On UDV2.EntityKeyID = U.UserID" & _
        " INNER Join UserDefinedValues UDV3 On UDV3.EntityKeyID = U.UserID" & _
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" & _
        " AND Date(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" & _
        " And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceRate.ToString() & _
        " And UDV3.UserDefinedFieldID = " & UserUDFIDVendorID.ToString() & _
        " And UDV3.UDFValue <> " & PropertyManagementCompanyVendorID.ToString() & _
        " And UDV2.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() & _
        " And UDV.UDFValue > 0" & _
        " AND OC.OwnerID = " & OwnerID.ToString() & _
        " AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(TT.CheckInTime))" & _
        " GROUP BY A.Name, E.ShortName, SE.Name, U.UserName, I.ServiceManagerIssueID" & _
        " Order By A.Name, E.ShortName, SE.Name, U.UserName, I.ServiceManagerIssueID "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function


    ''' <summary>
    ''' Counterpart of the up-charge queries: it covers only techs whose vendor value equals the
    ''' management company's vendor ID, and it excludes the company's own property. The field-ID
    ''' tests sit in the ON clauses, so the left join to UDV keeps properties with no
    ''' maintenance-rate row. Placed in WHERE, those tests would drop such properties.
    ''' </summary>
    Public Function GetPMMaintenanceDollarsByOwner(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal UserUDFIDBillRate As Decimal, ByVal PropertyUDFIDMaintenanceRate As Integer, ByVal UserUDFIDVendorID As Integer, ByVal PropertyManagementCompanyVendorID As Integer, ByVal PropertyManagementCompanyPropertyID As Integer) As DataTable

        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        Dim DataStructureHelpObj As New DataStructureHelper

        SQL = "SELECT OC.OwnerID," & _
        " A.NAME AS Owner," & _
        " sum(OC.Percentage / 100 * TT.Hours) AS Hours," & _
        " SUM(Cast(OC.Percentage / 100 * TT.Hours * Coalesce(if(Length(UDV.UDFValue) > 0, UDV.UDFValue, NULL), UDV2.UDFValue) as Decimal(7,2))) AS Amount" & _
        " From ServiceManagerTechTimes TT" & _
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
        " INNER Join OwnerContracts OC ON I.EntityID = OC.PropertyID" & _
        " INNER Join Accounts A ON OC.OwnerID = A.AccountID" & _
        " INNER Join Users U ON U.UserID = TT.UserID" & _
        " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" & _
        " Left OUTER JOIN SubEntities SE ON I.SubEntityID = SE.SubEntityID" & _
        " Left Outer Join UserDefinedValues UDV ON UDV.EntityKeyID = E.EntityID And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceRate.ToString() & _
        " INNER Join UserDefinedValues UDV2 On UDV2.EntityKeyID = U.UserID And UDV2.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() & _
        " INNER Join UserDefinedValues UDV3 On UDV3.EntityKeyID = U.UserID And UDV3.UserDefinedFieldID = " & UserUDFIDVendorID.ToString() & _
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" & _
        " And Date(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" & _
        " And UDV3.UDFValue = " & PropertyManagementCompanyVendorID.ToString() & _
        " And E.EntityID <> " & PropertyManagementCompanyPropertyID.ToString() & _
        " AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(TT.CheckInTime))" & _
        " GROUP BY OC.OwnerID" & _
        " Order By A.Name "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' Issue-level form of the per-owner management company dollars for one owner, with the same
    ''' rate fallback, exclusions and contract-date test. Here the sum is taken before the cast, so
    ''' rounding happens once per group.
    ''' </summary>
    Public Function GetPMMaintenanceDollarsByServiceIssue(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal OwnerID As Integer, ByVal UserUDFIDBillRate As Decimal, ByVal PropertyUDFIDMaintenanceRate As Integer, ByVal UserUDFIDVendorID As Integer, ByVal PropertyManagementCompanyVendorID As Integer, ByVal PropertyManagementCompanyPropertyID As Integer) As DataTable

        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        Dim DataStructureHelpObj As New DataStructureHelper

        SQL = "SELECT OC.OwnerID," & _
        " A.NAME AS Owner," & _
        " U.UserName," & _
        " E.EntityID AS PropertyID," & _
        " E.ShortName AS PropertyShortName," & _
        " SE.SubEntityID AS UnitID," & _
        " SE.NAME As Unit," & _
        " I.ServiceManagerIssueID," & _
        " I.Title As Issue," & _
        " I.ServiceManagerCategoryID," & _
        " sum(OC.Percentage / 100 * TT.Hours) AS Hours," & _
        " Cast(SUM(OC.Percentage / 100 * TT.Hours * Coalesce(if(Length(UDV.UDFValue) > 0, UDV.UDFValue, NULL), UDV2.UDFValue)) as Decimal(7,2)) AS Amount" & _
        " From ServiceManagerTechTimes TT" & _
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" & _
        " INNER Join OwnerContracts OC ON I.EntityID = OC.PropertyID" & _
        " INNER Join Accounts A ON OC.OwnerID = A.AccountID" & _
        " INNER Join Users U ON U.UserID = TT.UserID" & _
        " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" & _
        " Left OUTER JOIN SubEntities SE ON I.SubEntityID = SE.SubEntityID" & _
        " Left Outer Join UserDefinedValues UDV ON UDV.EntityKeyID = E.EntityID And UDV.UserDefinedFieldID = " & PropertyUDFIDMaintenanceRate.ToString() & _
        " INNER Join UserDefinedValues UDV2 On UDV2.EntityKeyID = U.UserID And UDV2.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() & _
        " INNER Join UserDefinedValues UDV3 On UDV3.EntityKeyID = U.UserID And UDV3.UserDefinedFieldID = " & UserUDFIDVendorID.ToString() & _
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" & _
        " And Date(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" & _
        " And UDV3.UDFValue = " & PropertyManagementCompanyVendorID.ToString() & _
        " And E.EntityID <> " & PropertyManagementCompanyPropertyID.ToString() & _
        " AND OC.OwnerID = " & OwnerID.ToString() & _
        " AND (OC.ContractTo IS NULL OR OC.ContractTo >= Date(TT.CheckInTime))" & _
        " GROUP BY A.Name, E.ShortName, SE.Name, U.UserName, I.ServiceManagerIssueID" & _
        " Order By A.Name, E.ShortName, SE.Name, U.UserName, I.ServiceManagerIssueID "

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' Builds one timeline for an issue from note rows and time rows. Both SELECTs list the same
    ''' ten columns in the same order so that UNION ALL can join them. NULL and '' fill the columns
    ''' that one source lacks, and each time row's Amount is its hours times the user's bill rate,
    ''' rounded to cents.
    ''' </summary>
    Public Function GetNotesAndTechTimesForServiceIssue(ByVal ConnectionString As String, ByVal ServiceManagerIssueID As Integer, ByVal UserUDFIDBillRate As Decimal, Optional ByVal SelectTime As Boolean = True, Optional ByVal SelectNotes As Boolean = True) As DataTable
        Dim Filter As String = ""
        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        If SelectNotes Then
            ' History rows are matched by EntityKeyID and the fixed EntityTypeID 22. A note is
            ' listed only if it has text or at least one attachment, and Pics carries its
            ' attachment count.
            Filter = Filter & "Select" &
                " H.HistoryID as ID," &
                " U.UserName as User," &
                " NULL as Amount," &
                " NULL as Hours," &
                " H.HistoryDate as Start," &
                " NULL as End," &
                " (select count(*) " &
                " from HistoryAttachments HA " &
                " where HA.HistoryID = H.HistoryID) AS Pics," &
                " H.notetext as Note" &
                " FROM History H" &
                " INNER JOIN Users U On H.createuserid = U.userid" &
                " WHERE H.EntityKeyID = " & ServiceManagerIssueID.ToString() &
                " And H.EntityTypeID = 22" &
                " And (Length(H.NoteText) > 0 Or" &
                " (SELECT COUNT(*)" &
                " From historyattachments HA" &
                " Where HA.HistoryID = H.HistoryID) > 0) "
        End If
        If SelectTime Then
            ' UNION ALL is written only when the notes SELECT came first, so a time-only query
            ' still starts with Select.
            If SelectNotes Then
                Filter &= "UNION ALL "
            End If
            Filter &= "Select" &
                " TT.ServiceManagerTechTimeID as ID," &
                " U.UserName as User," &
                " ROUND((TT.Hours * UDV.UDFValue),2) as Amount," &
                " TT.Hours," &
                " TT.checkintime as Start," &
                " TT.CheckOutTime as End," &
                " NULL as Pics," &
                " '' as Note" &
                " From servicemanagertechtimes TT" &
                " INNER JOIN Users U ON TT.UserID = U.userid" &
                " INNER JOIN UserDefinedValues UDV On U.UserID = UDV.EntityKeyID" &
                " Where TT.ServiceManagerIssueID = " & ServiceManagerIssueID.ToString() &
                " And UDV.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() & " "
        End If
        ' Order By 5 sorts on Start, which puts notes and time entries together in time order.
        ' With both flags false, the fallback's 1 = 2 matches no rows, so the caller gets an empty
        ' table with the tech time columns instead of running an empty string.
        If SelectTime Or SelectNotes Then
            Filter &= "Order By 5 "
        Else
            Filter = "select * from servicemanagertechtimes where 1 = 2"
        End If

        ReturnTable = HelpObj.GetDataTable(ConnectionString, Filter)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' Lists one user's time entries and, unless TechTimeOnly is set, their notes in the range. TN
    ''' marks each row 'T' or 'N' so callers can tell them apart. TotHrs is a subquery over all
    ''' entries on the issue, with no date or user limit, so it can exceed the hours listed here.
    ''' </summary>
    Public Function GetNotesAndTechTimesForDateRangeAndUser(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal UserID As Integer, Optional ByVal TechTimeOnly As Boolean = False) As DataTable

        Dim HelpObj As New MySQLHelper

        Dim SQL As String
        Dim ReturnTable As DataTable

        SQL = "Select" &
        " 'T' as TN," &
        " TT.ServiceManagerTechTimeID as ID," &
        " I.ServiceManagerIssueID," &
        " I.Title," &
        " E.ShortName as PropertyShortName," &
        " S.NAME as Unit," &
        " U.UserName as User," &
        " I.CloseDate," &
        " (Select sum(TT2.Hours) from ServiceManagerTechTimes TT2 WHERE TT2.ServiceManagerIssueID = TT.ServiceManagerIssueID) as TotHrs," &
        " TT.Hours," &
        " TT.checkintime as Start," &
        " TT.CheckOutTime as End," &
        " NULL as Pics," &
        " '' as Note," &
        " U.UserID," &
        " I.EntityID as PropertyID," &
        " I.SubEntityID as UnitID," &
        " I.ServiceManagerCategoryID" &
        " From ServiceManagerTechTimes TT" &
        " INNER Join Users U ON TT.UserID = U.UserID" &
        " INNER Join ServiceManagerIssues I ON TT.ServiceManagerIssueID = I.ServiceManagerIssueID" &
        " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" &
        " Left OUTER JOIN SubEntities S ON I.SubEntityID = S.SubEntityID" &
        " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" &
        " And DATE(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" &
        " AND U.Userid = " & UserID.ToString() & " "
        ' Notes are bounded by HistoryDate at both ends. A note is kept when it has text or a
        ' positive FileID, and its column list mirrors the time SELECT position for position.
        If Not TechTimeOnly Then
            SQL &= "UNION ALL" &
                " Select" &
                " 'N' as TN," &
                " H.HistoryID as ID, I.ServiceManagerIssueID," &
                " I.Title," &
                " E.ShortName as PropertyShortName," &
                " S.Name as Unit," &
                " U.UserName as User," &
                " I.closeDate," &
                " NULL as TotHrs," &
                " NULL as Hours," &
                " H.HistoryDate as Start," &
                " NULL as End," &
                " (select count(*) " &
                " from HistoryAttachments HA " &
                " where HA.HistoryID = H.HistoryID) AS Pics," &
                " H.NoteText as Note," &
                " U.UserID," &
                " I.EntityID as PropertyID," &
                " I.SubEntityID as UnitID," &
                " I.ServiceManagerCategoryID" &
                " From History H" &
                " INNER Join Users U On H.CreateUserID = U.UserID" &
                " INNER Join ServiceManagerIssues I ON H.EntityKeyId = I.ServiceManagerIssueID" &
                " Left OUTER JOIN Entities E ON I.EntityID = E.EntityID" &
                " Left OUTER JOIN SubEntities S ON I.SubEntityID = S.SubEntityID" &
                " WHERE Date(H.HistoryDate) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" &
                " And DATE(H.HistoryDate) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" &
                " And H.EntityTypeID = 22" &
                " And (Length(H.NoteText) > 0 Or H.FileID > 0)" &
                " AND U.Userid = " & UserID.ToString() & " "
        End If
        ' Column 7 is User and column 11 is Start, so rows sort by user and then by time. Any
        ' column added to one branch must be added at the same position in the other.
        SQL &= "Order BY 7, 11 "
        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' One row per user who has time in the range, with those hours summed. FullName is built as
    ''' "Last, First", and Order By 3 sorts on FirstName.
    ''' </summary>
    Public Function GetUsersForTechTimeDateRange(ByVal ConnectionString As String, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
        Dim SQL As String
        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable

        SQL = "Select U.UserID," &
            " U.UserName," &
            " U.FirstName," &
            " U.LastName," &
            " U.Email," &
            " CONCAT(U.LastName, ', ', U.FirstName) AS FullName," &
            " Sum(TT.Hours) as Hours" &
            " From ServiceManagerTechTimes TT" &
            " INNER Join Users U ON TT.UserID = U.UserID" &
            " WHERE Date(TT.CheckInTime) >= '" & FromDate.ToString("yyyy-MM-dd") & "'" &
            " And DATE(TT.CheckOutTime) <= '" & ToDate.ToString("yyyy-MM-dd") & "'" &
            " Group By U.UserID" &
            " Order By 3"

        ReturnTable = HelpObj.GetDataTable(ConnectionString, SQL)
        Return ReturnTable
    End Function

    ''' <summary>
    ''' Deletes the entry named by this instance's ServiceManagerTechTimeID by appending it to the
    ''' resource path. The API response is turned into the returned PFDataResponse by
    ''' ProcessRMAPIError.
    ''' </summary>
    Public Function DeleteTechTime(ByVal RestURL As String, ByVal APIToken As String) As PFDataResponse
        Dim DataResponse As New PFDataResponse
        Dim RMAPIHelpObj As New RentManagerAPIHelper
        Dim RMAPIResponse As RMAPIResponse

        Dim URLModifier As String
        URLModifier = "/ServiceManagerTechTimes/" & ServiceManagerTechTimeID.ToString()

        RMAPIResponse = RMAPIHelpObj.DeleteRentManagerData(RestURL, APIToken, URLModifier)
        DataResponse.ProcessRMAPIError(RMAPIResponse, False)

        Return DataResponse
    End Function

    Public Function EditTechTime(ByVal RestURL As String, ByVal APIToken As String) As PFDataResponse
        Dim RMAPIHelpObj As New RentManagerAPIHelper
        Dim DataResponse As New PFDataResponse

        Dim URLModifier As String
        Dim JsonString As String
        Dim RMAPIResponse As RMAPIResponse

        ' With Ignore, Json.NET leaves out members equal to their type's default. An unset ID of
        ' 0, a Comment of Nothing, an unset date and an Hours of 0 are not sent at all.
        Dim Settings As New JsonSerializerSettings With {
            .DefaultValueHandling = DefaultValueHandling.Ignore
        }

        JsonString = JsonConvert.SerializeObject(Me, Settings)

        ' The post goes to the collection path with no ID in the URL, so any ID travels only in
        ' the serialized body.
        URLModifier = "/ServiceManagerTechTimes/"
        RMAPIResponse = RMAPIHelpObj.PostRentManagerData(RestURL, APIToken, URLModifier, JsonString)
        DataResponse.ProcessRMAPIError(RMAPIResponse, False)

        Return DataResponse
    End Function

    ''' <summary>
    ''' Make-ready version of the issue timeline. It covers every issue linked to the post through
    ''' MakeReadyPostItems and adds issue ID and title so rows can be traced to their issue. Those
    ''' two extra leading columns make Start column 7, hence Order By 7.
    ''' </summary>
    Public Function GetNotesAndTechTimesForMakeReady(ByVal ConnectionString As String, ByVal MakeReadyPostID As Integer, ByVal UserUDFIDBillRate As Decimal, Optional ByVal SelectTime As Boolean = True, Optional ByVal SelectNotes As Boolean = True) As DataTable
        Dim Filter As String = ""
        Dim HelpObj As New MySQLHelper
        Dim ReturnTable As DataTable
        Dim SQL As String

        If SelectNotes Then
            ' Notes reach the post through MakeReadyPostItems.ServiceIssueID, with the same entity
            ' type and the same text-or-attachment test as the single-issue timeline.
            Filter &= "Select" &
                " I.ServiceManagerIssueID," &
                " I.Title," &
                " H.HistoryID as ID," &
                " U.UserName as User," &
                " NULL as Amount," &
                " NULL as Hours," &
                " H.HistoryDate as Start," &
                " NULL as End," &
                " (select count(*) " &
                " from HistoryAttachments HA " &
                " where HA.HistoryID = H.HistoryID) AS Pics," &
                " H.notetext as Note" &
                " FROM History H" &
                " INNER JOIN Users U On H.createuserid = U.userid" &
                " INNER JOIN MakeReadyPostItems MI on H.EntityKeyID = MI.ServiceIssueID" &
                " INNER JOIN ServiceManagerIssues I on MI.ServiceIssueID = I.ServiceManagerIssueID" &
                " WHERE MI.MakeReadyPostID = " & MakeReadyPostID.ToString() &
                " And H.EntityTypeID = 22" &
                " And (Length(H.NoteText) > 0 Or" &
                " (SELECT COUNT(*)" &
                " From historyattachments HA" &
                " Where HA.HistoryID = H.HistoryID) > 0) "
        End If
        If SelectTime Then
            If SelectNotes Then
                Filter &= "UNION ALL "
            End If
            Filter &= "Select" &
                " I.ServiceManagerIssueID," &
                " I.Title," &
                " TT.ServiceManagerTechTimeID as ID," &
                " U.UserName as User," &
                " ROUND((TT.Hours * UDV.UDFValue),2) as Amount," &
                " TT.Hours," &
                " TT.checkintime as Start," &
                " TT.CheckOutTime as End," &
                " NULL as Pics," &
                " '' as Note" &
                " From servicemanagertechtimes TT" &
                " INNER JOIN Users U ON TT.UserID = U.userid" &
                " INNER JOIN UserDefinedValues UDV On U.UserID = UDV.EntityKeyID" &
                " INNER JOIN MakeReadyPostItems MI ON TT.ServiceManagerIssueID = MI.ServiceIssueID" &
                " INNER JOIN ServiceManagerIssues I on MI.ServiceIssueID = I.ServiceManagerIssueID" &
                " Where MI.MakeReadyPostID = " & MakeReadyPostID.ToString() &
                " And UDV.UserDefinedFieldID = " & UserUDFIDBillRate.ToString() & " "
        End If
        If SelectTime Or SelectNotes Then
            Filter &= "Order By 7 "
        Else
            Filter = "select * from servicemanagertechtimes where 1 = 2"
        End If

        ReturnTable = HelpObj.GetDataTable(ConnectionString, Filter)

        Return ReturnTable

    End Function

    ''' <summary>
    ''' Search criteria for GetTechTimes. A list that is Nothing or empty, or a date left at its
    ''' default, adds no condition, and the two Include flags add nested objects to the result.
    ''' </summary>
    Public Class GetTechTimesParameters
        Public Property ServiceManagerTechTimeIDs As List(Of Integer)
        Public Property ServiceManagerIssueIDs As List(Of Integer)
        Public Property TechUserIDs As List(Of Integer)
        Public Property FromDate As Date
        Public Property ToDate As Date
        Public Property IncludeTechUserInfo As Boolean
        Public Property IncludeServiceIssueInfo As Boolean
    End Class

    ''' <summary>
    ''' Combines the criteria with AND into one filter expression, chooses the returned fields and
    ''' embeds, and posts them to the search endpoint. The typed response is returned directly,
    ''' without the ProcessRMAPIError step used by the delete and edit calls.
    ''' </summary>
    Public Function GetTechTimes(ByVal RestURL As String, ByVal APIToken As String, ByVal Filter As GetTechTimesParameters) As PFDataResponse(Of ServiceManagerTechTimes)
        Dim RMAPIHelpObj As RentManagerAPIHelper
        Dim GetOptions As RentManagerAPIHelper.GetOptionsModel
        Dim RMAPIResponse As RMAPIResponse
        Dim DataResponse As PFDataResponse(Of ServiceManagerTechTimes)

        Dim ServiceManagerTechTimeIDString = String.Empty
        If Filter.ServiceManagerTechTimeIDs IsNot Nothing AndAlso Filter.ServiceManagerTechTimeIDs.Count > 0 Then
            ' Example: IDs 5 and 7 become "ServiceManagerTechTimeID,in,(5,7);". Every segment ends
            ' with ';' so the segments can be joined as they are.
            ServiceManagerTechTimeIDString = $"ServiceManagerTechTimeID,in,({String.Join(",", Filter.ServiceManagerTechTimeIDs.Select(Function(x) x.ToString).ToArray())});"
        End If
        Dim ServiceIssueIDString = String.Empty
        If Filter.ServiceManagerIssueIDs IsNot Nothing AndAlso Filter.ServiceManagerIssueIDs.Count > 0 Then
            ServiceIssueIDString = $"ServiceManagerIssueID,in,({String.Join(",", Filter.ServiceManagerIssueIDs.Select(Function(x) x.ToString).ToArray())});"
        End If
        Dim TechUserIDString = String.Empty
        If Filter.TechUserIDs IsNot Nothing AndAlso Filter.TechUserIDs.Count > 0 Then
            TechUserIDString = $"TechUserID,in,({String.Join(",", Filter.TechUserIDs.Select(Function(x) x.ToString).ToArray())});"
        End If

        Dim FromDateString = String.Empty
        ' For a Date, Nothing is the default value, so a FromDate left unset produces no lower
        ' bound.
        If Filter.FromDate <> Nothing Then
            FromDateString = $"CheckInTime,ge,{Filter.FromDate.ToString("yyyy-MM-dd")};"
        End If
        Dim ToDateString = String.Empty
        If Filter.ToDate <> Nothing Then
            ' Adding one day and testing lt lets any check-in on the ToDate itself pass. Both
            ' bounds test CheckInTime, so an entry that checks out after ToDate still counts.
            ToDateString = $"CheckInTime,lt,{Filter.ToDate.AddDays(1).ToString("yyyy-MM-dd")};"
        End If

        ' Only the trailing ';' is removed. With no criteria at all, the expression is empty.
        Dim FilterExpression = (ServiceManagerTechTimeIDString & ServiceIssueIDString & TechUserIDString & FromDateString & ToDateString).TrimEnd(";"c)

        ' The nested field lists follow the same Include flags as the embeds, and each ends with a
        ' comma that is trimmed next.
        Dim FieldsString As String = "ServiceManagerTechTimeID,ServiceManagerIssueID,CheckInTime,CheckOutTime,Comment,Hours,TechUserID," &
        If(Filter.IncludeTechUserInfo, "TechUser(UserID,Username,Lastname,Firstname,Name,IsActive,Email),", String.Empty) &
        If(Filter.IncludeServiceIssueInfo, "ServiceManagerIssue(ServiceManagerIssueID,Title,CategoryID,StatusID,PriorityID,IsClosed,VendorID,AssignedToUserID),", String.Empty)
        FieldsString = FieldsString.TrimEnd(","c)

        ' Lists the embeds that the Include flags turn on. With both flags false the string is
        ' empty.
        Dim Embeds As String = If(Filter.IncludeTechUserInfo, "TechUser,", String.Empty) &
        If(Filter.IncludeServiceIssueInfo, "ServiceManagerIssue,", String.Empty)
        Embeds = Embeds.TrimEnd(","c)

        Dim UrlModifier As String = "/ServiceManagerTechTimes/Search"

        GetOptions = New RentManagerAPIHelper.GetOptionsModel() With {
        .Embeds = Embeds,
        .FilterExpression = FilterExpression,
        .Fields = FieldsString,
        .PageNumber = -1,
        .PageSize = -1
    }

        RMAPIHelpObj = New RentManagerAPIHelper

        DataResponse = RMAPIHelpObj.PostRentManagerData(Of ServiceManagerTechTimes)(RestURL, APIToken, UrlModifier, GetOptions)


        Return DataResponse
    End Function

End Class
