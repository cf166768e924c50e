Imports System.Collections.Generic

''' <summary>
''' Runs numbered reports on the REST service through RentManagerAPIHelper and passes the raw report
''' body back inside a PFDataResponse; each call creates its own helper, so the class keeps no state
''' between calls.
''' </summary>
Public Class AlvinexBusiness


#Region "Public Functions"


	''' <summary>
	''' Builds the report route by hand. The parameters value is a chain of Name,Value pairs, each
	''' ended by a semicolon, and GetOptions picks the return format. With PropertyIDs holding 3 and
	''' 7, the chain starts "PropertyIDs,(3,7);StartDate,...", and an empty list drops that pair
	''' entirely.
	''' </summary>
	Public Function GetProfitAndLoss12MonthRecapReport(ByVal RestURL As String, ByVal APIToken As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal PropertyIDs As List(Of Properties), ByVal ReturnType As RentManagerAPIHelper.GetOptionsReturnType) As PFDataResponse
		Dim _RMHelper As New RentManagerAPIHelper
		Dim moduleRoute As String
		Dim RMAPIResponse As RMAPIResponse
		Dim ProcessedResponse As New PFDataResponse()

		Dim propertyIDString As String = String.Empty
		If (PropertyIDs.Count > 0) Then
			propertyIDString = "PropertyIDs,(" & String.Join(",", PropertyIDs.Select(Function(x) x.PropertyID.ToString()).ToArray()) & ");"
		End If
		' Dates are written with the invariant culture as M/d/yyyy, with no leading zeros on month
		' or day, so the route stays the same whatever the server's regional settings are.
		moduleRoute = "/Reports/45/RunReport?parameters=" & propertyIDString & "StartDate," & StartDate.ToString("M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture) & ";EndDate," & EndDate.ToString("M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "&GetOptions=" & _RMHelper.GetOptionsReturnTypeAsString(ReturnType)
		RMAPIResponse = _RMHelper.GetRentManagerData(RestURL, APIToken, moduleRoute)

		' ProcessRMAPIError sets ReturnCode from the service response, and only a zero code copies
		' the raw ReturnData, so callers get no report body on failure.
		ProcessedResponse.ProcessRMAPIError(RMAPIResponse, False)
		If ProcessedResponse.ReturnCode = 0 Then
			ProcessedResponse.ReturnDataAsString = RMAPIResponse.ReturnData
		End If

		Return ProcessedResponse

	End Function


	''' <summary>
	''' Follows the same pattern as the profit and loss report, but report 67 takes a single
	''' AsOfDate instead of a start and end date.
	''' </summary>
	Public Function GetRentRollAndRecurringChargesReport(ByVal RestURL As String, ByVal APIToken As String, ByVal AsOfDate As Date, ByVal PropertyIDs As List(Of Properties), ByVal ReturnType As RentManagerAPIHelper.GetOptionsReturnType) As PFDataResponse
		Dim _RMHelper As New RentManagerAPIHelper
		Dim moduleRoute As String
		Dim RMAPIResponse As RMAPIResponse
		Dim ProcessedResponse As New PFDataResponse()

		Dim propertyIDString As String = String.Empty
		If (PropertyIDs.Count > 0) Then
			propertyIDString = "PropertyIDs,(" & String.Join(",", PropertyIDs.Select(Function(x) x.PropertyID.ToString()).ToArray()) & ");"
		End If

		moduleRoute = "/Reports/67/RunReport?parameters=" & propertyIDString & "AsOfDate," & AsOfDate.ToString("M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "&GetOptions=" & _RMHelper.GetOptionsReturnTypeAsString(ReturnType)
		RMAPIResponse = _RMHelper.GetRentManagerData(RestURL, APIToken, moduleRoute)

		ProcessedResponse.ProcessRMAPIError(RMAPIResponse, False)
		If ProcessedResponse.ReturnCode = 0 Then
			ProcessedResponse.ReturnDataAsString = RMAPIResponse.ReturnData
		End If

		Return ProcessedResponse

	End Function

	''' <summary>
	''' Unlike the other two reports, PropertyIDs here is a list of plain integers, and a second
	''' list adds a GLAccountIDs pair; an empty list leaves its pair out.
	''' </summary>
	Public Function GetGeneralLedgerReport(ByVal RestURL As String, ByVal APIToken As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal PropertyIDs As List(Of Integer), ByVal GLAccountIDs As List(Of Integer), ByVal ReturnType As RentManagerAPIHelper.GetOptionsReturnType) As PFDataResponse
		Dim _RMHelper As New RentManagerAPIHelper
        Dim moduleRoute As String
		Dim RMAPIResponse As RMAPIResponse
		Dim ProcessedResponse As New PFDataResponse()

        Dim propertyIDString As String = String.Empty
		Dim glAccountIDs_filterString As String = String.Empty

		If (PropertyIDs.Count > 0) Then
			propertyIDString = "PropertyIDs,(" & String.Join(",", PropertyIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
		End If

		If (GLAccountIDs.Count > 0) Then
			glAccountIDs_filterString = "GLAccountIDs,(" & String.Join(",", GLAccountIDs.Select(Function(x) x.ToString()).ToArray()) & ");"
		End If

		' Segments go in this order: properties, GL accounts, dates, then the fixed
		' ZeroAmountExclusion,2 pair. Each segment carries its own trailing semicolon, so the last
		' one sits just before &GetOptions.
		moduleRoute = "/Reports/51/RunReport?parameters=" & propertyIDString & glAccountIDs_filterString & "StartDate," & StartDate.ToString("M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture) & ";EndDate," & EndDate.ToString("M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture) & ";ZeroAmountExclusion,2;&GetOptions=" & _RMHelper.GetOptionsReturnTypeAsString(ReturnType)
		RMAPIResponse = _RMHelper.GetRentManagerData(RestURL, APIToken, moduleRoute)

		ProcessedResponse.ProcessRMAPIError(RMAPIResponse, False)
		If ProcessedResponse.ReturnCode = 0 Then
			ProcessedResponse.ReturnDataAsString = RMAPIResponse.ReturnData
		End If

		Return ProcessedResponse

	End Function

	#End Region

End Class
