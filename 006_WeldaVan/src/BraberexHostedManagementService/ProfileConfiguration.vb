' Holds a profile configuration exchanged with a service as a data contract: a company number, a
' contact number, a name and an array of Profile objects. Each setter stores a new value only when
' it differs from the current one, and then raises PropertyChanged with the property's name, so
' bound listeners hear only about real changes. Members sent by the other side that this contract
' does not declare are kept in ExtensionData, so they are written back out on re-serialization.
Namespace BraberexHostedManagementService
    <System.SerializableAttribute(),
     System.Runtime.InteropServices.ComVisibleAttribute(False),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="ProfileConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ProfileConfiguration
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Keeps undeclared data members received during deserialization; NonSerialized keeps this
        ''' holder out of binary serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets binary deserialization of a payload lacking this field succeed,
        ''' leaving the field at its default.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CompNoField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ContNoField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private NameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ProfilesField() As Profile

        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property CompNo() As String
            Get
                Return Me.CompNoField
            End Get
            Set(value As String)
                ' This is a reference comparison, not string equality, so assigning an equal but
                ' distinct string instance still stores it and raises the event, while assigning
                ' Nothing over Nothing does nothing.
                If (Object.ReferenceEquals(Me.CompNoField, value) <> True) Then
                    Me.CompNoField = value
                    Me.RaisePropertyChanged("CompNo")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property ContNo() As Integer
            Get
                Return Me.ContNoField
            End Get
            Set(value As Integer)
                ' The integer is compared by value, so setting 5 when it already holds 5 raises no
                ' event.
                If (Me.ContNoField.Equals(value) <> True) Then
                    Me.ContNoField = value
                    Me.RaisePropertyChanged("ContNo")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.NameField, value) <> True) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Profiles() As Profile()
            Get
                Return Me.ProfilesField
            End Get
            Set(value As Profile())
                ' Only the array reference is compared, so changing elements inside the existing
                ' array raises no event; a new array must be assigned for listeners to be told.
                If (Object.ReferenceEquals(Me.ProfilesField, value) <> True) Then
                    Me.ProfilesField = value
                    Me.RaisePropertyChanged("Profiles")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' When no handler is attached, RaiseEvent does nothing; the sender passed is this
        ''' instance.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
