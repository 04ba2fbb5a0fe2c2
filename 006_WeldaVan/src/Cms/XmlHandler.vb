' Parses a string into an XmlDocument, accepting either raw XML or HTML-encoded XML, and reads
' values from it by XPath. Its lookups return an empty string rather than Nothing when the path
' matches nothing.
Imports System.Xml

Namespace Cms
Public Class XmlHandler

    Public _xmldoc As XmlDocument

    ''' <summary>
    ''' Any "&lt;" is taken to mean raw XML; for example "&amp;lt;a/&amp;gt;" contains none and
    ''' decodes to "&lt;a/&gt;".
    ''' </summary>
    Private Function decodeXML(ByVal xml As String) As String
        'If we find a < then the xml has not been html encoded
        If xml.IndexOf("<") > -1 Then Return xml

        'XML is html encoded, decode it
        Return System.Net.WebUtility.HtmlDecode(xml)
    End Function


    Public Sub New(ByVal xml As String)
        _xmldoc = New XmlDocument
        ' With no resolver, external resources referenced by the document are not fetched while
        ' loading.
        _xmldoc.XmlResolver = Nothing
        _xmldoc.LoadXml(decodeXML(xml))
    End Sub
    Public Sub New(ByVal xmlDocument As XmlDocument)
        _xmldoc = xmlDocument
    End Sub


    ''' <summary>
    ''' Attribute and text nodes carry a Value, whereas elements have Nothing there, so for elements
    ''' InnerText joins all descendant text.
    ''' </summary>
    Public Function GetValue(ByVal xpath As String) As String
        Dim node As XmlNode = GetNode(xpath)
        If node Is Nothing = False Then
            If node.Value Is Nothing = False Then
                Return node.Value
            Else
                Return node.InnerText
            End If

        End If
        Return ""
    End Function

    Public Function GetNode(ByVal xpath As String) As XmlNode
        Return _xmldoc.SelectSingleNode(xpath)
    End Function

    Public Function getXML(ByVal xpath As String) As String
        Dim node As XmlNode = GetNode(xpath)
        If node Is Nothing = False Then
            Return GetNode(xpath).InnerXml
        End If
        Return ""
    End Function

    Public Function GetDocument() As XmlDocument
        Return _xmldoc
    End Function

End Class
End Namespace
