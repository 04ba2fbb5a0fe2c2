' Data contract pairing a profile id with two service names. It uses the same change-notifying
' property pattern as the other profile contracts, raising PropertyChanged only when an assignment
' alters the stored value. Unknown incoming members are kept in ExtensionData so they are written
' back unchanged.
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Profiles
    <Serializable, DebuggerStepThrough, System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="ProfileStunnelData", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ProfileStunnelData
        Implements IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged


        ''' <summary>
        ''' Kept out of formatter serialization. The data contract serializer fills and reads it via
        ''' ExtensionData.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject
        ''' <summary>
        ''' OptionalField lets an older formatter stream without this member load, with the id
        ''' defaulting to 0.
        ''' </summary>
        <OptionalField>
        Private ProfileIdField As Integer
        <OptionalField>
        Private ServiceName1Field As String
        <OptionalField>
        Private ServiceName2Field As String


        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <DataMember()>
        Public Property ProfileId() As Integer
            Get
                Return Me.ProfileIdField
            End Get
            Set(value As Integer)
                ' Compared by value. Setting 7 over 7 raises nothing, while 7 to 8 raises
                ' ProfileId.
                If (Me.ProfileIdField.Equals(value) <> True) Then
                    Me.ProfileIdField = value
                    Me.RaisePropertyChanged("ProfileId")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property ServiceName1() As String
            Get
                Return Me.ServiceName1Field
            End Get
            Set(value As String)
                ' The comparison is by reference, so an equal name in a different string instance
                ' still raises ServiceName1.
                If (Object.ReferenceEquals(Me.ServiceName1Field, value) <> True) Then
                    Me.ServiceName1Field = value
                    Me.RaisePropertyChanged("ServiceName1")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property ServiceName2() As String
            Get
                Return Me.ServiceName2Field
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.ServiceName2Field, value) <> True) Then
                    Me.ServiceName2Field = value
                    Me.RaisePropertyChanged("ServiceName2")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Listeners receive the property name as a string, so renaming a property without updating
        ''' its literal here silently breaks bindings that watch it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
