Imports RenriBex

''' <summary>The shared library's rules every job rests on: reading an answer and its paging links.</summary>
Public Class RenriBexTests

    Private Const PartnerToken As String = "YOUR_PARTNER_TOKEN|1"

    <Theory>
    <InlineData("/Locations?fields=LocationID,Name", 0, "")>
    <InlineData("/Tenants/9999", -404, "Tenants record 9999 was not found.")>
    <InlineData("/Tenants?filters=Nickname,eq,x", -400, "Tenants has no field 'Nickname' (in 'Nickname').")>
    Public Sub AnAnswerGivesItsBodyOrItsErrorMessage(query As String, code As Integer, message As String)
        Using rm As New StandIn
            Dim response As New PFDataResponse
            response.ProcessRMAPIError(New RentManagerAPIHelper().GetRentManagerData(rm.Server.BaseUrl, PartnerToken, query))
            Assert.Equal(code, response.ReturnCode)
            Assert.Equal(message, response.ErrorMessage)
            Assert.Equal(If(code = 0, "[{""LocationID"":1,""Name"":""Main""},{""LocationID"":2,""Name"":""North""}]", ""), response.ReturnDataAsJSON)
        End Using
    End Sub

    <Theory>
    <InlineData(503, "", -503, "503 ServiceUnavailable")>
    <InlineData(502, "Bad gateway", -502, "Bad gateway")>
    <InlineData(0, "", -1, "No response from the server.")>
    Public Sub AnErrorWithoutAnRMAPIErrorBodyGivesTheStatus(status As Integer, body As String, code As Integer, message As String)
        Dim response As New PFDataResponse
        response.ProcessRMAPIError(New RMAPIResponse With {.HttpStatus = CType(status, Net.HttpStatusCode), .ReturnData = body})
        Assert.Equal(code, response.ReturnCode)
        Assert.Equal(message, response.ErrorMessage)
    End Sub

    <Fact>
    Public Sub APagedAnswerLinksTheNextPageUntilTheLast()
        Using rm As New StandIn
            Dim api As New RentManagerAPIHelper
            Dim first = api.GetRentManagerData(rm.Server.BaseUrl, PartnerToken, "/Users?fields=UserID&pagesize=2&pagenumber=1").Pagination
            Assert.Equal(5, first.TotalRecords)
            Assert.Equal(rm.Server.BaseUrl & "/Users?fields=UserID&pagesize=2&pagenumber=2", first.NextLink)
            Assert.Null(api.GetRentManagerData(rm.Server.BaseUrl, PartnerToken, "/Users?fields=UserID&pagesize=2&pagenumber=3").Pagination.NextLink)
        End Using
        Dim links = LinkHeader.LinksFromHeader("<https://h/Users?pagenumber=1>; rel=""first"", <https://h/Users?pagenumber=2>; rel=""prev""", 9)
        Assert.Null(links.NextLink)
        Assert.Equal("https://h/Users?pagenumber=2", links.PrevLink)
        Assert.Equal(9, links.TotalRecords)
    End Sub

    <Fact>
    Public Sub ATenantsCurrentLeasesComeBackAsATable()
        Using rm As New StandIn
            Dim leases = New Leases().GetCurrentLeasesForTenant(rm.Server.BaseUrl, PartnerToken, 1).ReturnDataAsDataTable
            Assert.Equal("1 MAPLE 101 - " & New Date(2021, 2, 1).ToShortDateString(), $"{leases.Rows.Cast(Of DataRow).Single()("LeaseID")} {leases(0)("LeaseFullName")}")
        End Using
    End Sub
End Class
