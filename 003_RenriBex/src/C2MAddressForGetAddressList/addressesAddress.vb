Namespace C2MAddressForGetAddressList

    ''' <summary>
    ''' The address element of an address-list lookup. Elements missing from the answer stay
    ''' empty strings, so callers can test their Length.
    ''' </summary>
    Public Class addressesAddress
        Public Property name As String = String.Empty
        Public Property address1 As String = String.Empty
        Public Property address2 As String = String.Empty
        Public Property city As String = String.Empty
        Public Property state As String = String.Empty
        Public Property postalCode As String = String.Empty
    End Class

End Namespace
