Namespace C2MAddressForGetAddressList

    ''' <summary>
    ''' The mailing provider's answer to an address-list lookup, read through
    ''' XMLHelper.Deserialize: the root element addresses holding one address element. Other
    ''' elements of the answer are ignored.
    ''' </summary>
    Public Class addresses
        Public Property address As addressesAddress
    End Class

End Namespace
