' Extends the library's tenant class with queries against the property-management REST API,
' reached through RentManagerAPIHelper, that build display rows for three batch tasks: editing
' existing charges of one type on a date, charging late fees, and resetting recurring charges.
' Each builder fetches raw lists, either through this class's own URI queries or through the
' Charge, Credit and Payment classes, and reads them with ValueListOrEmpty. It then joins or sums
' them in memory by tenant ID and sorts by property short name, unit name and full name. The
' overloads that take a user-defined field run the plain builder first, then fetch that field's
' values for all tenants and filter the rows. GetBalanceDueReport wraps the base report call and
' turns its JSON into a typed object.
Imports RenriBex
Imports RenriBex.RentManagerAPIHelper
Imports System.Configuration 'need to add a reference to system.configuration in the properties
Imports System.Web
Imports Newtonsoft.Json
Public Class Tenants
    Inherits RenriBex.Tenants


    ''' <summary>
    ''' Shape of each tenant returned by GetCurrentTenantsWithBalanceAndCanChargeLateFees. Its
    ''' property names match the fields requested in that query, and Leases carries the embedded
    ''' unit and property used to build one late-fee row per unit.
    ''' </summary>
    Public Class TenantModelForLateFees
        Public Property TenantID As Integer
        Public Property TenantDisplayID As Integer
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Balance As Decimal
        ''' <summary>
        ''' Starts as an empty list, yet the late-fee builder still guards against Nothing here
        ''' before grouping.
        ''' </summary>
        Public Property Leases As New List(Of RenriBex.Leases)

    End Class
    Public Class TenantModelForAsOfDate
        Public Property AccountID As Integer
        Public Property PropertyID As Integer
        Public Property UnitID As Integer
        Public Property Amount As Decimal

    End Class
    ''' <summary>
    ''' One late-fee row per tenant and unit. The amounts are filled by GetTenantsToChargeLateFees,
    ''' and the two UserDefined properties are set only by its filtering overload; otherwise they
    ''' stay 0 and Nothing.
    ''' </summary>
    Public Class TenantDisplayModelForLateFees
        'key
        Public Property PropertyID As Integer
        Public Property ShortName As String
        'key
        Public Property UnitID As Integer
        Public Property UnitName As String
        'key
        Public Property TenantID As Integer
        Public Property TenantDisplayID As Integer
        Public Property FullName As String
        'key
        Public Property LastName As String
        Public Property FirstName As String

        Public Property TotalBalance As Decimal

        ''' <summary>
        ''' Zero or negative: a credit the tenant had before the date range, already folded into
        ''' RentBalance.
        ''' </summary>
        Public Property PriorCreditBalance As Decimal
        'Charge
        Public Property RentCharges As Decimal
        'Credit
        Public Property RentCredits As Decimal
        'Payment
        Public Property Payments As Decimal
        'balance
        Public Property RentBalance As Decimal
        Public Property UserDefinedFieldID As Integer
        Public Property UserDefinedValue As String

    End Class
    ''' <summary>
    ''' One row per current recurring charge that matched charges posted on the prior rent date.
    ''' ChargeAmount is what was posted then, and RecurringChargeAmount is the amount currently set
    ''' on the recurring charge.
    ''' </summary>
    Public Class TenantDisplayModelForRecurringCharges
        Public Property RecurringChargeID As Integer
        Public Property PropertyID As Integer
        Public Property ShortName As String
        Public Property UnitID As Integer
        Public Property UnitName As String
        Public Property TenantID As Integer
        Public Property TenantDisplayID As Integer
        Public Property FullName As String
        Public Property LastName As String
        Public Property FirstName As String
        ''' <summary>
        ''' Recurring Charge ChargeTypeID
        ''' </summary>
        ''' <returns></returns>
        Public Property ChargeTypeID As Integer
        Public Property ChargeTypeName As String
        Public Property UserDefinedFieldID As Integer
        Public Property UserDefinedValue As String
        Public Property TransactionDate As Date
        Public Property ChargeAmount As Decimal
        Public Property RecurringChargeAmount As Decimal
        Public Property FromDate As Date
        Public Property ToDate As Date
        Public Property Frequency As Integer
        Public Property Comment As String

    End Class

    Public Class UserDefinedValuesModelForGetUserDefinedValueForAllTenants

        Public Property UserDefinedFieldID As Integer
        Public Property ParentID As Integer
        Public Property Value As String

    End Class

    Public Sub New()
        'empty constructor
    End Sub

    ''' <summary>
    ''' Deserialization target for the recurring-charge search. The nested classes mirror the
    ''' embedded Unit.Property, Tenant and ChargeType objects, and the reset builder reads them with
    ''' null-conditional access in case any is Nothing.
    ''' </summary>
    Public Class RecurringChargeModelForGetCurrentTenantRecurringChargesForChargeType

        Public Property RecurringChargeID() As Integer
        Public Property UnitID() As Integer
        Public Property Frequency() As Integer
        Public Property Amount() As Decimal
        Public Property Comment() As String
        Public Property FromDate() As DateTime
        Public Property ToDate() As DateTime
        Public Property TenantID() As Integer
        Public Property ChargeTypeID() As Integer
        Public Property Unit() As UnitModel
        Public Property Tenant() As TenantModel
        Public Property ChargeType() As ChargeTypeModel

        Public Class PropertyModel
            Public Property PropertyID() As Integer
            Public Property ShortName() As String
        End Class
        Public Class UnitModel
            Public Property Name() As String
            ''' <summary>
            ''' Bracketed because Property is a Visual Basic keyword; it receives the embedded
            ''' Unit.Property object.
            ''' </summary>
            Public Property [Property]() As PropertyModel
        End Class
        Public Class TenantModel
            Public Property TenantDisplayID() As Integer
            Public Property FirstName() As String
            Public Property LastName() As String
        End Class
        Public Class ChargeTypeModel
            Public Property Name() As String
        End Class
    End Class


    ''' <summary>
    ''' One row per existing charge matched to a tenant. PropertyID is -1, and the unit and short
    ''' names are empty, when the charge has UnitID -1.
    ''' </summary>
    Public Class TenantDisplayModelForEditCharges
        Public Property ChargeID As Integer
        'key
        Public Property PropertyID As Integer
        Public Property ShortName As String
        'key
        Public Property UnitID As Integer
        Public Property UnitName As String
        'key
        Public Property TenantID As Integer
        Public Property TenantDisplayID As Integer
        Public Property FullName As String
        'key
        Public Property LastName As String
        Public Property FirstName As String
        Public Property ChargeTypeID As Integer
        Public Property ChargeTypeName As String
        Public Property TransactionDate As Date
        Public Property ChargeAmount As Decimal
        Public Property Comment As String

    End Class

    ' this has to be done because of the way we need to call the tenants with different parameters
    Public Const MultipleEntitiesID As Integer = -999
    Public Const MultipleEntitiesDescription As String = "MULTIPLE"

    ''' <summary>
    ''' Fetches Current and Future tenants, plus the tenant-account charges of one type dated
    ''' exactly ChargeDate, then inner-joins them on TenantID = AccountID. Tenants without such a
    ''' charge drop out, and a tenant with two charges yields two rows. FullName is the last name, a
    ''' comma and the first name, or the last name alone when the first name is empty.
    ''' </summary>
    Public Function GetTenantsToEditCharges(ByVal RestURL As String, ByVal APIToken As String, ByVal ChargeTypeID As Integer, ByVal ChargeDate As Date) As List(Of TenantDisplayModelForEditCharges)

        Dim t As New Tenants
        Dim Tenants1Response As PFDataResponse(Of RenriBex.Tenants) = t.GetTenants(RestURL, APIToken, New RenriBex.Tenants.GetTenantsParameters With {.Statuses = New List(Of String)(New String() {"Current", "Future"})})
        Dim c As New Charge
        ' The charge filter asks for property, unit and charge type info so the join below can
        ' read chg.Property, chg.Unit and chg.ChargeType.
        Dim Charges1Response As PFDataResponse(Of RenriBex.Charge) = c.GetCharges(RestURL, APIToken, New RenriBex.Charge.ChargeFilterParameters With {.ChargeTypeIDs = New List(Of Integer) From {ChargeTypeID}, .IncludePropertyInfo = True, .IncludeChargeTypeInfo = True, .IncludeUnitInfo = True, .AccountType = RentManagerAPIHelper.EntityType.EntityTypeTenant, .FromDate = ChargeDate, .ToDate = ChargeDate})
        Dim Tenant1ResultList As List(Of RenriBex.Tenants) = Tenants1Response.ValueListOrEmpty
        Dim Charges1ResultList As List(Of RenriBex.Charge) = Charges1Response.ValueListOrEmpty
        ' A UnitID of -1 marks a charge with no unit, so the property and unit fields get -1 or
        ' empty strings instead of reading the embedded objects.
        Dim CombinedList = (From tn In Tenant1ResultList Join chg In Charges1ResultList On tn.TenantID Equals chg.AccountID Select New TenantDisplayModelForEditCharges() With {.ChargeID = chg.ChargeID, .TenantID = tn.TenantID, .TenantDisplayID = tn.TenantDisplayID, .FullName = tn.LastName & If(tn.FirstName.Length > 0, ", ", String.Empty) & tn.FirstName, .FirstName = tn.FirstName, .LastName = tn.LastName, .PropertyID = If(chg.UnitID <> -1, chg.PropertyID, -1), .ShortName = If(chg.UnitID <> -1, chg.Property.ShortName, String.Empty), .UnitID = chg.UnitID, .UnitName = If(chg.UnitID <> -1, chg.Unit.Name, String.Empty), .ChargeTypeID = chg.ChargeTypeID, .ChargeTypeName = chg.ChargeType.Name, .Comment = chg.Comment, .TransactionDate = chg.TransactionDate, .ChargeAmount = chg.Amount}).OrderBy(Function(x) x.ShortName).ThenBy(Function(x) x.UnitName).ThenBy(Function(x) x.FullName).ToList()
        Return CombinedList

    End Function
    ''' <summary>
    ''' Current tenants with a balance who can be charged late fees, one row per tenant and leased
    ''' unit, with their rent charges, rent credits and payments in the date range. Only rows whose
    ''' RentBalance is above the threshold are returned; the list is empty, never Nothing.
    ''' </summary>
    Public Function GetTenantsToChargeLateFees(ByVal RestURL As String, ByVal APIToken As String, ByVal RentChargeTypeID As Integer, ByVal StartDate As Date, ByVal EndDate As Date, ByVal RentBalanceThreshold As Decimal) As List(Of TenantDisplayModelForLateFees)
        ' The query already limits the list to current tenants with a positive balance who allow
        ' late fees. When there are none, the method returns before making the three transaction
        ' requests.
        Dim TenantsList As List(Of TenantModelForLateFees) = GetCurrentTenantsWithBalanceAndCanChargeLateFees(RestURL, APIToken).ValueListOrEmpty
        If TenantsList.Count = 0 Then Return New List(Of TenantDisplayModelForLateFees)
        ' Only TenantID is set on these objects; the Charge, Credit and Payment calls receive them
        ' as the list of tenants to query.
        Dim TenantIDs As List(Of Tenants) = TenantsList.Select(Function(x) New Tenants With {.TenantID = x.TenantID}).ToList()
        Dim Charges = New Charge().GetChargesForLateFees(RestURL, APIToken, TenantIDs, RentChargeTypeID, StartDate, EndDate).ValueListOrEmpty
        Dim Credits = New Credit().GetCreditsForLateFees(RestURL, APIToken, TenantIDs, RentChargeTypeID, StartDate, EndDate).ValueListOrEmpty
        Dim Payments = New Payment().GetPaymentsForLateFees(RestURL, APIToken, TenantIDs, StartDate, EndDate).ValueListOrEmpty
        Dim ReturnList As New List(Of TenantDisplayModelForLateFees)
        For Each tn In TenantsList
            ' Each list is summed per tenant by AccountID; a tenant with no matching items gets 0
            ' from Sum.
            Dim RentCharges As Decimal = Charges.Where(Function(x) x.AccountID = tn.TenantID).Sum(Function(x) x.Amount)
            Dim RentCredits As Decimal = Credits.Where(Function(x) x.AccountID = tn.TenantID).Sum(Function(x) x.Amount)
            Dim TenantPayments As Decimal = Payments.Where(Function(x) x.AccountID = tn.TenantID).Sum(Function(x) x.Amount)
            ' A credit left from before the range lowers the rent still owed; a prior debt does not count.
            Dim PriorCreditBalance As Decimal = Math.Min(0D, tn.Balance - RentCharges + RentCredits + TenantPayments)
            ' Example: Balance 800, charges 1000, credits 0 and payments 500 give 800 - 1000 + 0 +
            ' 500 = 300, clamped to a prior credit of 0, so RentBalance is 1000 - 0 - 500 = 500.
            ' With Balance 400 instead, the prior figure is -100 and RentBalance drops to 400.
            Dim RentBalance As Decimal = RentCharges - RentCredits - TenantPayments + PriorCreditBalance
            ' Rows equal to the threshold are skipped too, so a threshold of 0 keeps only tenants
            ' who still owe rent.
            If RentBalance <= RentBalanceThreshold Then Continue For
            ' Leases are reduced to the first one per UnitID, so several leases on one unit give
            ' one row. A tenant whose Leases is Nothing or empty yields no row at all, despite the
            ' balance.
            For Each ls In If(tn.Leases, New List(Of RenriBex.Leases)).GroupBy(Function(x) x.UnitID).Select(Function(g) g.First())
                ' A missing unit or property leaves UnitName and ShortName as Nothing and
                ' PropertyID as 0. Every row of one tenant repeats the same tenant-wide totals.
                ReturnList.Add(New TenantDisplayModelForLateFees With {.TenantID = tn.TenantID, .TenantDisplayID = tn.TenantDisplayID, .FirstName = tn.FirstName, .LastName = tn.LastName, .FullName = tn.LastName & If(String.IsNullOrEmpty(tn.FirstName), String.Empty, ", " & tn.FirstName), .UnitID = ls.UnitID, .UnitName = ls.Unit?.Name, .PropertyID = If(ls.Unit?.PropertyID, 0), .ShortName = ls.Unit?.Property?.ShortName, .TotalBalance = tn.Balance, .PriorCreditBalance = PriorCreditBalance, .RentCharges = RentCharges, .RentCredits = RentCredits, .Payments = TenantPayments, .RentBalance = RentBalance})
            Next
        Next
        ' Under the default string ordering, a short name or unit name of Nothing sorts before any
        ' text.
        Return ReturnList.OrderBy(Function(x) x.ShortName).ThenBy(Function(x) x.UnitName).ThenBy(Function(x) x.FullName).ToList()
    End Function

    ''' <summary>
    ''' As above, keeping only the tenants whose value of the user-defined field equals UserDefinedValue
    ''' (a tenant without a value has "").
    ''' </summary>
    Public Function GetTenantsToChargeLateFees(ByVal RestURL As String, ByVal APIToken As String, ByVal RentChargeTypeID As Integer, ByVal StartDate As Date, ByVal EndDate As Date, ByVal RentBalanceThreshold As Decimal, ByVal UserDefinedFieldID As Integer, ByVal UserDefinedValue As String) As List(Of TenantDisplayModelForLateFees)
        ' Reuses the unfiltered builder, so the threshold and lease rules apply before the field
        ' filter.
        Dim ReturnList = GetTenantsToChargeLateFees(RestURL, APIToken, RentChargeTypeID, StartDate, EndDate, RentBalanceThreshold)
        Dim Values = GetTenantUserDefinedValues(RestURL, APIToken, UserDefinedFieldID, ReturnList.Count)
        For Each x In ReturnList
            x.UserDefinedFieldID = UserDefinedFieldID
            ' Tenants with no stored value get an empty string, so they match only when
            ' UserDefinedValue is Nothing, empty or blank.
            x.UserDefinedValue = If(Values.ContainsKey(x.TenantID), Values(x.TenantID), String.Empty)
        Next
        ' Both sides are trimmed (stored values in GetTenantUserDefinedValues) and compared
        ' ordinally ignoring case, so a stored " abc " matches "ABC".
        Return ReturnList.Where(Function(x) String.Equals(x.UserDefinedValue, If(UserDefinedValue, String.Empty).Trim(), StringComparison.OrdinalIgnoreCase)).ToList()
    End Function

    ''' <summary>
    ''' The current recurring charges of a charge type, joined by tenant and unit to the charges of that
    ''' type posted on PriorRentDate (ChargeAmount); the list is empty, never Nothing.
    ''' </summary>
    Public Function GetTenantsToResetRecurringCharges(ByVal RestURL As String, ByVal APIToken As String, ByVal ChargeTypeID As Integer, ByVal PriorRentDate As Date) As List(Of TenantDisplayModelForRecurringCharges)
        ' Recurring charges of this type that are active today. When there are none, the
        ' prior-charge request is skipped.
        Dim RecurringCharges = GetCurrentTenantRecurringChargesForChargeType(RestURL, APIToken, ChargeTypeID).ValueListOrEmpty
        If RecurringCharges.Count = 0 Then Return New List(Of TenantDisplayModelForRecurringCharges)
        Dim PriorCharges = New Charge().GetChargesForResetRecurringCharges(RestURL, APIToken, ChargeTypeID, PriorRentDate).ValueListOrEmpty
        ' Prior charges are grouped by the composite key of account and unit; the Key fields make
        ' the anonymous type compare by value. The groups are then inner-joined on tenant and
        ' unit, so a recurring charge with no charge posted that day is dropped. ChargeAmount sums
        ' every charge in its group: for example, 900 and 50 posted on the same unit give 950. Two
        ' recurring charges on one tenant and unit each get a row with that same sum.
        Dim CombinedList = From rc In RecurringCharges
                           Join chg In PriorCharges.GroupBy(Function(x) New With {Key x.AccountID, Key x.UnitID}) On rc.TenantID Equals chg.Key.AccountID And rc.UnitID Equals chg.Key.UnitID
                           Select New TenantDisplayModelForRecurringCharges With {.RecurringChargeID = rc.RecurringChargeID, .PropertyID = If(rc.Unit?.Property?.PropertyID, 0), .ShortName = rc.Unit?.Property?.ShortName, .UnitID = rc.UnitID, .UnitName = rc.Unit?.Name, .TenantID = rc.TenantID, .TenantDisplayID = If(rc.Tenant?.TenantDisplayID, 0), .FirstName = rc.Tenant?.FirstName, .LastName = rc.Tenant?.LastName, .FullName = rc.Tenant?.LastName & If(String.IsNullOrEmpty(rc.Tenant?.FirstName), String.Empty, ", " & rc.Tenant.FirstName), .ChargeTypeID = rc.ChargeTypeID, .ChargeTypeName = rc.ChargeType?.Name, .TransactionDate = PriorRentDate.Date, .ChargeAmount = chg.Sum(Function(x) x.Amount), .RecurringChargeAmount = rc.Amount, .FromDate = rc.FromDate, .ToDate = rc.ToDate, .Frequency = rc.Frequency, .Comment = rc.Comment}
        ' Sorted like the other builders; TransactionDate on every row is the date part of
        ' PriorRentDate.
        Return CombinedList.OrderBy(Function(x) x.ShortName).ThenBy(Function(x) x.UnitName).ThenBy(Function(x) x.FullName).ToList()
    End Function

    ''' <summary>
    ''' As above, keeping only the tenants whose value of the user-defined field equals UserDefinedValue.
    ''' </summary>
    Public Function GetTenantsToResetRecurringCharges(ByVal RestURL As String, ByVal APIToken As String, ByVal ChargeTypeID As Integer, ByVal PriorRentDate As Date, ByVal UserDefinedFieldID As Integer, ByVal UserDefinedValue As String) As List(Of TenantDisplayModelForRecurringCharges)
        Dim ReturnList = GetTenantsToResetRecurringCharges(RestURL, APIToken, ChargeTypeID, PriorRentDate)
        ' Same filtering as the late-fee overload: field values are fetched only when rows exist,
        ' missing values become empty, and the match trims and ignores case.
        Dim Values = GetTenantUserDefinedValues(RestURL, APIToken, UserDefinedFieldID, ReturnList.Count)
        For Each x In ReturnList
            x.UserDefinedFieldID = UserDefinedFieldID
            x.UserDefinedValue = If(Values.ContainsKey(x.TenantID), Values(x.TenantID), String.Empty)
        Next
        Return ReturnList.Where(Function(x) String.Equals(x.UserDefinedValue, If(UserDefinedValue, String.Empty).Trim(), StringComparison.OrdinalIgnoreCase)).ToList()
    End Function

    ''' <summary>
    ''' The tenants' values of one user-defined field by TenantID; no request when there are no rows.
    ''' </summary>
    Private Function GetTenantUserDefinedValues(ByVal RestURL As String, ByVal APIToken As String, ByVal UserDefinedFieldID As Integer, ByVal RowCount As Integer) As Dictionary(Of Integer, String)
        ' Skips the request when there are no rows to label.
        If RowCount = 0 Then Return New Dictionary(Of Integer, String)
        ' Values are keyed by ParentID, which the callers look up by TenantID. When a tenant has
        ' several entries only the first is kept, and Nothing becomes an empty string before
        ' trimming.
        Return GetUserDefinedValueForAllTenants(RestURL, APIToken, UserDefinedFieldID).ValueListOrEmpty.GroupBy(Function(x) x.ParentID).ToDictionary(Function(g) g.Key, Function(g) If(g.First().Value, String.Empty).Trim())
    End Function

    REM return all tenants with balances who can be charged late fees
    Public Function GetCurrentTenantsWithBalanceAndCanChargeLateFees(ByVal RestURL As String, ByVal APIToken As String) As PFDataResponse(Of TenantModelForLateFees)
        Dim rm As New RentManagerAPIHelper
        REM filter the Management status should be Current and the Balance greater than zero no need to filter Prospective ones
        Dim FullURI As String = "/Tenants?filters=Status,eq,Current;Balance,gt,0;DoNotChargeLateFees,eq,false&fields=Balance,FirstName,LastName,TenantID,TenantDisplayID,Leases.UnitID,Leases.Unit.Name,Leases.Unit.PropertyID,Leases.Unit.Property.ShortName&embeds=Leases.Unit.Property"
        Return rm.GetRentManagerData(Of TenantModelForLateFees)(RestURL, APIToken, FullURI)
    End Function


    Public Function GetUserDefinedValueForAllTenants(ByVal RestURL As String, ByVal APIToken As String, ByVal UserDefinedFieldID As Integer) As PFDataResponse(Of UserDefinedValuesModelForGetUserDefinedValueForAllTenants)
        Dim rm As New RentManagerAPIHelper
        ' Asks for one field's values across all tenants; the caller keeps only those of the
        ' tenants it has rows for.
        Dim FullURI As String = "/Tenants/UserDefinedValues?filters=UserDefinedFieldID,eq," & UserDefinedFieldID.ToString() & "&fields=UserDefinedFieldID,ParentID,Value"
        Return rm.GetRentManagerData(Of UserDefinedValuesModelForGetUserDefinedValueForAllTenants)(RestURL, APIToken, FullURI)

    End Function
    Public Function GetCurrentTenantRecurringChargesForChargeType(ByVal RestURL As String, ByVal APIToken As String, ByVal ChargeTypeID As Integer) As PFDataResponse(Of RecurringChargeModelForGetCurrentTenantRecurringChargesForChargeType)

        ' The search bounds FromDate and ToDate against today's local date with the len and gen
        ' operators and restricts it to this charge type and EntityType 1. It also embeds unit
        ' with property, tenant and charge type so the nested model classes fill in.
        Dim rm As New RentManagerAPIHelper
        ' filter ToDate as yyyy-mm-dd otherwise the API will consider 1970 year for the filter! (so does for others)
        Dim RecurrChargesFullURL As String = "/RecurringCharges/Search?filterExpression=FromDate,len," & Date.Today.ToString("yyyy-MM-dd") & ";ToDate,gen," & Date.Today.ToString("yyyy-MM-dd") &
            ";ChargeTypeID,eq," & ChargeTypeID.ToString() & ";EntityType,eq,1" &
            "&embeds=Unit.Property,Tenant,ChargeType" &
            "&fields=Amount,Comment,Frequency,FromDate,PropertyID,RecurringChargeID,TenantID,ToDate,UnitID,ChargeTypeID,Unit.Name,Unit.Property.PropertyID,Unit.Property.Shortname,Tenant(TenantDisplayID,FirstName,LastName),ChargeType.Name"
        Return rm.GetRentManagerData(Of RecurringChargeModelForGetCurrentTenantRecurringChargesForChargeType)(RestURL, APIToken, RecurrChargesFullURL)

    End Function
    ''' <summary>
    ''' Has the same signature as the base method, so Overloads hides the base version for calls
    ''' made through this class. It runs the base query and deserializes its JSON text into the
    ''' report model.
    ''' </summary>
    Public Overloads Function GetBalanceDueReport(ByVal RestURL As String, ByVal APIToken As String, ByVal AsOfDate As Date, ByVal TenantStatus As TenantStatus, ByVal ValuesToInclude As String, ByVal ValuesToIncludeAmount As Decimal) As RenriBex.Tenants.TenantModelForBalanceDueReport

        Dim RMQueryResult = MyBase.GetBalanceDueReport(RestURL, APIToken, AsOfDate, TenantStatus, ValuesToInclude, ValuesToIncludeAmount)
        Dim ReturnObject As RenriBex.Tenants.TenantModelForBalanceDueReport = Nothing
        ' Returns Nothing when the base call reports a nonzero ReturnCode or no JSON, so callers
        ' must check for Nothing.
        If RMQueryResult.ReturnCode = 0 And Not String.IsNullOrEmpty(RMQueryResult.ReturnDataAsJSON) Then

            ReturnObject = JsonConvert.DeserializeObject(Of RenriBex.Tenants.TenantModelForBalanceDueReport)(RMQueryResult.ReturnDataAsJSON)

        End If

        Return ReturnObject

    End Function
End Class
