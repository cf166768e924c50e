''' <summary>
''' Links a generated lease renewal to a signable document packet, holding both IDs and the optional
''' embedded packet.
''' </summary>
Public Class GeneratedLeaseRenewalSignableDocumentPacket
    Public Property GeneratedLeaseRenewalSignableDocumentPacketID As Integer
    Public Property GeneratedLeaseRenewalID As Integer
    Public Property SignableDocumentPacketID As Integer
    Public Property SignableDocumentPacket As SignableDocumentPacket
End Class
