' Wraps one address for an address correction request, serializes it to XML and posts it to the
' Click2Mail addressCorrection endpoint, returning the result as processed by ProcessC2MAPIError.
Imports System.Xml.Serialization
Namespace C2MAddressForAddressCorrectionRequest
Public Class addresses
    Public Property address As address

    Public Function CASSStandardize(RestURL As String, AuthInfo As String) As PFDataResponse
        'Validate the address
        Dim CE As New PFDataResponse
        Dim RMAPIResponse As RMAPIResponse
        Dim XMLHelp As New XMLHelper
        ' The body is XML despite the variable's name.
        Dim jsonCasses As String = XMLHelp.Serialize(Me)
        Dim C2MAPI As New Click2MailAPIHelper

        RMAPIResponse = C2MAPI.PostClick2MailData(RestURL, AuthInfo, "/addressCorrection", jsonCasses)
        CE.ProcessC2MAPIError(RMAPIResponse)

        Return CE
    End Function
End Class
End Namespace
