Namespace C2MAddressForCreateAddressList

    ''' <summary>
    ''' One recipient inside the addresses element of an address list sent to the mailing
    ''' provider. XmlSerializer names each element exactly as its property, so the property names,
    ''' First_name and zip included, are the element names the provider reads.
    ''' </summary>
    Public Class address
        Public Property First_name As String
        Public Property Last_name As String
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property Address3 As String
        Public Property City As String
        Public Property State As String
        Public Property zip As String
    End Class

End Namespace
