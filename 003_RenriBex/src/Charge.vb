' Models a charge record and holds the calls that read and write charges, mostly through
' RentManagerAPIHelper and partly through direct SQL via MySQLHelper. Write paths serialize
' charges to JSON, post or delete them at the /Charges resource, and pass the RMAPIResponse to
' PFDataResponse.ProcessRMAPIError, so callers read the outcome from the returned response. Read
' paths build a filter string of field,operator,value triples joined by semicolons, trim the
' trailing separator, and either post it inside a search model or append it to the query string.
' Each method creates its own helper, and only EditCharge reads the instance's own properties.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Public Class Charge
    Public Property ID As Integer
    Public Property ChargeID As Integer
    Public Property AccountID As Integer
    Public Property UnitID As Integer
    Public Property PropertyID As Integer
    Public Property ChargeTypeID As Integer
    Public Property Amount As Decimal
    Public Property AmountAllocated As Decimal
    Public Property IsFullyAllocated As Boolean
    Public Property Comment As String
    Public Property TransactionDate As DateTime
    ''' <summary>
    ''' Text placed in the AccountType filter when GetCharges is asked for tenant charges; the other
    ''' account types use literals written inline there.
    ''' </summary>
    Public Const AccountTypeTenant As String = "Customer"
    Public Property AccountType As String
    ''' <summary>
    ''' Unit, Property, ChargeType and Allocations are requested from the API only when GetCharges
    ''' sets the matching Include flag, so they may be Nothing on charges read without it.
    ''' </summary>
    Public Property Unit As Units
    Public Property [Property] As Properties
    Public Property ChargeType As ChargeType
    Public Property Allocations As List(Of Allocation)

    ''' <summary>
    ''' Chooses the IsFullyAllocated condition in GetChargesForTenants; All adds no condition, so
    ''' charges in both states come back.
    ''' </summary>
    Public Enum ChargeAllocationStatus
        FullyAllocated
        NotFullyAllocated
        All
    End Enum

    ''' <summary>
    ''' Saves this charge by posting it as a single JSON object; FieldsToSave is appended unchanged
    ''' as the fields query, so the caller must pass a comma-separated list of property names.
    ''' </summary>
    Public Function EditCharge(RestURL As String, APIToken As String, FieldsToSave As String) As PFDataResponse
        Dim toReturn As New PFDataResponse
        Dim rmHelper As New RentManagerAPIHelper
        Dim apiResponse As RMAPIResponse
        Dim MandatesAsJson As String
        Dim Resource As String
        ' With Unspecified the kind of each DateTime is reset before writing, so TransactionDate
        ' goes out as its clock time with no zone suffix or UTC conversion.
        Dim Settings As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        }

        ' No NullValueHandling is set, so every public property is written, Nothing ones as null;
        ' the fields query below names which of them are meant to be saved.
        MandatesAsJson = JsonConvert.SerializeObject(Me, Settings)
        Resource = "/Charges" & "?fields=" & FieldsToSave
        apiResponse = rmHelper.PostRentManagerData(RestURL, APIToken, Resource, MandatesAsJson)
        toReturn.ProcessRMAPIError(apiResponse, False)

        Return toReturn
    End Function
    ''' <summary>
    ''' Same as EditCharge but posts the whole list as one JSON array in a single request, so one
    ''' call covers many charges and one response reports the result.
    ''' </summary>
    Public Function EditCharges(RestURL As String, APIToken As String, Charges As List(Of Charge), FieldsToSave As String) As PFDataResponse
        Dim toReturn As New PFDataResponse
        Dim rmHelper As New RentManagerAPIHelper
        Dim apiResponse As RMAPIResponse
        Dim MandatesAsJson As String
        Dim Resource As String
        Dim Settings As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        }

        MandatesAsJson = JsonConvert.SerializeObject(Charges, Settings)
        Resource = "/Charges" & "?fields=" & FieldsToSave
        apiResponse = rmHelper.PostRentManagerData(RestURL, APIToken, Resource, MandatesAsJson)
        toReturn.ProcessRMAPIError(apiResponse, False)

        Return toReturn
    End Function

    ''' <summary>
    ''' Deletes one charge by ID; each optional flag is sent as a Name,Value pair inside the
    ''' deleteOptions query, and all five pairs are always sent.
    ''' </summary>
    Public Function DeleteCharge(RestURL As String, APIToken As String, ChargeID As Integer, Optional IgnoreCOGSJournalImpacted As Boolean = False, Optional IgnoreHardClose As Boolean = False, Optional IgnorePostingRollbackWarning As Boolean = False, Optional IgnoreReconcileWarning As Boolean = False, Optional RollbackPosting As Boolean = False) As PFDataResponse
        Dim toReturn As New PFDataResponse
        Dim apiResponse As RMAPIResponse
        Dim rmHelper As New RentManagerAPIHelper
        Dim sURL As String

        ' Boolean.ToString gives "True" or "False", so ChargeID 42 with defaults yields
        ' /Charges/42?deleteOptions=IgnoreCOGSJournalImpacted,False;IgnoreHardClose,False;IgnorePostingRollbackWarning,False;IgnoreReconcileWarning,False;RollbackPosting,False.
        sURL = "/Charges/" & ChargeID.ToString & "?deleteOptions=IgnoreCOGSJournalImpacted," & IgnoreCOGSJournalImpacted.ToString & ";" &
            "IgnoreHardClose," & IgnoreHardClose.ToString & ";" &
            "IgnorePostingRollbackWarning," & IgnorePostingRollbackWarning.ToString & ";" &
            "IgnoreReconcileWarning," & IgnoreReconcileWarning.ToString & ";" &
            "RollbackPosting," & RollbackPosting.ToString
        apiResponse = rmHelper.DeleteRentManagerData(RestURL, APIToken, sURL)
        toReturn.ProcessRMAPIError(apiResponse, False)
        Return toReturn
    End Function

    Public Class MoveInModel
        Public Property ChargeTypeID As Integer
        Public Property UnitID As Integer
        Public Property Amount As Decimal
        Public Property Comment As String
        Public Property TransactionDate As Date
    End Class

    ''' <summary>
    ''' Input to GetCharges; a Nothing or empty list adds no condition for that field, and each
    ''' Include flag adds both a nested field list and an embed.
    ''' </summary>
    Public Class ChargeFilterParameters
        Public Property PropertyIDs As List(Of Integer)
        ''' <summary>
        ''' Date.MinValue equals Nothing for a Date, so leaving either date at its default skips
        ''' that bound in GetCharges.
        ''' </summary>
        Public Property FromDate As Date = Date.MinValue
        Public Property ToDate As Date = Date.MinValue
        ''' <summary>
        ''' Only Tenant, Prospect, Owner or Unassociated are accepted; any other value makes
        ''' GetCharges return an error without calling the API.
        ''' </summary>
        Public Property AccountType As RentManagerAPIHelper.EntityType
        Public Property AccountIDs As List(Of Integer)
        Public Property ChargeIDs As List(Of Integer)
        Public Property ChargeTypeIDs As List(Of Integer)
        Public Property IncludeChargeTypeInfo As Boolean
        Public Property IncludePropertyInfo As Boolean
        Public Property IncludeUnitInfo As Boolean
        Public Property IncludeAllocations As Boolean
    End Class
    ''' <summary>
    ''' Reads charges straight from the database; dates are compared as yyyy-MM-dd text, so both
    ''' bounds are whole days and inclusive.
    ''' </summary>
    Public Function GetChargesForDateRange(ConnectionString As String, FromDate As Date, Optional ToDate As Date = Nothing) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim strSQL As String

        strSQL = "SELECT * from Charges C " &
            "WHERE C.TransactionDate >= '" & FromDate.ToString("yyyy-MM-dd") & "' "
        ' An omitted ToDate arrives as Date.MinValue, which equals Nothing, so the query then has
        ' no upper bound.
        If ToDate <> Nothing Then
            strSQL &= "AND C.TransactionDate <= '" & ToDate.ToString("yyyy-MM-dd") & "' "
        End If

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function
    ''' <summary>
    ''' Inner joins mean a charge is returned only when its account has a user-defined value row
    ''' with the given field ID and its charge type exists; rows are further limited to one account
    ''' type code and one fixed transaction date.
    ''' </summary>
    Public Function GetRenvaroCharges(ConnectionString As String) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim strSQL As String

        strSQL = "SELECT C.ChargeID, A.AccountID, UDV.UDFValue AS BuildiumID, A.Name AS Tenant, CT.Name AS ChargeType, C.Amount, C.Comment " &
                 "From charges C " &
                 "INNER Join accounts A ON C.AccountID = A.AccountID " &
                 "INNER Join userdefinedvalues UDV ON A.AccountID = UDV.EntityKeyID And UDV.UserDefinedFieldID = 160 " &
                 "INNER Join chargetypes CT ON C.ChargeTypeID = CT.ChargeTypeID " &
                 "WHERE A.AccountType = 2 And C.TransactionDate = '2020-12-31' "
        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function
    ''' <summary>
    ''' Same query as GetRenvaroCharges, restricted to rows whose Amount is zero.
    ''' </summary>
    Public Function GetRenvaroZeroCharges(ConnectionString As String) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim strSQL As String

        strSQL = "SELECT C.ChargeID, A.AccountID, UDV.UDFValue AS BuildiumID, A.Name AS Tenant, CT.Name AS ChargeType, C.Amount, C.Comment " &
                 "From charges C " &
                 "INNER Join accounts A ON C.AccountID = A.AccountID " &
                 "INNER Join userdefinedvalues UDV ON A.AccountID = UDV.EntityKeyID And UDV.UserDefinedFieldID = 160 " &
                 "INNER Join chargetypes CT ON C.ChargeTypeID = CT.ChargeTypeID " &
                 "WHERE A.AccountType = 2 And C.TransactionDate = '2020-12-31' " &
                 "AND C.Amount = 0 "

        Return MySQLHelper.GetDataTable(ConnectionString, strSQL)
    End Function

    Public Class MailingCharges
        Public Property MailingID As Integer
        Public Property InvoiceID As Integer
        Public Property InvoiceDate As Date
        Public Property InvoiceTotalAmount As Decimal
        Public Property InvoiceDetailAmount As Decimal
        Public Property SenderEmail As String
        Public Property CostCode As String
        Public Property [Property] As String
        Public Property Unit As String
        Public Property Comment As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Street As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
    End Class


    ''' <summary>
    ''' Lists open receivables for one owner, or for all owners when OwnerID stays -1, and reshapes
    ''' the JSON into a DataTable with editable payment columns.
    ''' </summary>
    Public Function GetOpenOwnerCharges(RestURL As String, APIToken As String, Optional OwnerID As Integer = -1, Optional FromDate As DateTime = Nothing, Optional ToDate As DateTime = Nothing) As PFDataResponse
        Dim rmHelper As New RentManagerAPIHelper
        Dim Resource As String
        Dim apiResponse As RMAPIResponse
        Dim RowData As DataRow
        Dim JSONData As JArray
        Dim ChargeData As JObject
        Dim toReturn As New PFDataResponse
        Dim dt As New DataTable
        Dim strOwnerID As String = String.Empty
        Dim Filter As String = String.Empty

        ' The trailing slash is added only here, so the default gives /Owners/OpenReceivables and
        ' OwnerID 5 gives /Owners/5/OpenReceivables.
        If OwnerID <> -1 Then
            strOwnerID = OwnerID.ToString & "/"
        End If

        ' Nothing equals DateTime.MinValue, so a date counts as set only when it differs from
        ' that; with both set the query becomes
        ' ?filters=TransactionDate,ge,<from>;TransactionDate,le,<to>.
        If FromDate <> Nothing Or ToDate <> Nothing Then
            Filter = "?filters="
            If FromDate <> Nothing Then
                ' Uses the same "yyyy-MM-dd" format as the other date filters in this class.
                Filter &= "TransactionDate,ge," & FromDate.ToString("yyyy-MM-dd")
                If ToDate <> Nothing Then

                    ' The separator is written only when a second condition follows, so a single
                    ' bound leaves no trailing semicolon.
                    Filter &= ";"
                End If
            End If
            If ToDate <> Nothing Then
                Filter &= "TransactionDate,le," & ToDate.ToString("yyyy-MM-dd")
            End If
        End If

        Resource = "/Owners/" & strOwnerID & "OpenReceivables" & Filter
        apiResponse = rmHelper.GetRentManagerData(RestURL, APIToken, Resource)
        ' Errors are recorded in toReturn but the method continues, so a failed call still returns
        ' the column layout with no rows.
        toReturn.ProcessRMAPIError(apiResponse, False)

        ' Column names differ from the JSON keys: PropertyShortName maps to Property, AccountID to
        ' OwnerID and AccountName to Owner.
        dt.Columns.Add("ChargeID", GetType(Integer))
        dt.Columns.Add("PropertyID", GetType(Integer))
        dt.Columns.Add("Property", GetType(String))
        dt.Columns.Add("TransactionDate", GetType(Date))
        dt.Columns.Add("Reference", GetType(String))
        dt.Columns.Add("OwnerID", GetType(Integer))
        dt.Columns.Add("Owner", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("OriginalAmount", GetType(Decimal))
        dt.Columns.Add("AmountPaid", GetType(Decimal))
        dt.Columns.Add("AmountDue", GetType(Decimal))
        dt.Columns.Add("CurrentPayment", GetType(Decimal))
        dt.Columns.Add("Pay", GetType(Boolean))

        ' JSON is parsed only on success with a non-empty body; an empty body leaves the table
        ' without rows.
        If toReturn.ReturnCode = 0 And Not String.IsNullOrEmpty(toReturn.ReturnDataAsJSON) Then
            JSONData = JArray.Parse(toReturn.ReturnDataAsJSON)
            For Each ChargeData In JSONData
                RowData = dt.NewRow
                RowData("ChargeID") = ChargeData("ChargeID")
                RowData("PropertyID") = ChargeData("PropertyID")
                RowData("Property") = ChargeData("PropertyShortName")
                RowData("TransactionDate") = ChargeData("TransactionDate")
                RowData("OwnerID") = ChargeData("AccountID")
                RowData("Owner") = ChargeData("AccountName")
                RowData("Reference") = ChargeData("Reference")
                RowData("Description") = ChargeData("Description")
                RowData("OriginalAmount") = ChargeData("OriginalAmount")
                ' A missing AmountPaid key yields Nothing from the JObject indexer, so the column
                ' is set to 0 rather than left empty.
                If IsNothing(ChargeData("AmountPaid")) Then
                    RowData("AmountPaid") = 0
                Else
                    RowData("AmountPaid") = ChargeData("AmountPaid")
                End If

                RowData("AmountDue") = ChargeData("AmountDue")
                ' CurrentPayment and Pay are not from the API; they start at 0 and False so a
                ' caller can mark which rows to pay and how much.
                RowData("CurrentPayment") = 0
                RowData("Pay") = False
                dt.Rows.Add(RowData)
            Next
        End If
        ' The table is attached in every case, including errors, so ReturnDataAsDataTable is never
        ' left unset by this method.
        toReturn.ReturnDataAsDataTable = dt

        Return toReturn
    End Function

    ''' <summary>
    ''' Finds charges dated on or before AsOfDate for the given tenants, optionally filtered by
    ''' allocation state, through the GetByPost search endpoint.
    ''' </summary>
    Public Function GetChargesForTenants(RestURL As String, APIToken As String, TenantIDs As List(Of Tenants), AsOfDate As Date, AllocationStatus As ChargeAllocationStatus) As PFDataResponse
        Dim rmHelper As New RentManagerAPIHelper
        Dim FilterExpression As String
        Dim Resource As String
        Dim apiResponse As RMAPIResponse
        Dim toReturn As New PFDataResponse

        ' The as-of bound is always present, so even with no other conditions the filter has one
        ' term.
        FilterExpression = "TransactionDate,le," & AsOfDate.ToString("yyyy-MM-dd") & ";"
        ' When TenantIDs is Nothing no request is sent and the newly created response is returned
        ' as is.
        If TenantIDs IsNot Nothing Then
            ' An empty list adds no AccountID condition, so charges for all accounts up to
            ' AsOfDate are searched.
            If TenantIDs.Count > 0 Then
                FilterExpression &= "AccountID,in,(" & Tenants.ConvertTenantListToString(TenantIDs) & ");"
            End If
            Select Case AllocationStatus
                Case ChargeAllocationStatus.FullyAllocated
                    FilterExpression &= "IsFullyAllocated,eq,true;"
                Case ChargeAllocationStatus.NotFullyAllocated
                    FilterExpression &= "IsFullyAllocated,eq,false;"
            End Select
            ' Every term ends in a semicolon while being built; trimming the last one leaves a
            ' valid list such as TransactionDate,le,<date>;IsFullyAllocated,eq,false.
            FilterExpression = FilterExpression.TrimEnd(";"c)
            Resource = "/Charges/GetByPost"
            ' Only the listed fields are asked for, so other Charge properties come back unset.
            Dim SearchParms = JsonConvert.SerializeObject(New RentManagerAPIHelper.GetOptionsModel() With {
                    .Filters = FilterExpression,
                    .Fields = "AccountID,ChargeTypeID,Amount,AmountAllocated,PropertyID,UnitID"
                })
            apiResponse = rmHelper.PostRentManagerData(RestURL, APIToken, Resource, SearchParms)
            toReturn.ProcessRMAPIError(apiResponse, False)

        End If
        Return toReturn

    End Function

    ''' <summary>
    ''' Creates charges by posting the list as a JSON array with no fields query; the same date
    ''' settings as the edit methods apply.
    ''' </summary>
    Public Function CreateCharges(RestURL As String, APIToken As String, Charges As List(Of Charge)) As PFDataResponse
        Dim rmHelper As New RentManagerAPIHelper
        Dim apiResponse As RMAPIResponse
        Dim Resource As String
        Dim ChargesAsJson As String
        Dim Settings As New JsonSerializerSettings With {
            .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        }
        Dim toReturn As New PFDataResponse

        Resource = "/Charges"
        ChargesAsJson = Newtonsoft.Json.JsonConvert.SerializeObject(Charges, Settings)
        apiResponse = rmHelper.PostRentManagerData(RestURL, APIToken, Resource, ChargesAsJson)
        toReturn.ProcessRMAPIError(apiResponse, False)
        Return toReturn
    End Function

    ''' <summary>
    ''' General charge search: turns a ChargeFilterParameters into a filter expression, a field list
    ''' and an embed list, and posts them as one search model that returns typed Charge objects.
    ''' </summary>
    Public Function GetCharges(RestURL As String, APIToken As String, Filter As ChargeFilterParameters) As PFDataResponse(Of Charge)
        Dim Resource As String
        Dim toReturn As PFDataResponse(Of Charge)
        Dim strAccountType As String
        Dim StrAccountTypeFilter As String
        Dim strAccountIDsFilter As String = String.Empty
        Dim strChargeIDsFilter As String = String.Empty
        Dim strChargeTypeIDsFilter As String = String.Empty
        Dim strTransFromDateFilter As String = String.Empty
        Dim strTransToDateFilter As String = String.Empty
        Dim strPropertyIDsFilter As String = String.Empty
        Dim FilterExpression As String
        Dim Embeds As String
        Dim Fields As String

        ' Maps the enum to the text the AccountType filter expects; Unassociated maps to empty
        ' text and later drops the account type condition.
        Select Case Filter.AccountType
            Case RentManagerAPIHelper.EntityType.EntityTypeTenant
                strAccountType = AccountTypeTenant
            Case RentManagerAPIHelper.EntityType.EntityTypeProspect
                strAccountType = "Prospect"
            Case RentManagerAPIHelper.EntityType.EntityTypeOwner
                strAccountType = "Owner"
            Case RentManagerAPIHelper.EntityType.Unassociated
                strAccountType = String.Empty
            Case Else
                ' Returns at once with code -1001 for any other entity type, before any filter is
                ' built or request sent.
                Return New PFDataResponse(Of Charge) With {.ReturnCode = -1001, .ErrorMessage = "Must use one of the following Account Types: Tenant, Prospect, Owner"}
        End Select

        If Filter.AccountType <> RentManagerAPIHelper.EntityType.Unassociated Then
            StrAccountTypeFilter = "AccountType,eq," & strAccountType & ";"
        Else
            StrAccountTypeFilter = String.Empty
        End If
        If Filter.PropertyIDs IsNot Nothing Then
            If Filter.PropertyIDs.Count > 0 Then
                ' PropertyIDs {3, 7} becomes PropertyID,in,(3,7); and the other ID lists are built
                ' the same way.
                strPropertyIDsFilter = "PropertyID,in,(" & String.Join(",", Filter.PropertyIDs.Select(Function(x) x.ToString).ToArray) & ");"
            End If
        End If
        If Filter.AccountIDs IsNot Nothing Then
            If Filter.AccountIDs.Count > 0 Then
                strAccountIDsFilter = "AccountID,in,(" & String.Join(",", Filter.AccountIDs.Select(Function(x) x.ToString).ToArray) & ");"
            End If
        End If
        If Filter.ChargeIDs IsNot Nothing Then
            If Filter.ChargeIDs.Count > 0 Then
                strChargeIDsFilter = "ChargeID,in,(" & String.Join(",", Filter.ChargeIDs.Select(Function(x) x.ToString).ToArray) & ");"
            End If
        End If
        If Filter.ChargeTypeIDs IsNot Nothing Then
            If Filter.ChargeTypeIDs.Count > 0 Then
                strChargeTypeIDsFilter = "ChargeTypeID,in,(" & String.Join(",", Filter.ChargeTypeIDs.Select(Function(x) x.ToString).ToArray) & ");"
            End If
        End If
        If Filter.FromDate <> Nothing Then
            strTransFromDateFilter = "TransactionDate,ge," & Filter.FromDate.ToString("yyyy-MM-dd") & ";"
        End If
        If Filter.ToDate <> Nothing Then
            strTransToDateFilter = "TransactionDate,le," & Filter.ToDate.ToString("yyyy-MM-dd") & ";"
        End If


        ' Empty parts add nothing, so only the conditions actually set appear; the trailing
        ' semicolon is then trimmed, and with no conditions the expression is empty.
        FilterExpression = strTransFromDateFilter & strTransToDateFilter & StrAccountTypeFilter & strPropertyIDsFilter & strAccountIDsFilter & strChargeIDsFilter & strChargeTypeIDsFilter
        FilterExpression = FilterExpression.TrimEnd(";"c)

        ' Each nested field list is paired with the embed of the same name below; turning on a
        ' flag in one without the other would leave the embed and its fields out of step.
        Fields =
            "AccountID,AccountType,Amount,AmountAllocated,ChargeID,ChargeTypeID,Comment,PropertyID,Reference,TransactionDate,TransactionType,UnitID,IsFullyAllocated," &
            If(Filter.IncludeChargeTypeInfo, "ChargeType(Name,Description,GLAccountID,DefaultAmount,IsActive),", String.Empty) &
            If(Filter.IncludeUnitInfo, "Unit(Name),", String.Empty) &
            If(Filter.IncludeAllocations, "Allocations(AllocationID,PaymentID,ChargeID,PropertyID,Amount),", String.Empty) &
            If(Filter.IncludePropertyInfo, "Property(PropertyID,Name,ShortName),", String.Empty)
        ' Trimming the trailing comma matters when the last included group is the base list or a
        ' nested group ending in a comma.
        Fields = Fields.TrimEnd(","c)

        ' Empty when no Include flag is set, after trimming, so no related objects are requested.
        Embeds = If(Filter.IncludeChargeTypeInfo, "ChargeType,", String.Empty) &
            If(Filter.IncludeUnitInfo, "Unit,", String.Empty) &
            If(Filter.IncludeAllocations, "Allocations,", String.Empty) &
            If(Filter.IncludePropertyInfo, "Property,", String.Empty)
        Embeds = Embeds.TrimEnd(","c)

        Resource = "/Charges/Search"
        ' PageNumber and PageSize are both passed as -1 on every search made here.
        Dim SearchParms = New RentManagerAPIHelper.GetOptionsModel() With {
            .Embeds = Embeds,
            .FilterExpression = FilterExpression,
            .Fields = Fields,
            .PageNumber = -1,
            .PageSize = -1
        }
        Dim rmHelper2 As New RentManagerAPIHelper
        toReturn = rmHelper2.PostRentManagerData(Of Charge)(RestURL, APIToken, Resource, SearchParms)
        Return toReturn
    End Function
End Class
