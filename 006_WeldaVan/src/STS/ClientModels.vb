' XML-deserialisable, COM-visible data classes describing a signed-in client and its licences,
' database login, analytics dashboards and insider roles. ClientInfo.FromXml loads the XML string
' into a DOM and lets XmlSerializer build the object graph, mapping child elements to properties
' of the same name unless an attribute says otherwise. Every class except ClientInsiderRole sets
' ClassInterfaceType.None and implements a nested dispatch interface with fixed DispIds, so COM
' callers reach data only through those getters. The getters return the stored values without
' checks, except GetDashboards, which substitutes an empty array for a missing one.
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Namespace STS
''' <summary>
''' Holds the database login details read from the Database element inside ClientInfo.
''' </summary>
<Serializable(),
ClassInterface(ClassInterfaceType.None),
System.ComponentModel.DesignerCategory("code"),
XmlType(AnonymousType:=True)>
Public Class ClientDatabaseInfo
    Implements _ClientDatabaseInfo
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "dcafbc30-7fcb-4f60-acc5-5c1de678e98a"
    ''' <summary>
    ''' Applied through the Guid attribute on the nested _ClientDatabaseInfo interface, so this
    ''' value is the COM identity that callers bind to.
    ''' </summary>
    Public Const InterfaceId As String = "1e23d988-afb4-4e9e-b3c9-e25157892b26"
    Public Const EventsId As String = "a4204d9f-a576-4430-afd6-1cebf46e4f12"
#End Region

    ''' <summary>
    ''' Each property is filled from a child element of the same name, and a missing element leaves
    ''' the property at Nothing or zero.
    ''' </summary>
    Public Property UserId As String
    Public Property [Password] As String
    Public Property DataProfile As Integer
    Public Property DataProfileDesc As String
    Public Property Publisher As String

    Public Function GetUserId() As String Implements _ClientDatabaseInfo.GetUserId
        Return UserId
    End Function

    Public Function GetPassword() As String Implements _ClientDatabaseInfo.GetPassword
        Return [Password]
    End Function

    Public Function GetDataProfile() As Integer Implements _ClientDatabaseInfo.GetDataProfile
        Return DataProfile
    End Function

    Public Function GetDataProfileDesc() As String Implements _ClientDatabaseInfo.GetDataProfileDesc
        Return DataProfileDesc
    End Function

    Public Function GetPublisher() As String Implements _ClientDatabaseInfo.GetPublisher
        Return Publisher
    End Function

    ''' <summary>
    ''' The DispIds fix the dispatch numbering, so COM clients built against these ids break if they
    ''' are renumbered.
    ''' </summary>
    <Guid(InterfaceId)>
    <ComVisible(True)>
    Public Interface _ClientDatabaseInfo
        <DispId(1)>
        Function GetUserId() As String
        <DispId(2)>
        Function [GetPassword]() As String
        <DispId(3)>
        Function GetDataProfile() As Integer
        <DispId(4)>
        Function GetDataProfileDesc() As String
        <DispId(5)>
        Function GetPublisher() As String
    End Interface
End Class

''' <summary>
''' The root type for FromXml, with XmlRoot expecting a ClientInfo element in no namespace, and a
''' root with any other name or namespace makes Deserialize throw.
''' </summary>
<Serializable(),
ClassInterface(ClassInterfaceType.None),
System.ComponentModel.DesignerCategory("code"),
XmlType(AnonymousType:=True),
XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class ClientInfo
    Implements _ClientInfo
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "606259b3-b4df-4f45-b797-81d653cd1158"
    Public Const InterfaceId As String = "4fd2f600-0cc4-4b5a-880a-e2dcc748fc84"
    Public Const EventsId As String = "87dbb171-8f3d-421c-a835-ea1d7147c077"
#End Region

    ''' <summary>
    ''' Non-numeric text in the Compno or Contno element causes Deserialize to throw instead of
    ''' leaving zero.
    ''' </summary>
    Public Property Compno As Integer
    Public Property Contno As Integer
    Public Property Name As String
    Public Property Email As String
    Public Property CWSKey As String
    Public Property InfomakerUser As String
    Public Property InfomakerPassword As String
    ''' <summary>
    ''' These nested objects are Nothing when their element is absent, and their getters then return
    ''' Nothing to COM callers.
    ''' </summary>
    Public Property Licences As ClientLicenceInfo
    Public Property Database As ClientDatabaseInfo
    Public Property Insight As ClientInsightInfo
    Public Property Expiry As String
    ''' <summary>
    ''' Seconds since the Unix epoch, used only by ExpiryDate, and the Expiry string beside it is
    ''' kept exactly as received with no link between the two.
    ''' </summary>
    Public Property ExpiryEpoch As Double
    Public Property AccessToken As String
    ''' <summary>
    ''' Expects an InsiderRoles wrapper element that contains repeated InsiderRole elements, each
    ''' becoming one ClientInsiderRole.
    ''' </summary>
    <XmlArrayItem("InsiderRole", IsNullable:=False)>
    Public Property InsiderRoles As ClientInsiderRole()
    ''' <summary>
    ''' Computed from ExpiryEpoch rather than stored, and XmlIgnore keeps the serializer from
    ''' treating it as data.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public ReadOnly Property ExpiryDate As DateTime Implements _ClientInfo.ExpiryDate
        Get
            ' Adds the epoch seconds to midnight on 1 January 1970 UTC, so ExpiryEpoch 86400 gives
            ' 2 January 1970 00:00 UTC. A missing element gives 0, which yields the epoch itself,
            ' and values beyond DateTime's range throw ArgumentOutOfRangeException.
            Return New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc).AddSeconds(ExpiryEpoch)
        End Get
    End Property

    Public Function GetCompno() As Integer Implements _ClientInfo.GetCompno
        Return Compno
    End Function

    Public Function GetContno() As Integer Implements _ClientInfo.GetContno
        Return Contno
    End Function

    Public Function GetName() As String Implements _ClientInfo.GetName
        Return Name
    End Function

    Public Function GetEmail() As String Implements _ClientInfo.GetEmail
        Return Email
    End Function

    Public Function GetCWSKey() As String Implements _ClientInfo.GetCWSKey
        Return CWSKey
    End Function

    Public Function GetLicences() As ClientLicenceInfo Implements _ClientInfo.GetLicences
        Return Licences
    End Function

    Public Function GetDatabase() As ClientDatabaseInfo Implements _ClientInfo.GetDatabase
        Return Me.Database
    End Function

    Public Function GetExpiry() As String Implements _ClientInfo.GetExpiry
        Return Expiry
    End Function

    Public Function GetInsight() As ClientInsightInfo Implements _ClientInfo.GetInsight
        Return Insight
    End Function

    ''' <summary>
    ''' Malformed XML makes LoadXml throw XmlException, and XML that does not fit the ClientInfo
    ''' shape makes Deserialize throw InvalidOperationException.
    ''' </summary>
    Public Shared Function FromXml(xml As String) As ClientInfo
        Dim doc As New Xml.XmlDocument
        ' With no resolver, LoadXml does not fetch external DTDs or entities that the input refers
        ' to.
        doc.XmlResolver = Nothing
        doc.LoadXml(xml)

        Dim reader As Xml.XmlReader
        ' The serializer reads from the already-loaded DOM through a node reader, so the resolver
        ' setting above governs how the text was parsed.
        reader = New Xml.XmlNodeReader(doc)
        Return DirectCast(New XmlSerializer(GetType(ClientInfo)).Deserialize(reader), ClientInfo)
    End Function

    ''' <summary>
    ''' AccessToken, the Infomaker fields and InsiderRoles are not part of this interface, so COM
    ''' callers cannot reach them.
    ''' </summary>
    <Guid(InterfaceId)>
    <ComVisible(True)>
    Public Interface _ClientInfo
        <DispId(1)>
        <XmlIgnoreAttribute()>
        ReadOnly Property ExpiryDate As DateTime

        <DispId(2)>
        Function GetCompno() As Integer
        <DispId(3)>
        Function GetContno() As Integer
        <DispId(4)>
        Function GetName() As String
        <DispId(5)>
        Function GetEmail() As String
        <DispId(6)>
        Function GetCWSKey() As String
        <DispId(7)>
        Function GetLicences() As ClientLicenceInfo
        <DispId(8)>
        Function GetDatabase() As ClientDatabaseInfo
        <DispId(9)>
        Function GetExpiry() As String
        <DispId(10)>
        Function GetInsight() As ClientInsightInfo
    End Interface
End Class


''' <summary>
''' Has no COM interface and is used only as the item type of ClientInfo.InsiderRoles, with Name
''' read from its child element.
''' </summary>
Public Class ClientInsiderRole
    Public Property Name As String
End Class


''' <summary>
''' One dashboard entry, read from each Dashboard element under the Insight element.
''' </summary>
<Serializable(),
ClassInterface(ClassInterfaceType.None),
System.ComponentModel.DesignerCategory("code"),
XmlType(AnonymousType:=True)>
Public Class ClientInsightDashboardInfo
    Implements _ClientInsightDashboardInfo
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "2b927de3-d8b7-40c4-a3f3-5e125192a067"
    Public Const InterfaceId As String = "d321d78c-a003-4738-9d2a-503a17a92dae"
    Public Const EventsId As String = "9f25d66b-7c06-4301-bdb8-0f937baa0078"
#End Region

    Public Property Name As String
    Public Property Description As String

    Public Function GetName() As String Implements _ClientInsightDashboardInfo.GetName
        Return Name
    End Function

    Public Function GetDescription() As String Implements _ClientInsightDashboardInfo.GetDescription
        Return Description
    End Function

    <Guid(InterfaceId)>
    <ComVisible(True)>
    Public Interface _ClientInsightDashboardInfo
        <DispId(1)>
        Function GetName() As String
        <DispId(2)>
        Function GetDescription() As String
    End Interface
End Class

<Serializable(),
ClassInterface(ClassInterfaceType.None),
System.ComponentModel.DesignerCategory("code"),
XmlType(AnonymousType:=True)>
Public Class ClientInsightInfo
    Implements _ClientInsightInfo
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "3d2c3849-8d67-44cd-a706-8519d2fe1006"
    Public Const InterfaceId As String = "5e531a22-5201-431e-b28f-2ad5f2c119ac"
    Public Const EventsId As String = "997f8e9f-1a0f-45f3-bc6f-c73d6739a804"
#End Region

    ''' <summary>
    ''' The XmlElement attribute on an array means the repeated Dashboard elements sit directly
    ''' under Insight with no wrapper element.
    ''' </summary>
    <XmlElement("Dashboard")>
    Public Property Dashboard As ClientInsightDashboardInfo()
    ''' <summary>
    ''' Read from an attribute on the Insight element rather than from a child element.
    ''' </summary>
    <XmlAttribute()>
    Public Property DashboardUri As String

    ''' <summary>
    ''' Always gives COM callers an array and never Nothing. For example, an Insight element with no
    ''' Dashboard children leaves Dashboard as Nothing, and the caller receives an array of length
    ''' 0.
    ''' </summary>
    Public Function GetDashboards() As ClientInsightDashboardInfo() Implements _ClientInsightInfo.GetDashboards
        Try
            ' An upper bound of -1 creates a zero-length array.
            If Dashboard Is Nothing Then Return New ClientInsightDashboardInfo(-1) {}
            Return Dashboard
        Catch ex As Exception
            Return New ClientInsightDashboardInfo(-1) {}
        End Try
    End Function

    Public Function GetDashboardUri() As String Implements _ClientInsightInfo.GetDashboardUri
        Return DashboardUri
    End Function

    <Guid(InterfaceId)>
    <ComVisible(True)>
    Public Interface _ClientInsightInfo
        <DispId(1)>
        Function GetDashboards() As ClientInsightDashboardInfo()
        <DispId(2)>
        Function GetDashboardUri() As String
    End Interface
End Class

''' <summary>
''' Licence flags read from child elements in XML Boolean form ("true", "false", "1" or "0"), and an
''' absent element leaves the flag False.
''' </summary>
<Serializable(),
ClassInterface(ClassInterfaceType.None),
System.ComponentModel.DesignerCategory("code"),
XmlType(AnonymousType:=True)>
Public Class ClientLicenceInfo
    Implements _ClientLicenceInfo
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "715a7ed4-6faa-4a53-8f89-8bfe5c299543"
    Public Const InterfaceId As String = "87510c26-630e-40a4-9a2d-8a91c3a88a4a"
    Public Const EventsId As String = "80e7a3e0-b9b2-4689-aa9c-12f39f3ca6b0"
#End Region

    Public Property Administrator As Boolean
    Public Property CRMUser As Boolean
    Public Property CMSUser As Boolean
    Public Property ProductManager As Boolean
    Public Property SupportElevator As Boolean

    Public Function GetIsAdministrator() As Boolean Implements _ClientLicenceInfo.GetIsAdministrator
        Return Administrator
    End Function

    Public Function GetIsCRMUser() As Boolean Implements _ClientLicenceInfo.GetIsCRMUser
        Return CRMUser
    End Function

    Public Function GetIsCMSUser() As Boolean Implements _ClientLicenceInfo.GetIsCMSUser
        Return CMSUser
    End Function

    Public Function GetIsProductManager() As Boolean Implements _ClientLicenceInfo.GetIsProductManager
        Return ProductManager
    End Function

    Public Function GetIsSupportElevator() As Boolean Implements _ClientLicenceInfo.GetIsSupportElevator
        Return SupportElevator
    End Function

    ''' <summary>
    ''' The DispIds are numbered in getter order from 1 to 5, and changing them breaks COM clients
    ''' bound to these ids.
    ''' </summary>
    <Guid(InterfaceId)>
    <ComVisible(True)>
    Public Interface _ClientLicenceInfo
        <DispId(1)>
        Function GetIsAdministrator() As Boolean
        <DispId(2)>
        Function GetIsCRMUser() As Boolean
        <DispId(3)>
        Function GetIsCMSUser() As Boolean
        <DispId(4)>
        Function GetIsProductManager() As Boolean
        <DispId(5)>
        Function GetIsSupportElevator() As Boolean
    End Interface
End Class
End Namespace
