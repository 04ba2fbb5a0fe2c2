' Converts objects to and from XML text with XmlSerializer. The serialized text is indented, with
' no XML declaration and no namespace declarations, and DeserializeObject reads it back into the
' requested type.
Imports System.IO
Imports System.Xml.Serialization

Namespace Cms
    Public Class Serializer

        Public Shared Function SerializeObject(Of T)(toSerialize As T) As String
            ' This uses the runtime type rather than T, so a derived instance serializes with its
            ' own members.
            Dim xmlSerializer As New XmlSerializer(toSerialize.[GetType]())
            ' A single empty qualified name suppresses the default xsi and xsd namespace
            ' declarations on the root element.
            Dim ns As New XmlSerializerNamespaces(New Xml.XmlQualifiedName() {Xml.XmlQualifiedName.Empty})
            Dim xmlWriterSettings As New Xml.XmlWriterSettings()
            xmlWriterSettings.Indent = True
            xmlWriterSettings.OmitXmlDeclaration = True
            Using textWriter As New StringWriter
                Using xmlWriter = Xml.XmlWriter.Create(textWriter, xmlWriterSettings)
                    xmlSerializer.Serialize(xmlWriter, toSerialize, ns)
                    Return textWriter.ToString()
                End Using
            End Using
        End Function


        Public Shared Function DeserializeObject(Of T)(ByVal xml As String) As T
            Dim _xmlSerializer As New XmlSerializer(GetType(T))
            Using sreader As New StringReader(xml)
                Using xml_reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(sreader)
                    Return CType(_xmlSerializer.Deserialize(xml_reader), T)
                End Using
            End Using

        End Function

    End Class
End Namespace
