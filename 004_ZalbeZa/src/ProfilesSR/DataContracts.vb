Imports System.Runtime.Serialization

Namespace ProfilesSR
    ''' <summary>
    ''' Reply of GetProfileConfig / GetProfileConfiguration. No code here reads its members; they travel in ExtensionData.
    ''' </summary>
    <Serializable, DataContract(Name:="ProfileConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ProfileConfiguration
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
End Namespace
