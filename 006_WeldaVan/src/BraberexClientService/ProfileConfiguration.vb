' Carries one profile configuration as a WCF data contract: a company number, a contact number, a
' name and an array of profiles. Each data-member setter stores the value and raises
' PropertyChanged only when the new value differs, so bound views refresh only on real changes.
' ExtensionData keeps any received elements that this contract does not declare, so they go back
' out when the object is sent again.
Namespace BraberexClientService

    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="ProfileConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")> _
    Public Class ProfileConfiguration
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' NonSerialized keeps this unknown-member store out of field-based serialization; it is
        ''' reached only through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets field-based deserialization accept data lacking this member, leaving
        ''' it at its default, which is Nothing here and 0 for ContNoField.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CompNoField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ContNoField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private NameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ProfilesField() As WeldaVan.BraberexClientService.Profile

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property CompNo() As String
            Get
                Return Me.CompNoField
            End Get
            Set(ByVal value As String)
                ' Compares references, not string contents: an equal but distinct string instance
                ' is still stored and raises the event, while the same instance, or Nothing over
                ' Nothing, changes nothing.
                If (Object.ReferenceEquals(Me.CompNoField, value) <> True) Then
                    Me.CompNoField = value
                    Me.RaisePropertyChanged("CompNo")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ContNo() As Integer
            Get
                Return Me.ContNoField
            End Get
            Set(ByVal value As Integer)
                ' Integers compare by value, so setting 5 over 5 raises no event.
                If (Me.ContNoField.Equals(value) <> True) Then
                    Me.ContNoField = value
                    Me.RaisePropertyChanged("ContNo")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.NameField, value) <> True) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Profiles() As WeldaVan.BraberexClientService.Profile()
            Get
                Return Me.ProfilesField
            End Get
            Set(ByVal value As WeldaVan.BraberexClientService.Profile())
                ' Only the array reference is compared: a new array holding the same profiles
                ' raises the event, but changing elements inside the current array raises none.
                If (Object.ReferenceEquals(Me.ProfilesField, value) <> True) Then
                    Me.ProfilesField = value
                    Me.RaisePropertyChanged("Profiles")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The name goes out as plain text, so it must match the property name exactly for
        ''' listeners that filter on it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
