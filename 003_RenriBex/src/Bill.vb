' Models a bill with its detail lines and vendor, and wraps the remote REST API's bill endpoints
' along with one direct SQL query. Most operations follow one path: serialize a model with
' Newtonsoft.Json using unspecified date-time zone handling, build a resource path with query
' options, send it through a new API helper, then pass the raw RMAPIResponse to
' PFDataResponse.ProcessRMAPIError and return that response. GetBills instead packs a filter
' expression, a field list and an embed list into a search options object and returns the helper's
' typed response directly. Every public method except Create ignores the bill's own fields, so it
' can be called on any Bill, including an empty one. The nested classes are request and option
' shapes whose property names become JSON keys or query option names.
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Microsoft.Data.SqlClient

Public Class Bill
#Region "Variable Declarations"
    Private _ID As Integer
    Private _AccountID As Integer
    Private _Reference As String
    Private _Comment As String
    Private _Amount As Decimal
    Private _TransactionDate As Date
    Private _PostDate As Date
    Private _DueDate As Date
    Private _BillDetails As List(Of BillDetail)
    Private _AccountType As String
    Private _DefaultBankOption As String
    Private _PayMethod As String
    Private _TermID As Integer
    Private _Vendor As Vendor
    Private _MetaTag As String
    Private _IsFullyAllocated As Boolean
    Private _FileAttachments As List(Of FileAttachment)
#End Region

    ''' <summary>
    ''' Only BillDetails gets a starting list, so detail lines can be added at once; FileAttachments
    ''' and Vendor stay Nothing until assigned, so code reading them must check for Nothing.
    ''' </summary>
    Public Sub New()
        BillDetails = New List(Of BillDetail)
    End Sub

#Region "Public Properties"

    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(ByVal value As Integer)
            _AccountID = value
        End Set
    End Property

    Public Property Reference() As String
        Get
            Return _Reference
        End Get
        Set(ByVal value As String)
            _Reference = value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal value As String)
            _Comment = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Return _Amount
        End Get
        Set(ByVal value As Decimal)
            _Amount = value
        End Set
    End Property

    Public Property TransactionDate() As Date
        Get
            Return _TransactionDate
        End Get
        Set(ByVal value As Date)
            _TransactionDate = value
        End Set
    End Property

    Public Property PostDate() As Date
        Get
            Return _PostDate
        End Get
        Set(ByVal value As Date)
            _PostDate = value
        End Set
    End Property

    Public Property DueDate() As Date
        Get
            Return _DueDate
        End Get
        Set(ByVal value As Date)
            _DueDate = value
        End Set
    End Property

    Public Property BillDetails() As List(Of BillDetail)
        Get
            Return _BillDetails
        End Get
        Set(ByVal value As List(Of BillDetail))
            _BillDetails = value
        End Set
    End Property

    Public Property AccountType() As String
        Get
            Return _AccountType
        End Get
        Set(ByVal value As String)
            _AccountType = value
        End Set
    End Property

    Public Property DefaultBankOption() As String
        Get
            Return _DefaultBankOption
        End Get
        Set(ByVal value As String)
            _DefaultBankOption = value
        End Set
    End Property

    Public Property PayMethod() As String
        Get
            Return _PayMethod
        End Get
        Set(ByVal value As String)
            _PayMethod = value
        End Set
    End Property

    Public Property TermID() As Integer
        Get
            Return _TermID
        End Get
        Set(ByVal value As Integer)
            _TermID = value
        End Set
    End Property

    Public Property Vendor() As Vendor
        Get
            Return _Vendor
        End Get
        Set(ByVal value As Vendor)
            _Vendor = value
        End Set
    End Property

    Public Property MetaTag() As String
        Get
            Return _MetaTag
        End Get
        Set(ByVal value As String)
            _MetaTag = value
        End Set
    End Property

    Public Property IsFullyAllocated() As Boolean
        Get
            Return _IsFullyAllocated
        End Get
        Set(ByVal value As Boolean)
            _IsFullyAllocated = value
        End Set
    End Property

    Public Property FileAttachments() As List(Of FileAttachment)
        Get
            Return _FileAttachments
        End Get
        Set(ByVal value As List(Of FileAttachment))
            _FileAttachments = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Posts this bill as a single JSON object built from all of its public properties. With the
    ''' default flag the path is "/Bills/?SaveOptions=IgnoreDuplicateReferenceCheck,False", because
    ''' Boolean.ToString yields True or False. Nothing returned by the call is copied back into this
    ''' instance; only the processed response is returned.
    ''' </summary>
    Public Function Create(ByVal RestURL As String, ByVal APIToken As String, Optional ByVal IgnoreDuplicateReferenceCheck As Boolean = False) As PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim RestOptions As String
        RestOptions = "/Bills/?SaveOptions=IgnoreDuplicateReferenceCheck," & IgnoreDuplicateReferenceCheck.ToString
        Dim jsonSerlizerSettings As New JsonSerializerSettings
        ' Unspecified makes the serializer write Date values without a time-zone offset, so the
        ' API receives the clock value that was set rather than a shifted one.
        jsonSerlizerSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        Dim jsonData As String = JsonConvert.SerializeObject(Me, jsonSerlizerSettings)
        
        Dim ReturnInfo As RMAPIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, RestOptions, jsonData)
        PFResponse.ProcessRMAPIError(ReturnInfo, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' Posts the whole list as one JSON array in a single request. With ReturnBillDetails True and
    ''' the default duplicate flag, the path is
    ''' "/Bills?SaveOptions=IgnoreDuplicateReferenceCheck,False&amp;embeds=BillDetails"; unlike
    ''' Create, there is no slash before the question mark.
    ''' </summary>
    Public Function CreateBills(ByVal RestURL As String, ByVal APIToken As String, ByVal Bills As List(Of Bill),
                                Optional ByVal ReturnBillDetails As Boolean = False,
                                Optional ByVal IgnoreDuplicateReferenceCheck As Boolean = False) As PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse

        Dim RestOptions As String
        ' The + binds tighter than & here, but both only join strings, so the optional embed
        ' suffix still lands at the very end.
        RestOptions = "/Bills?SaveOptions=IgnoreDuplicateReferenceCheck," & IgnoreDuplicateReferenceCheck.ToString +
                       (If(ReturnBillDetails = True, "&embeds=BillDetails", String.Empty))

        Dim jsonSerlizerSettings As New JsonSerializerSettings
        jsonSerlizerSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        Dim jsonData As String = JsonConvert.SerializeObject(Bills, jsonSerlizerSettings)

        Dim ReturnInfo As RMAPIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, RestOptions, jsonData)
        PFResponse.ProcessRMAPIError(ReturnInfo, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' Sends a delete for one bill ID, and all three delete options are always present, separated
    ''' by semicolons. For bill 42 with the defaults the path is
    ''' "/Bills/42?deleteOptions=IgnoreCheckReconcileWarning,False;IgnoreHardClose,False;IgnoreReconcileWarning,False".
    ''' </summary>
    Public Function DeleteBill(ByVal RestURL As String, ByVal APIToken As String, ByVal BillID As Integer,
                    Optional ByVal IgnoreCheckReconcileWarning As Boolean = False,
                    Optional ByVal IgnoreHardClose As Boolean = False,
                    Optional ByVal IgnoreReconcileWarning As Boolean = False) As PFDataResponse
        Dim PFResponse As New PFDataResponse
        Dim ReturnInfo As RMAPIResponse
        Dim RMAPI As New RentManagerAPIHelper

        Dim strRestOptions As String = "/Bills/" & BillID.ToString & "?deleteOptions=IgnoreCheckReconcileWarning," & IgnoreCheckReconcileWarning.ToString &
                                       ";IgnoreHardClose," & IgnoreHardClose.ToString &
                                       ";IgnoreReconcileWarning," & IgnoreReconcileWarning.ToString

        ReturnInfo = RMAPI.DeleteRentManagerData(RestURL, APIToken, strRestOptions)
        PFResponse.ProcessRMAPIError(ReturnInfo, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' Reads the bills and accounts tables through a connection string instead of the REST API,
    ''' joining each bill to its payee account to get the name. Dates become yyyy-MM-dd literals,
    ''' and both bounds are inclusive on BillDate.
    ''' </summary>
    Public Function GetBillsForDateRange(ByVal ConnectionString As String, ByVal FromDate As Date,
                                          Optional ByVal ToDate As Date = Nothing) As DataTable
        Dim MySQLHelper As New MySQLHelper
        Dim SQLQuery As String = _
            "SELECT B.BillID, B.PayeeAccountID, A.Name, B.BillDate, B.PostDate, B.DueDate, B.Amount " _
            & "From bills B INNER Join accounts A ON B.PayeeAccountID = A.AccountID " _
            & "WHERE B.BillDate >= '" & FromDate.ToString("yyyy-MM-dd") & "' "
        
        ' An omitted ToDate arrives as Nothing, which for a Date is its default value, so this
        ' test skips the upper bound and the range stays open-ended.
        If ToDate <> Nothing Then
            SQLQuery &= "AND B.BillDate <= '" & ToDate.ToString("yyyy-MM-dd") & "' "
        End If
        
        Return MySQLHelper.GetDataTable(ConnectionString, SQLQuery)
    End Function
    
    ''' <summary>
    ''' Serializes the disbursement model and posts it to "/Bills/DisburseAmount". SelectedIDs
    ''' starts as an empty list, so it is sent as [] rather than null when no IDs were chosen.
    ''' </summary>
    Public Function DisburseBill(
    ByVal RestURL As String,
    ByVal APIToken As String, 
    ByVal DisburseAmount As DisburseAmountModel) As PFDataResponse
        Dim PFResponse As New PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper
        
        Dim jsonSerlizerSettings As New JsonSerializerSettings
        jsonSerlizerSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        Dim jsonModel As String = JsonConvert.SerializeObject(DisburseAmount, jsonSerlizerSettings)
        Dim RestOptions As String = "/Bills/DisburseAmount"
        Dim ReturnInfo As RMAPIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, RestOptions, jsonModel)
        
        PFResponse.ProcessRMAPIError(ReturnInfo, False)
        Return PFResponse
    End Function
    
    ''' <summary>
    ''' This and GetBillPayMethods each pass a fixed enumeration name to PFDataSystem and return its
    ''' table unchanged; the two differ only in that name.
    ''' </summary>
    Public Function GetDisbursalMethods(ByVal RestURL As String,
                               ByVal APIToken As String) As DataTable
        Dim PFSystem As New PFDataSystem
        Return PFSystem.GetRentManagerAPIInformation(RestURL, APIToken, "eDisbursalMethod")
    End Function

    Public Function GetBillPayMethods(ByVal RestURL As String,
                              ByVal APIToken As String) As DataTable
        Dim PFSystem As New PFDataSystem
        Return PFSystem.GetRentManagerAPIInformation(RestURL, APIToken, "eBillPayMethod")
    End Function
    
    ''' <summary>
    ''' Hands a local file path to the helper's file upload for the bill's UploadAttachment path.
    ''' The bill is identified only by the ID in the URL.
    ''' </summary>
    Public Function AttachFileToBill(ByVal RestURL As String, ByVal APIToken As String, ByVal BillID As Integer,
                                        ByVal LocalExistingFilePath As String) As PFDataResponse
        Dim PFResponse As New PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper
        Dim RestOptions As String = "/Bills/" & BillID.ToString & "/UploadAttachment"
        Dim ReturnInfo As RMAPIResponse = RMAPI.PostRentManagerFile(RestURL, APIToken, RestOptions, LocalExistingFilePath)
        PFResponse.ProcessRMAPIError(ReturnInfo, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' Builds a search request from the filter and posts it to "/Bills/Search". The helper's typed
    ''' response is returned as is, without going through ProcessRMAPIError as the other calls do.
    ''' </summary>
    Public Function GetBills(ByVal RestURL As String, ByVal APIToken As String,
                             ByVal Filter As BillFilterParameters) As PFDataResponse(Of Bill)
        Dim VendorHasKeyfilter As String = String.Empty
        ' VendorIDs holds Vendor objects, and their VendorID values are matched against the bill's
        ' AccountID field. A list that is Nothing or empty adds no clause, so it does not narrow
        ' the search; the BillIDs and CreateUserIDs checks below work the same way.
        If Filter.VendorIDs Is Nothing = False AndAlso Filter.VendorIDs.Count > 0 Then
            VendorHasKeyfilter = "AccountID,in,(" & String.Join(",", Filter.VendorIDs.Select(Function(x) x.VendorID.ToString).ToArray) & ");"
        End If
        Dim BillHasKeyfilter As String = String.Empty
        If Filter.BillIDs Is Nothing = False AndAlso Filter.BillIDs.Count > 0 Then
            BillHasKeyfilter = "ID,in,(" & String.Join(",", Filter.BillIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If
        Dim CreateUserIDHasKeyfilter As String = String.Empty
        If Filter.CreateUserIDs Is Nothing = False AndAlso Filter.CreateUserIDs.Count > 0 Then
            CreateUserIDHasKeyfilter = "CreateUserID,in,(" & String.Join(",", Filter.CreateUserIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If
        Dim FromDateFilter As String = String.Empty
        ' A FromDate or ToDate left at its default (Nothing) adds no bound. A set date becomes an
        ' inclusive ge or le clause on TransactionDate in yyyy-MM-dd form.
        If Filter.FromDate <> Nothing Then
            FromDateFilter = "TransactionDate,ge," & Filter.FromDate.ToString("yyyy-MM-dd") & ";"
        End If

        Dim ToDateFilter As String = String.Empty
        If Filter.ToDate <> Nothing Then
            ToDateFilter = "TransactionDate,le," & Filter.ToDate.ToString("yyyy-MM-dd") & ";"
        End If

        ' Clauses are joined in a fixed order, each ending in a semicolon, and the trailing one is
        ' trimmed. Example: BillIDs {5, 7} and CreateUserIDs {3} give
        ' "ID,in,(5,7);CreateUserID,in,(3)". With no criteria the expression is empty.
        Dim FilterExpressionString As String =
                (
                FromDateFilter & ToDateFilter & VendorHasKeyfilter _
                & BillHasKeyfilter & CreateUserIDHasKeyfilter
                 ).TrimEnd(";"c)

        ' Eleven base fields are always requested, and each Include flag appends its own
        ' comma-terminated group. TrimEnd acts only on the joined optional groups. The Property,
        ' Unit and GLAccount groups name paths under BillDetails and are appended whatever
        ' IncludeBillDetails is.
        Dim FieldsForRestCall As String = "ID,AccountID,Reference,Amount,TransactionDate,PostDate,DueDate,TermID,DefaultBankOption,Comment,IsFullyAllocated," _
                +
                (
                (If(Filter.IncludeBillDetails,
                    "BillDetails(BillDetailID,BillID,PropertyID,UnitID,Amount,AmountAllocated,GLAccountID,Comment),",
                    String.Empty)) +
                (If(Filter.IncludeVendorInfo, "Vendor(VendorID,Name),", String.Empty)) +
                    (If(Filter.IncludePropertyInfo,
                        "BillDetails.Property.PropertyID,BillDetails.Property.Name,BillDetails.Property.ShortName,",
                        String.Empty)) +
                    (If(Filter.IncludeUnitInfo,
                        "BillDetails.Unit.UnitID,BillDetails.Unit.Name,",
                        String.Empty)) +
                    (If(Filter.IncludeFileAttachments,
                        "FileAttachments(FileAttachmentID,FileID,Description,EntityType,File),FileAttachments.File.Name,FileAttachments.File.DownloadURL,",
                        String.Empty)) +
                (If(Filter.IncludeGLAccountInfo,
                    "BillDetails.GLAccount.GLAccountID,BillDetails.GLAccount.Reference,BillDetails.GLAccount.Name,",
                    String.Empty))
                ).TrimEnd(","c)

        ' Embeds mirror the field groups: each flag that adds nested fields also names the related
        ' object here. Example: IncludeBillDetails and IncludeVendorInfo give "BillDetails,Vendor"
        ' after the trim.
        Dim EmbedsForRestCall As String = _
        (If(Filter.IncludeBillDetails, "BillDetails,", String.Empty)) +
                (If(Filter.IncludeVendorInfo, "Vendor,", String.Empty)) +
                (If(Filter.IncludePropertyInfo, "BillDetails.Property,", String.Empty)) +
                (If(Filter.IncludeUnitInfo, "BillDetails.Unit,", String.Empty)) _
        + (If(Filter.IncludeFileAttachments, "FileAttachments,", String.Empty)) _
        + (If(Filter.IncludeGLAccountInfo, "BillDetails.GLAccount,", String.Empty))
        EmbedsForRestCall = EmbedsForRestCall.TrimEnd(","c)

        Dim strOptions As String = "/Bills/Search"
        ' The search criteria travel in this options object, not the query string, and both paging
        ' values are set to -1.
        Dim RMOptions As New RentManagerAPIHelper.GetOptionsModel With {.Embeds = EmbedsForRestCall,
                                                                            .FilterExpression = FilterExpressionString,
                                                                            .Fields = FieldsForRestCall,
                                                                            .PageNumber = -1,
                                                                            .PageSize = -1}
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Return RentManagerAPIHelper.PostRentManagerData(Of Bill)(RestURL, APIToken, strOptions, RMOptions)

    End Function
    
    ''' <summary>
    ''' Turns each PayBillsSaveOptions property that is True into a "Name,True" pair, joining the
    ''' pairs with semicolons; options that are False are left out entirely. With
    ''' ConsolidateByVendor and IgnoreHardClose set, the path becomes
    ''' "/Bills/PayBills?SaveOptions=ConsolidateByVendor,True;IgnoreHardClose,True", and with none
    ''' set no query string is added. Pair order follows GetProperties, which reflection does not
    ''' promise to keep in declaration order.
    ''' </summary>
    Public Function PayBill(ByVal RestURL As String, ByVal APIToken As String,
                               ByVal PayBillInfo As PayBillsModel, ByVal SaveOptions As PayBillsSaveOptions) As PFDataResponse
        Dim RentManagerAPIHelper As New RentManagerAPIHelper
        Dim PFResponse As New PFDataResponse
        Dim strOptionsWithSaveOptions As String = "/Bills/PayBills"
        Dim SaveOptionsstr As String = String.Empty
        For Each attribute As System.Reflection.PropertyInfo In SaveOptions.GetType.GetProperties
            ' Each value is read through reflection as an Object, so the comparison with True is
            ' resolved at run time.
            If attribute.GetValue(SaveOptions) IsNot Nothing AndAlso attribute.GetValue(SaveOptions) = True Then
                ' The separator goes in before every pair except the first, so no trailing
                ' semicolon has to be trimmed.
                If SaveOptionsstr.Length > 0 Then
                    SaveOptionsstr &= ";"
                End If
                SaveOptionsstr &= attribute.Name & "," & attribute.GetValue(SaveOptions).ToString
            End If
        Next
        If SaveOptionsstr.Length > 0 Then
            strOptionsWithSaveOptions &= "?SaveOptions=" & SaveOptionsstr
        End If

        Dim jsonSerlizerSettings As New JsonSerializerSettings
        jsonSerlizerSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        Dim jsonData As String = JsonConvert.SerializeObject(PayBillInfo, jsonSerlizerSettings)

        Dim ReturnInfo As RMAPIResponse = RentManagerAPIHelper.PostRentManagerData(RestURL, APIToken,
                strOptionsWithSaveOptions, jsonData)
        PFResponse.ProcessRMAPIError(ReturnInfo, False)
        Return PFResponse
    End Function

    ''' <summary>
    ''' Posts the whole list with BillDetails embedded and appends FieldsToSave to the path exactly
    ''' as given, as the fields value. Every bill is still serialized in full, whatever FieldsToSave
    ''' names.
    ''' </summary>
    Public Function EditBills(ByVal RestURL As String, ByVal APIToken As String, ByVal Bills As List(Of Bill),
                            ByVal FieldsToSave As String) As PFDataResponse
        Dim PFResponse As New PFDataResponse
        Dim RMAPI As New RentManagerAPIHelper
        Dim jsonSerlizerSettings As New JsonSerializerSettings
        jsonSerlizerSettings.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
        Dim jsonData As String = JsonConvert.SerializeObject(Bills, jsonSerlizerSettings)
        Dim RestOptions As String = "/Bills?embeds=BillDetails&fields=" & FieldsToSave
        Dim ReturnInfo As RMAPIResponse = RMAPI.PostRentManagerData(RestURL, APIToken, RestOptions, jsonData)

        PFResponse.ProcessRMAPIError(ReturnInfo, False)
        Return PFResponse
    End Function
    
#End Region
#Region "Supporting Classes"

    ''' <summary>
    ''' Body for DisburseBill. Integer IDs left unset are sent as 0 rather than being left out,
    ''' because the serializer settings keep default values.
    ''' </summary>
    Public Class DisburseAmountModel
        Public Property DisbursalTypeID As Integer
        Public Property DisbursalMethodID As Integer
        Public Property SelectedIDs As List(Of Integer) = New List(Of Integer)
        Public Property Amount As Decimal
        Public Property GLAccountID As Integer
        Public Property UserDefinedFieldID As Integer
        Public Property Memo As String
        Public Property SelectedPropertyID As Integer
        Public Property SelectedUnitID As Integer
        Public Property Is1099 As Boolean
        Public Property MetaTag As String
    End Class
    
    ''' <summary>
    ''' Criteria for GetBills. List filters that are Nothing or empty and dates left at Nothing are
    ''' ignored, and each Include flag controls both a field group and an embed.
    ''' </summary>
    Public Class BillFilterParameters
        Public Property FromDate As DateTime = Nothing
        Public Property ToDate As DateTime = Nothing
        Public Property VendorIDs As List(Of Vendor)
        Public Property BillIDs As List(Of Integer)
        Public Property CreateUserIDs As List(Of Integer)
        Public Property IncludeBillDetails As Boolean
        Public Property IncludeVendorInfo As Boolean
        Public Property IncludePropertyInfo As Boolean
        Public Property IncludeUnitInfo As Boolean
        Public Property IncludeGLAccountInfo As Boolean
        Public Property IncludeFileAttachments As Boolean
    End Class
    
    ''' <summary>
    ''' One line of a payment: the amount to pay against a single bill detail.
    ''' </summary>
    Public Class PayBillInfoDetailModel
        Public Property BillDetailID As Integer
        Public Property AmountToPay As Decimal
    End Class

    ''' <summary>
    ''' One bill to pay, with its bank, its pay method and the amount for each detail. The detail
    ''' list starts empty so lines can be added directly.
    ''' </summary>
    Public Class PayBillInfoModel

        Public Property BillID As Integer
        Public Property BankID As Integer
        Public Property PayMethod As String
        Public Property PayBillInfoDetails As List(Of PayBillInfoDetailModel) = New List(Of PayBillInfoDetailModel)
    End Class

    ''' <summary>
    ''' Body posted by PayBill: the list of bills to pay, plus comments, a check date and a print
    ''' flag set once for the whole request.
    ''' </summary>
    Public Class PayBillsModel

        Public Property PayBillInfoList As List(Of PayBillInfoModel) = New List(Of PayBillInfoModel)
        Public Property Comments As String

        Public Property CheckDate As Date
        Public Property WillBePrinted As Boolean

    End Class

    ''' <summary>
    ''' Holds a list of check IDs, which starts empty rather than Nothing.
    ''' </summary>
    Public Class PayBillsSummaryModel
        Public Property CheckIDs As List(Of Integer) = New List(Of Integer)
    End Class

    ''' <summary>
    ''' Options for PayBill. Only properties set to True reach the request, and each is sent under
    ''' its declared name, so renaming a property changes the option that is sent.
    ''' </summary>
    Public Class PayBillsSaveOptions
        Public Property ConsolidateByVendor As Boolean
        Public Property GetBillsWithIssuesOnly As Boolean
        Public Property IgnoreDefaultPropertyBanks As Boolean
        Public Property IgnoreFutureDate As Boolean
        Public Property IgnoreHardClose As Boolean
        Public Property IgnoreActiveBanks As Boolean
        Public Property IgnoreOverdraftCheck As Boolean
        Public Property SkipOverdraftViolations As Boolean
    End Class

#End Region

End Class
