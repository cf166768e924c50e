Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class XMLHelper

    ''' <summary>
    ''' Returns the text value of an element with the specified name inside a XML string.
    ''' </summary>
    Public Function GetXMLElementValue(ByVal XML As String, ByVal ElementName As String) As String

        Dim XMLReaderSetting As New Xml.XmlReaderSettings
        XMLReaderSetting.DtdProcessing = System.Xml.DtdProcessing.Parse
        ' With no resolver, external references in the XML are not fetched.
        XMLReaderSetting.XmlResolver = Nothing

        Dim XMLReader As Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(XML), XMLReaderSetting)

        Dim Found As Boolean
        ' Parse errors hit before a match return an empty string. ReadElementContentAsString is
        ' outside the Try, so errors inside the matched element still throw.
        Try
            ' Takes the first element with this qualified name, at any depth, in document order.
            Found = XMLReader.ReadToFollowing(ElementName)
        Catch ex As Exception
            Found = False
        End Try

        If Found = True Then
            Return XMLReader.ReadElementContentAsString()
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Deserializes an XML string into an object
    ''' </summary>
    Public Function Deserialize(Of T As Class)(input As String) As T
        Dim ser As New XmlSerializer(GetType(T))
        Dim obj As T

        'Read the serialized string
        Using sr As New StringReader(input)
            ' The root element must match the XML mapping of T, otherwise Deserialize throws an
            ' InvalidOperationException.
            obj = CType(ser.Deserialize(sr), T)
        End Using

        Return obj
    End Function

    ''' <summary>
    ''' Serializes an object into an XML string. 
    ''' </summary>
    Public Function Serialize(Of T)(ByVal ObjectToSerialize As T) As String

        'Serializer options
        Dim sw As New StringWriter
        Dim ns As New XmlSerializerNamespaces()
        ' An empty prefix mapped to an empty namespace stops the xsi and xsd declarations from
        ' being written on the root element.
        ns.Add(String.Empty, String.Empty)

        'Writer options
        Dim settings As New XmlWriterSettings()
        settings.OmitXmlDeclaration = True

        'Create the write and serializer
        Dim writer As XmlWriter = XmlWriter.Create(sw, settings)
        ' Uses the runtime type, so a derived instance serializes as its own type. A Nothing
        ' argument throws here.
        Dim serializer As New XmlSerializer(ObjectToSerialize.GetType)
        serializer.Serialize(writer, ObjectToSerialize, ns)

        Return sw.ToString()

    End Function

End Class
