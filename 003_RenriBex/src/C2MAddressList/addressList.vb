' Builds a single-address list and posts it as XML, or queries existing lists by id or by name, in
' both blocking and Async forms. Each public call makes a Click2MailAPIHelper request, hands the
' RMAPIResponse to a new PFDataResponse through ProcessC2MAPIError, and returns that response. An
' instance is both the request body and the caller, because the create methods serialize Me. The
' addresses list lives on the instance and is only appended to, so every create call on a reused
' instance resends all addresses added before it.
Imports RenriBex.C2MAddressForCreateAddressList
Imports System.Net
Imports System.IO
Imports System.Collections.Specialized
Imports System.Xml
Imports System.Xml.Serialization

Namespace C2MAddressList

    Public Class addressList

        Public Const StatusCodeCASSCertified As Integer = 3
        ''' <summary>
        ''' The constructor assigns the literal 2 rather than this constant, so changing one leaves
        ''' the other as it was.
        ''' </summary>
        Public Const DefaultAddressMappingID As Integer = 2
        Private _id As Integer
        Private _status As Integer
        Private _description As String
        Private _statusLocation As String
        Private _addressListName As String
        Private _addressMappingId As Integer
        Private _addresses As List(Of C2MAddressForCreateAddressList.address)

        ''' <summary>
        ''' Pre-creating addresses lets the create methods call Add without a null check; assigning
        ''' Nothing to addresses afterwards makes them throw.
        ''' </summary>
        Sub New()
            Me.addressMappingId = 2
            Me.addresses = New List(Of C2MAddressForCreateAddressList.address)
        End Sub

        Public Property id As Integer
            Get
                Return _id
            End Get
            Set(ByVal value As Integer)
                _id = value
            End Set
        End Property

        Public Property status As Integer
            Get
                Return _status
            End Get
            Set(ByVal value As Integer)
                _status = value
            End Set
        End Property

        Public Property description As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                _description = value
            End Set
        End Property

        Public Property statusLocation As String
            Get
                Return _statusLocation
            End Get
            Set(ByVal value As String)
                _statusLocation = value
            End Set
        End Property
        Public Property addressListName As String
            Get
                Return _addressListName
            End Get
            Set(ByVal value As String)
                _addressListName = value
            End Set
        End Property

        Public Property addressMappingId As Integer
            Get
                Return _addressMappingId
            End Get
            Set(ByVal value As Integer)
                _addressMappingId = value
            End Set
        End Property
        Public Property addresses As List(Of C2MAddressForCreateAddressList.address)
            Get
                Return _addresses
            End Get
            Set(ByVal value As List(Of C2MAddressForCreateAddressList.address))
                _addresses = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the name, appends one address, then serializes the whole object, including id,
        ''' status, description and statusLocation as they currently stand, and posts it to the
        ''' "/addressLists" path. For example, calling this twice on one instance sends one address
        ''' the first time and both addresses the second time.
        ''' </summary>
        Public Function CreateAddressList(ByVal RestURL As String, ByVal AuthInfo As String, ByVal AddressListName As String, _
                                            ByVal FirstName As String, ByVal LastName As String, ByVal Address1 As String, ByVal Address2 As String, ByVal Address3 As String, _
                                            ByVal City As String, ByVal State As String, ByVal ZIP As String) As PFDataResponse
            Me.addressListName = AddressListName
            Dim addr As New C2MAddressForCreateAddressList.address
            addr.First_name = FirstName
            addr.Last_name = LastName
            addr.Address1 = Address1
            addr.Address2 = Address2
            addr.Address3 = Address3
            addr.City = City
            addr.State = State
            addr.zip = ZIP
            Me.addresses.Add(addr)
            ' This only clears the local variable; the address object stays in Me.addresses.
            addr = Nothing

            Dim response As PFDataResponse = New PFDataResponse()
            Dim apiResponse As RMAPIResponse
            Dim stringWriter As New StringWriter()
            Dim namespaces As New XmlSerializerNamespaces()
            ' Mapping the empty prefix to the empty namespace stops XmlSerializer from adding its
            ' default xsi and xsd xmlns attributes to the root element.
            namespaces.Add(String.Empty, String.Empty)
            Dim writerSettings As New XmlWriterSettings()
            ' Without this, the body would start with an XML declaration instead of the
            ' addressList root element.
            writerSettings.OmitXmlDeclaration = True
            Dim writer As XmlWriter = XmlWriter.Create(stringWriter, writerSettings)
            Dim serializer As New XmlSerializer(GetType(addressList))
            serializer.Serialize(writer, Me, namespaces)
            Dim client2MailAPIHelper As New Click2MailAPIHelper()
            apiResponse = client2MailAPIHelper.PostClick2MailData(RestURL, AuthInfo, "/addressLists", stringWriter.ToString())
            ' The response is returned as it stands once ProcessC2MAPIError has examined
            ' apiResponse.
            response.ProcessC2MAPIError(apiResponse)
            Return response
        End Function

        ''' <summary>
        ''' Builds "/addressLists/info/?baseAddressListId=" plus the id, and adds
        ''' "&amp;addressType=" only for a non-empty AddressType; id 42 with the default gives
        ''' "/addressLists/info/?baseAddressListId=42". AddressType is appended without URL
        ''' encoding, and passing Nothing throws on .Length.
        ''' </summary>
        Public Function GetAddressList(ByVal RestURL As String, ByVal AuthInfo As String, ByVal AddressListID As Integer, Optional ByVal AddressType As String = "") As PFDataResponse

            Dim response As PFDataResponse = New PFDataResponse()
            Dim queryString As NameValueCollection = New NameValueCollection()
            Dim client2MailAPIHelper As New Click2MailAPIHelper()
            Dim apiResponse As RMAPIResponse = client2MailAPIHelper.GetClick2MailData(RestURL, AuthInfo, "/addressLists/info/?baseAddressListId=" & AddressListID.ToString & If(AddressType.Length > 0, "&addressType=" & AddressType, String.Empty))
            response.ProcessC2MAPIError(apiResponse)
            Return response

        End Function

        ''' <summary>
        ''' Pages through lists matching a name and leaves instance state untouched. Name "A B", 10
        ''' lists and offset 0 give
        ''' "/addressLists/?numberOfLists=10&amp;offset=0&amp;searchkey=A+B", because
        ''' WebUtility.UrlEncode turns spaces into "+".
        ''' </summary>
        Public Function GetAddressListFromName(ByVal RestURL As String, ByVal AuthInfo As String, ByVal AddressListName As String, ByVal NumberOfLists As Integer, ByVal Offset As Integer) As PFDataResponse

            Dim response As PFDataResponse = New PFDataResponse()
            Dim queryString As NameValueCollection = New NameValueCollection()
            Dim apiResponse As RMAPIResponse

            Dim tQueryString As String = "?numberOfLists=" & NumberOfLists.ToString & "&offset=" & Offset.ToString & "&searchkey=" & WebUtility.UrlEncode(AddressListName)

            Dim client2MailAPIHelper As New Click2MailAPIHelper()
            apiResponse = client2MailAPIHelper.GetClick2MailData(RestURL, AuthInfo, "/addressLists/" & tQueryString)
            response.ProcessC2MAPIError(apiResponse)
            Return response

        End Function

        ''' <summary>
        ''' Behaves like CreateAddressList, but it appends to Me.addresses before its Await, so
        ''' overlapping calls on one instance add to and serialize the same list.
        ''' </summary>
        Public Async Function CreateAddressListAsync(ByVal RestURL As String, ByVal AuthInfo As String, ByVal AddressListName As String, _
                                                     ByVal FirstName As String, ByVal LastName As String, ByVal Address1 As String, ByVal Address2 As String, ByVal Address3 As String, _
                                                     ByVal City As String, ByVal State As String, ByVal ZIP As String) As Task(Of PFDataResponse)

            Me.addressListName = AddressListName
            Dim addr As New C2MAddressForCreateAddressList.address
            addr.First_name = FirstName
            addr.Last_name = LastName
            addr.Address1 = Address1
            addr.Address2 = Address2
            addr.Address3 = Address3
            addr.City = City
            addr.State = State
            addr.zip = ZIP
            Me.addresses.Add(addr)
            addr = Nothing

            Dim response As PFDataResponse = New PFDataResponse()
            Dim apiResponse As RMAPIResponse
            Dim stringWriter As New StringWriter()
            Dim namespaces As New XmlSerializerNamespaces()
            namespaces.Add(String.Empty, String.Empty)
            Dim writerSettings As New XmlWriterSettings()
            writerSettings.OmitXmlDeclaration = True
            Dim writer As XmlWriter = XmlWriter.Create(stringWriter, writerSettings)
            Dim serializer As New XmlSerializer(GetType(addressList))
            serializer.Serialize(writer, Me, namespaces)
            Dim client2MailAPIHelper As New Click2MailAPIHelper()
            apiResponse = Await client2MailAPIHelper.PostClick2MailDataAsync(RestURL, AuthInfo, "/addressLists", stringWriter.ToString())
            response.ProcessC2MAPIError(apiResponse)
            Return response
        End Function
        ''' <summary>
        ''' Sends the same request path as GetAddressList, with the same unencoded AddressType and
        ''' the same Nothing check, but awaits the helper.
        ''' </summary>
        Public Async Function GetAddressListAsync(ByVal RestURL As String, ByVal AuthInfo As String, ByVal AddressListID As Integer, Optional ByVal AddressType As String = "") As Task(Of PFDataResponse)

            Dim response As PFDataResponse = New PFDataResponse()
            Dim queryString As NameValueCollection = New NameValueCollection()
            Dim client2MailAPIHelper As New Click2MailAPIHelper()
            Dim apiResponse As RMAPIResponse = Await client2MailAPIHelper.GetClick2MailDataAsync(RestURL, AuthInfo, "/addressLists/info/?baseAddressListId=" & AddressListID.ToString & If(AddressType.Length > 0, "&addressType=" & AddressType, String.Empty))
            response.ProcessC2MAPIError(apiResponse)
            Return response

        End Function

    End Class

End Namespace
