Imports System.Runtime.Serialization

Namespace ProfilesSR
    ''' <summary>
    ''' Reply of GetProfileStunnelData (the contract 029 reads the same way). No code here reads its members; they
    ''' travel in ExtensionData.
    ''' </summary>
    <Serializable, DataContract(Name:="ProfileStunnelData", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ProfileStunnelData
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
