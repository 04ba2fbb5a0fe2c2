' Defines the data contracts that a Braberex management service exchanges with this monitor: a
' ProfileConfiguration carries a company number, a contract number, a name and an array of
' Profile, and each Profile carries a connection-failed flag, an array of Database, an id and a
' name. Each property setter compares the new value with the stored one and raises PropertyChanged
' only when they differ, so bound listeners hear about real changes only. ExtensionData lets the
' data contract serializer keep members it does not recognise and write them back out unchanged
' when the object is serialized again.
Option Strict On
Option Explicit On

Namespace BraberexWeb
<System.Runtime.Serialization.DataContractAttribute(Name:="ProfileConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
Partial Public Class ProfileConfiguration
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Marked NonSerialized so binary serialization skips it; the data contract serializer fills it
    ''' through ExtensionData with wire members that have no matching property here.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets binary deserialization accept data that lacks this member, in which case
    ''' the field keeps its default (Nothing here, 0 for the Integer fields).
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CompNoField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ContNoField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private NameField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ProfilesField() As Profile
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property CompNo() As String
        Get
            Return Me.CompNoField
        End Get
        Set
            ' Strings are compared by reference, so assigning a different instance holding the
            ' same text still counts as a change and raises the event; only re-assigning the very
            ' same instance is ignored.
            If (Object.ReferenceEquals(Me.CompNoField, value) <> true) Then
                Me.CompNoField = value
                Me.RaisePropertyChanged("CompNo")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ContNo() As Integer
        Get
            Return Me.ContNoField
        End Get
        Set
            ' Value types use Equals, so setting 5 over an existing 5 raises nothing.
            If (Me.ContNoField.Equals(value) <> true) Then
                Me.ContNoField = value
                Me.RaisePropertyChanged("ContNo")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Name() As String
        Get
            Return Me.NameField
        End Get
        Set
            If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                Me.NameField = value
                Me.RaisePropertyChanged("Name")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Profiles() As Profile()
        Get
            Return Me.ProfilesField
        End Get
        Set
            ' Arrays are compared by reference: editing an element in place raises no event, and
            ' only replacing the whole array does.
            If (Object.ReferenceEquals(Me.ProfilesField, value) <> true) Then
                Me.ProfilesField = value
                Me.RaisePropertyChanged("Profiles")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' The compiler backs this event with the hidden field PropertyChangedEvent, which
    ''' RaisePropertyChanged reads directly.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The handler is copied to a local first, so a subscriber removed on another thread
        ' between the Nothing check and the call cannot leave a null delegate being invoked.
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

<System.Runtime.Serialization.DataContractAttribute(Name:="Profile", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
Partial Public Class Profile
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Same round-trip store as in ProfileConfiguration: not binary-serialized, filled only by the
    ''' data contract serializer.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ConnectionFailedField As Boolean
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DatabasesField() As Database
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IdField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private NameField As String
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ConnectionFailed() As Boolean
        Get
            Return Me.ConnectionFailedField
        End Get
        Set
            ' A Boolean compared by value, so only a real flip between True and False raises
            ' ConnectionFailed.
            If (Me.ConnectionFailedField.Equals(value) <> true) Then
                Me.ConnectionFailedField = value
                Me.RaisePropertyChanged("ConnectionFailed")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Databases() As Database()
        Get
            Return Me.DatabasesField
        End Get
        Set
            ' Like ProfileConfiguration.Profiles, only a new array reference counts as a change.
            If (Object.ReferenceEquals(Me.DatabasesField, value) <> true) Then
                Me.DatabasesField = value
                Me.RaisePropertyChanged("Databases")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Id() As Integer
        Get
            Return Me.IdField
        End Get
        Set
            If (Me.IdField.Equals(value) <> true) Then
                Me.IdField = value
                Me.RaisePropertyChanged("Id")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Name() As String
        Get
            Return Me.NameField
        End Get
        Set
            If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                Me.NameField = value
                Me.RaisePropertyChanged("Name")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected, so other parts of this partial class or a derived class can raise the event for
    ''' changes they make themselves.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
End Namespace
