''' <summary>
''' A packet of documents sent out for signing, with the fields GeneratedLeaseRenewals requests
''' for it.
''' </summary>
Public Class SignableDocumentPacket
    Public Property SignableDocumentPacketID As Integer
    Public Property AccountID As Integer
    Public Property AccountType As String
    Public Property Status As String
    Public Property CompletedDate As Date
    Public Property ExpirationDate As Date
End Class
