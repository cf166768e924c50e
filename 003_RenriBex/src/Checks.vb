''' <summary>
''' Searches, creates and deletes checks through the Rent Manager REST API, and the class also
''' serves as the shape each check is serialized to and deserialized from. GetChecks turns a
''' CheckFilterParameters into semicolon-separated filter, field and embed strings and posts them to
''' the search endpoint. CreateChecks turns a CreateChecksParameters into a SaveOptions query string
''' and posts the checks as a JSON array, while DeleteCheck puts its flags into the URL. Each method
''' builds its own RentManagerAPIHelper and shares no state with the others, so no call order is
''' needed.
''' </summary>
Public Class Checks

#Region "Properties"

    Public Property ID As Integer
    Public Property AccountID As Integer
    Public Property AccountType As String
    Public Property Reference As String
    Public Property Comment As String
    Public Property Amount As Decimal
    Public Property TransactionDate As Date
    Public Property TransactionType As String
    Public Property BankID As Integer
    Public Property Payee As String

    ''' <summary>
    ''' Created empty so that detail lines can be added to a new check without first assigning a
    ''' list.
    ''' </summary>
    Public Property CheckDetails As New List(Of CheckDetails)

#End Region

#Region "API Functions"

    ''' <summary>
    ''' Builds a search for checks from the filter and returns the typed response. Every filter
    ''' clause is optional, and with none set the filter expression is an empty string.
    ''' </summary>
    Public Function GetChecks(RestURL As String, APIToken As String, Filter As CheckFilterParameters) As PFDataResponse(Of Checks)
        ' Setup Account Filters
        Dim strAccountFilter As String = String.Empty
        ' A Nothing or empty AccountIDs list adds no clause. For IDs 5 and 9 the clause is
        ' AccountID,in,(5,9); with its trailing semicolon.
        If Not Filter.AccountIDs Is Nothing Then
            If Filter.AccountIDs.Count > 0 Then
                ' Process Account IDs
                strAccountFilter = "AccountID,in," &
                                    "(" &
                                    String.Join(",", Filter.AccountIDs.Select(Function(x) x.ToString).ToArray) &
                                    ");"
            End If
        End If

        ' Setup Check Filters
        Dim strCheckFilter As String = String.Empty
        If Not Filter.CheckIDs Is Nothing Then
            If Filter.CheckIDs.Count > 0 Then
                ' Process Check IDs
                strCheckFilter = "ID,in," &
                                    "(" &
                                    String.Join(",", Filter.CheckIDs.Select(Function(x) x.ToString).ToArray) &
                                    ");"
            End If
        End If

        ' Setup the Date Filters
        Dim strFromDate As String = String.Empty
        ' An unset Date holds Nothing, which is Date.MinValue, so a default FromDate or ToDate
        ' adds no bound. Both bounds are inclusive (ge and le) and are sent as yyyy-MM-dd.
        If Filter.FromDate <> Nothing Then
            strFromDate = "TransactionDate,ge," & Filter.FromDate.ToString("yyyy-MM-dd") & ";"
        End If
        Dim strToDate As String = String.Empty
        If Filter.ToDate <> Nothing Then
            strToDate = "TransactionDate,le," & Filter.ToDate.ToString("yyyy-MM-dd") & ";"
        End If

        ' Compile filter string
        Dim filters = (strFromDate & strToDate & strAccountFilter & strCheckFilter).TrimEnd(";")

        ' Setup the fields
        Dim fields = ("ID,AccountID,AccountType,Reference,Comment,Amount,TransactionDate,TransactionType,BankID,Payee," &
                        If((Filter.IncludeCheckDetails Or Filter.IncludeCheckDetailsProperty Or Filter.IncludeCheckDetailsUnit),
                           $"CheckDetails(CheckID,CheckDetailID,GLAccountID,PropertyID,UnitID,Is1099,Amount,Comment{((If(Filter.IncludeCheckDetailsProperty, ",Property.PropertyID,Property.Name,Property.Shortname", String.Empty)) & (If(Filter.IncludeCheckDetailsUnit, ",Unit.UnitID,Unit.Name", String.Empty)))}),", String.Empty)
                        ).TrimEnd(",")

        ' Setup the embeds
        Dim embeds = ((If(Filter.IncludeCheckDetails And Not Filter.IncludeCheckDetailsProperty And Not Filter.IncludeCheckDetailsUnit, "CheckDetails,", String.Empty)) &
                        If(Filter.IncludeCheckDetailsProperty, "CheckDetails.Property,", String.Empty) & If(Filter.IncludeCheckDetailsUnit, "CheckDetails.Unit,", String.Empty)
                        ).TrimEnd(",")

        ' Setup the URL
        Dim URL As String = "/Checks/Search"


        ' Execute the Get
        Dim options As New RentManagerAPIHelper.GetOptionsModel With {
            .Embeds = embeds,
            .FilterExpression = filters,
            .Fields = fields,
            .PageNumber = -1,
            .PageSize = -1
        }

        Dim RMAPIHelper As New RentManagerAPIHelper
        ' The search is sent as a POST carrying the options model rather than as a query string.
        Return RMAPIHelper.PostRentManagerData(Of Checks)(RestURL, APIToken, URL, options)
    End Function

    ''' <summary>
    ''' Deletes one check and sends all four delete options on every call. Each Boolean is written
    ''' with ToString, so the defaults give
    ''' DoNotPerformManagementFeeRollback,False;IgnoreHardClose,False and so on, and the URL order
    ''' differs from the parameter order.
    ''' </summary>
    Public Function DeleteCheck(RestURL As String, APIToken As String, CheckID As Integer, Optional DoNotPerformManagementFeeRollback As Boolean = False, Optional IgnoreCheckReconcileWarning As Boolean = False, Optional IgnoreHardClose As Boolean = False, Optional IgnoreReconcileWarning As Boolean = False) As PFDataResponse
        Dim PFResp As New PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper

        ' Attempt to delete

        Dim URL As String = "/Checks/" & CheckID.ToString & "?deleteOptions=DoNotPerformManagementFeeRollback," & DoNotPerformManagementFeeRollback.ToString &
            ";IgnoreHardClose," & IgnoreHardClose.ToString &
            ";IgnoreCheckReconcileWarning," & IgnoreCheckReconcileWarning.ToString &
            ";IgnoreReconcileWarning," & IgnoreReconcileWarning.ToString
        Dim RMAPIResp As RMAPIResponse = RMAPIHelper.DeleteRentManagerData(RestURL, APIToken, URL)
        ' The result is returned as ProcessRMAPIError leaves it, with no other handling of the
        ' response here.
        PFResp.ProcessRMAPIError(RMAPIResp, False)
        Return PFResp
    End Function

    ''' <summary>
    ''' Posts the whole list in one request. A save option is sent only for a parameter that is not
    ''' Nothing; an unset option is left out of the URL.
    ''' </summary>
    Public Function CreateChecks(RestURL As String, APIToken As String, Checks As List(Of Checks), Parms As CreateChecksParameters) As PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim PFResp As New PFDataResponse

        ' Setup the URL
        Dim URL As String = "/Checks"
        ' Each set option is appended as Name,Value; with a trailing semicolon. Setting only
        ' IgnoreHardClose to True gives /Checks?SaveOptions=IgnoreHardClose,True;
        Dim strSaveOptions As String = String.Empty
        If Not Parms.IgnoreBudgetWarning Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnoreBudgetWarning," & Parms.IgnoreBudgetWarning.ToString & ";"
        End If
        If Not Parms.IgnoreCheckAddPriv Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnoreCheckAddPriv," & Parms.IgnoreCheckAddPriv.ToString & ";"
        End If
        If Not Parms.IgnoreDuplicateCheckNumber Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnoreDuplicateCheckNumber," & Parms.IgnoreDuplicateCheckNumber.ToString & ";"
        End If
        If Not Parms.IgnoreFutureDateWarning Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnoreFutureDateWarning," & Parms.IgnoreFutureDateWarning.ToString & ";"
        End If
        If Not Parms.IgnoreHardClose Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnoreHardClose," & Parms.IgnoreHardClose.ToString & ";"
        End If
        If Not Parms.IgnoreOwnerOverdraftCheck Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnoreOwnerOverdraftCheck," & Parms.IgnoreOwnerOverdraftCheck.ToString & ";"
        End If
        If Not Parms.IgnorePropBankSettings Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnorePropBankSettings," & Parms.IgnorePropBankSettings.ToString & ";"
        End If
        If Not Parms.IgnorePropDefaultBankWarning Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnorePropDefaultBankWarning," & Parms.IgnorePropDefaultBankWarning.ToString & ";"
        End If
        If Not Parms.IgnoreReconcileWarning Is Nothing Then
            strSaveOptions = strSaveOptions & "IgnoreReconcileWarning," & Parms.IgnoreReconcileWarning.ToString & ";"
        End If
        If Not Parms.UpdateCheckNumberPref Is Nothing Then
            strSaveOptions = strSaveOptions & "UpdateCheckNumberPref," & Parms.UpdateCheckNumberPref.ToString & ";"
        End If
        ' With no option set, the URL stays /Checks with no query string.
        If strSaveOptions.Length > 0 Then
            URL = String.Format("{0}?{1}{2}", URL, "SaveOptions=", strSaveOptions)
        End If

        ' Build the JSON body
        Dim jsnSerializerSettings As New Newtonsoft.Json.JsonSerializerSettings
        ' Unspecified makes the serializer write dates without a time zone offset, so
        ' TransactionDate is sent as its clock value.
        jsnSerializerSettings.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified
        ' The list serializes as a JSON array, with each check carrying its CheckDetails list.
        Dim body As String = Newtonsoft.Json.JsonConvert.SerializeObject(Checks, jsnSerializerSettings)

        ' Make the request
        Dim RMAPIResp As RMAPIResponse = RMAPIHelper.PostRentManagerData(RestURL, APIToken, URL, body)
        PFResp.ProcessRMAPIError(RMAPIResp, False)
        Return PFResp
    End Function

#End Region

#Region "Classes"

    ''' <summary>
    ''' FromDate and ToDate default to Nothing, which GetChecks reads as no bound. Nothing or empty
    ''' ID lists likewise add no clause, and the three include flags control the fields and embeds.
    ''' </summary>
    Public Class CheckFilterParameters
        Public Property FromDate As Date = Nothing
        Public Property ToDate As Date = Nothing

        Public Property AccountIDs As List(Of Integer)
        Public Property CheckIDs As List(Of Integer)

        Public Property IncludeCheckDetails As Boolean
        Public Property IncludeCheckDetailsProperty As Boolean
        Public Property IncludeCheckDetailsUnit As Boolean

    End Class

    ''' <summary>
    ''' Each option has three states: Nothing leaves it out of the SaveOptions query, while True or
    ''' False is sent as written.
    ''' </summary>
    Public Class CreateChecksParameters
        Public Property IgnoreBudgetWarning As Nullable(Of Boolean)
        Public Property IgnoreCheckAddPriv As Nullable(Of Boolean)
        Public Property IgnoreDuplicateCheckNumber As Nullable(Of Boolean)
        Public Property IgnoreFutureDateWarning As Nullable(Of Boolean)
        Public Property IgnoreHardClose As Nullable(Of Boolean)
        Public Property IgnoreOwnerOverdraftCheck As Nullable(Of Boolean)
        Public Property IgnorePropBankSettings As Nullable(Of Boolean)
        Public Property IgnorePropDefaultBankWarning As Nullable(Of Boolean)
        Public Property IgnoreReconcileWarning As Nullable(Of Boolean)
        Public Property UpdateCheckNumberPref As Nullable(Of Boolean)
    End Class

#End Region


End Class
