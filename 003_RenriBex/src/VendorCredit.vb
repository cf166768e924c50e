''' <summary>
''' Holds a vendor credit with its detail lines and posts it as one JSON body, serialized from the
''' whole instance, to /VendorCredits/ through RentManagerAPIHelper. Create returns the
''' PFDataResponse built by ProcessRMAPIError and leaves the instance unchanged; unlike
''' Vendor.Create it uses default serializer settings and no embeds.
''' </summary>
Public Class VendorCredit
    Public Property VendorCreditID As Integer
    Public Property VendorID As Integer
    Public Property TransactionDate As Date
    Public Property CreditAmount As Decimal
    Public Property Comment As String
    Public Property Reference As String
    Public Property PropertyID As Integer
    Public Property UnitID As Integer
    Public Property VendorCreditDetails As New List(Of VendorCreditDetail)
    Public Function Create(RestURL As String, APIToken As String) As PFDataResponse
        Dim RMAPIHelper1 As New RentManagerAPIHelper
        Dim Response1 As New PFDataResponse
        Dim RelativePath As String
        RelativePath = "/VendorCredits/"
        Dim JSON1 As String
        JSON1 = Newtonsoft.Json.JsonConvert.SerializeObject(Me)
        Dim RMAPIResponse1 As RMAPIResponse = RMAPIHelper1.PostRentManagerData(RestURL, APIToken, RelativePath, JSON1)
        Response1.ProcessRMAPIError(RMAPIResponse1, False)
        Return Response1
    End Function
End Class
