Imports Newtonsoft.Json
Imports System.Collections.Generic


''' <summary>
''' Serves both as the shape of a deposit record and as the service for fetching and creating
''' deposits; GetDeposits maps its results into this same class.
''' </summary>
Public Class Deposits


#Region "Properties"
	Public Property DepositID() As Integer
	Public Property BankID() As Integer
	Public Property Comment() As String
	Public Property TransactionDate() As Date
	Public Property Amount() As Decimal
	Public Property DepositTypeID() As Integer
	Public Property CreateDate() As Date
	Public Property CreateUserID() As Integer

	''' <summary>
	''' Filled only when GetDeposits is called with IncludeDepositPayments, since only then are the
	''' nested fields and the embed requested.
	''' </summary>
	Public Property DepositPayments As List(Of DepositPayments)
	Public Property LinkedPayments As List(Of Payment)
#End Region


#Region "Public Method"
	''' <summary>
	''' Turns the parameter object into a search. Each non-empty list becomes a Field,in,(...)
	''' clause and each set date becomes a ge or le bound, all joined by semicolons with the last
	''' one trimmed. With DepositIDs 1 and 2 and BankIDs 5, the filter is
	''' "DepositID,in,(1,2);BankID,in,(5)"; with nothing set, it is empty.
	''' </summary>
	Public Function GetDeposits(ByVal RestURL As String, ByVal APIToken As String, ByVal Parms As GetDepositsParms) As PFDataResponse(Of Deposits)
		Dim filterStringDepositIDs As String = String.Empty
		If Parms.DepositIDs IsNot Nothing AndAlso Parms.DepositIDs.Count > 0 Then
			filterStringDepositIDs = "DepositID,in,(" & String.Join(",", Parms.DepositIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
		End If

		Dim filterStringBankIDs As String = String.Empty
		If Parms.BankIDs IsNot Nothing AndAlso Parms.BankIDs.Count > 0 Then
			filterStringBankIDs = "BankID,in,(" & String.Join(",", Parms.BankIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
		End If

		Dim filterStringCreateUserIDs As String = String.Empty
		If Parms.CreateUserIDs IsNot Nothing AndAlso Parms.CreateUserIDs.Count > 0 Then
			filterStringCreateUserIDs = "CreateUserID,in,(" & String.Join(",", Parms.CreateUserIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
		End If

		Dim filterStringFromDate As String = String.Empty
		' An unset Date equals Nothing, which is Date.MinValue, so that value means no bound and
		' cannot itself be searched for.
		If Parms.FromDate <> Nothing Then
			filterStringFromDate = "TransactionDate,ge," & Parms.FromDate.ToString("yyyy-MM-dd") & ";"
		End If

		Dim filterStringToDate As String = String.Empty
		If Parms.ToDate <> Nothing Then
			filterStringToDate = "TransactionDate,le," & Parms.ToDate.ToString("yyyy-MM-dd") & ";"
		End If

		Dim filterString As String = ((filterStringDepositIDs & filterStringBankIDs & filterStringFromDate & filterStringToDate) & filterStringCreateUserIDs).TrimEnd(";")


		' The field list names the nested DepositPayments columns only when IncludeDepositPayments
		' is set, and the same flag adds the DepositPayments embed; trailing commas are trimmed
		' from both strings.
		Dim fields As String = "DepositID,BankID,Comment,TransactionDate,Amount,DepositTypeID,CreateDate,CreateUserID," & If(Parms.IncludeDepositPayments, "DepositPayments(DepositPaymentID,DepositID,TransactionDate,PropertyID,UnitID,Amount,Comment,PaymentID),", String.Empty)
		fields = fields.TrimEnd(",")

		Dim embeds As String = If(Parms.IncludeDepositPayments, "DepositPayments,", String.Empty)
		embeds = embeds.TrimEnd(",")

		Dim moduleRoute As String = "/Deposits/Search"
		Dim Options As New RentManagerAPIHelper.GetOptionsModel()
		Options.Embeds = embeds
		Options.FilterExpression = filterString
		Options.Fields = fields
		Options.PageNumber = -1
		Options.PageSize = -1

		Dim _RMHelper As New RentManagerAPIHelper()

		Return _RMHelper.PostRentManagerData(Of Deposits)(RestURL, APIToken, moduleRoute, Options)
	End Function


	''' <summary>
	''' Serializes the whole list into one JSON body and posts it to /Deposits, returning only the
	''' error state set by ProcessRMAPIError.
	''' </summary>
	Public Function Create(ByVal RestURL As String, ByVal APIToken As String, ByVal Deposits As List(Of Deposits)) As PFDataResponse
		'Does not return Deposits
		Dim _RMAPIHelper As New RentManagerAPIHelper
		Dim ProcessedResponse As New PFDataResponse
        Dim moduleRoute As String = "/Deposits"

        Dim JSON As String
        Dim RMAPIResponse As RMAPIResponse

        ' Unspecified zone handling makes Json.NET write dates without a UTC or local offset, so
        ' TransactionDate goes out as the plain date and time held.
        Dim serializerSettings = New JsonSerializerSettings() With {
                .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
            }
        JSON = JsonConvert.SerializeObject(Deposits, serializerSettings)

        RMAPIResponse = _RMAPIHelper.PostRentManagerData(RestURL, APIToken, moduleRoute, JSON)
		ProcessedResponse.ProcessRMAPIError(RMAPIResponse, False)

		Return ProcessedResponse
	End Function

	''' <summary>
	''' Posts a single MakeDepositModel using the same serializer settings as Create. Unlike
	''' Deposits, the model carries ReconcileID and ElectronicReconcileID and has no CreateDate or
	''' CreateUserID.
	''' </summary>
	Public Function MakeDeposit(ByVal RestURL As String, ByVal APIToken As String, Deposit As MakeDepositModel) As PFDataResponse
		'Does not return Deposits
		Dim _RMAPIHelper As New RentManagerAPIHelper
		Dim ProcessedResponse As New PFDataResponse
		Dim moduleRoute As String = "/Deposits/MakeDeposit"

		Dim JSON As String
		Dim RMAPIResponse As RMAPIResponse

		Dim serializerSettings = New JsonSerializerSettings() With {
				.DateTimeZoneHandling = DateTimeZoneHandling.Unspecified
			}
		JSON = JsonConvert.SerializeObject(Deposit, serializerSettings)

		RMAPIResponse = _RMAPIHelper.PostRentManagerData(RestURL, APIToken, moduleRoute, JSON)
		ProcessedResponse.ProcessRMAPIError(RMAPIResponse, False)

		Return ProcessedResponse
	End Function

#End Region


#Region "Support Functions/Classes"
	''' <summary>
	''' Every filter is optional: lists left as Nothing or empty, and dates left at Nothing, add no
	''' clause, so a default instance sends an empty filter.
	''' </summary>
	Public Class GetDepositsParms
		Public Property DepositIDs() As List(Of Integer)
		Public Property BankIDs() As List(Of Integer)
		Public Property FromDate() As Date = Nothing
		Public Property ToDate() As Date = Nothing
		Public Property CreateUserIDs() As List(Of Integer)

		Public Property IncludeDepositPayments As Boolean

    End Class

	Public Class MakeDepositModel
		Public Property DepositID() As Integer
		Public Property BankID() As Integer
		Public Property Comment() As String
		Public Property TransactionDate() As Date
		Public Property Amount() As Decimal
		Public Property ReconcileID() As Integer
		Public Property ElectronicReconcileID() As Integer
		Public Property DepositTypeID() As Integer

		Public Property DepositPayments As List(Of DepositPayments)
		Public Property LinkedPayments As List(Of Payment)

	End Class


#End Region


End Class
