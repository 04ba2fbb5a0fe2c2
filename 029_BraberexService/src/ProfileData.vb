' Holds a list of profile configurations for XML serialization, each item written as a Contact
' element.
Imports System.Collections.Generic
Imports System.Xml.Serialization

Public Class ProfileData
    <XmlArrayItem("Contact")>
    Public Contacts As New List(Of Profiles.ProfileConfiguration)
End Class
