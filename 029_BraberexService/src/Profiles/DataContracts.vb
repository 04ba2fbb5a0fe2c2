' Declares data contracts for replies of the remote management service, all in that service's
' contract namespace so they match what it serialises. Each one implements IExtensibleDataObject,
' so members a class does not declare are kept in ExtensionData when it is deserialised and
' written back if the object is serialised again. ConnectionString is the only contract with
' declared members.
Imports System.Runtime.Serialization

Namespace Profiles
    ''' <summary>
    ''' A connection string of a database as the remote profile service sends it.
    ''' </summary>
    <Serializable, DataContract(Name:="ConnectionString", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ConnectionString
        Implements IExtensibleDataObject

        ''' <summary>
        ''' NonSerialized keeps the extension data out of the binary serialisation that Serializable
        ''' allows. The data contract serialiser reaches it through the ExtensionData property
        ''' instead.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' With no Order set, data members are written in alphabetical order of their names, so
        ''' ConnectionString comes before ConnectionType on the wire.
        ''' </summary>
        <DataMember(Name:="ConnectionString")>
        Public Property ConnectionStringMember As String

        <DataMember()>
        Public Property ConnectionType As String
    End Class

    ''' <summary>
    ''' Reply of GetServiceUserInfo. No code here reads its members; they travel in ExtensionData.
    ''' </summary>
    <Serializable, DataContract(Name:="ServiceUserConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ServiceUserConfiguration
        Implements IExtensibleDataObject

        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Reply item of GetAppUpgradeInfo. No code here reads its members; they travel in ExtensionData.
    ''' </summary>
    <Serializable, DataContract(Name:="AppUpgradeInfo", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class AppUpgradeInfo
        Implements IExtensibleDataObject

        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property
    End Class
End Namespace
