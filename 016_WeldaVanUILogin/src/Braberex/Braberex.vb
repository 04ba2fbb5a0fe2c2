' Holds the data contracts and client proxy used to talk to a remote profile service through the
' platform's service model. Database, ConnectionString and PingResult are serializable records:
' each setter stores the value and raises PropertyChanged only when its equality test says the
' value changed. ExtensionData keeps members the contracts do not declare. PingResult nests a
' Database, which holds an array of ConnectionString. ProfileHandlerClient passes each call,
' synchronous or Task-returning, straight to the ClientBase channel; Ping sends a Database out and
' gets a PingResult back. Option Strict Off allows implicit narrowing and late binding throughout
' the file.
Option Strict Off
Option Explicit On

Namespace Braberex
''' <summary>
''' Data contract for a database record. It is serialized under the name and namespace in its
''' attribute, which must match the service's schema for members to bind.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="Database", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
 System.SerializableAttribute()>  _
Public Class Database
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Kept out of binary serialization; only the data contract serializer fills it, through
    ''' ExtensionData.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets binary deserialization succeed when this field is missing from the
    ''' stream, leaving it Nothing; the other fields carry the same attribute for the same reason.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ConnectionField() As ConnectionString
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PublisherField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private Service1Field As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private Service2Field As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TypeField As String
    
    ''' <summary>
    ''' On read, the data contract serializer stores unrecognised members here and writes them back
    ''' when the object is sent, so extra data from the service survives a round trip. Unlike the
    ''' data members, the setter raises no PropertyChanged.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nothing when the reply omits the member.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Connection() As ConnectionString()
        Get
            Return Me.ConnectionField
        End Get
        Set
            ' Compares by reference. Assigning the same array instance raises nothing, and
            ' changing elements of the current array in place never raises PropertyChanged.
            If (Object.ReferenceEquals(Me.ConnectionField, value) <> true) Then
                Me.ConnectionField = value
                Me.RaisePropertyChanged("Connection")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Publisher() As String
        Get
            Return Me.PublisherField
        End Get
        Set
            ' With strings, ReferenceEquals means an equal value held in a different instance
            ' still counts as a change and raises the event. Assigning Nothing over Nothing stays
            ' silent.
            If (Object.ReferenceEquals(Me.PublisherField, value) <> true) Then
                Me.PublisherField = value
                Me.RaisePropertyChanged("Publisher")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Service1() As String
        Get
            Return Me.Service1Field
        End Get
        Set
            If (Object.ReferenceEquals(Me.Service1Field, value) <> true) Then
                Me.Service1Field = value
                Me.RaisePropertyChanged("Service1")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Service2() As String
        Get
            Return Me.Service2Field
        End Get
        Set
            If (Object.ReferenceEquals(Me.Service2Field, value) <> true) Then
                Me.Service2Field = value
                Me.RaisePropertyChanged("Service2")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Type() As String
        Get
            Return Me.TypeField
        End Get
        Set
            If (Object.ReferenceEquals(Me.TypeField, value) <> true) Then
                Me.TypeField = value
                Me.RaisePropertyChanged("Type")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Raised by the data member setters when their equality test fails. With no handlers attached,
    ''' RaiseEvent does nothing.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected so derived classes can report their own properties. The name passed must match a
    ''' property name for data-binding listeners to react.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

'''<summary>
'''Represents a database connection string.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ConnectionString", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
 System.SerializableAttribute()>  _
Public Class ConnectionString
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ConnectionStringMemberField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ConnectionTypeField As String
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Serialized under the element name ConnectionString while the property is
    ''' ConnectionStringMember. PropertyChanged therefore reports the property name, not the element
    ''' name.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Name:="ConnectionString")>  _
    Public Property ConnectionStringMember() As String
        Get
            Return Me.ConnectionStringMemberField
        End Get
        Set
            If (Object.ReferenceEquals(Me.ConnectionStringMemberField, value) <> true) Then
                Me.ConnectionStringMemberField = value
                Me.RaisePropertyChanged("ConnectionStringMember")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property ConnectionType() As String
        Get
            Return Me.ConnectionTypeField
        End Get
        Set
            ' Same reference test as the other string setters, so an equal string in a new
            ' instance still raises the event.
            If (Object.ReferenceEquals(Me.ConnectionTypeField, value) <> true) Then
                Me.ConnectionTypeField = value
                Me.RaisePropertyChanged("ConnectionType")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

'''<summary>
'''Represents a result of a profile ping operation.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="PingResult", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexService"),  _
 System.SerializableAttribute()>  _
Public Class PingResult
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' PingResult belongs to the BraberexService namespace, unlike Database and
    ''' ConnectionString. Each namespace must stay exactly as the service uses it.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Nested Database contract, deserialized under the namespace declared on Database rather than
    ''' this class's.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DatabaseField As Database
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MessageField As String
    
    ''' <summary>
    ''' Value type, so it stays 0 when the reply omits it.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ProfileField As Integer
    
    ''' <summary>
    ''' Nullable, so a missing or nil timestamp reads as Nothing rather than Date.MinValue.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private RunAtField As System.Nullable(Of Date)
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StatusField As PingStatus
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Database() As Database
        Get
            Return Me.DatabaseField
        End Get
        Set
            ' Reference comparison for the nested Database. Changes made inside the same instance
            ' do not raise here; only Database's own PropertyChanged reports them.
            If (Object.ReferenceEquals(Me.DatabaseField, value) <> true) Then
                Me.DatabaseField = value
                Me.RaisePropertyChanged("Database")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Message() As String
        Get
            Return Me.MessageField
        End Get
        Set
            If (Object.ReferenceEquals(Me.MessageField, value) <> true) Then
                Me.MessageField = value
                Me.RaisePropertyChanged("Message")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Profile() As Integer
        Get
            Return Me.ProfileField
        End Get
        Set
            ' Value comparison: writing the current number again raises nothing. Setting 0 on a
            ' new instance is also silent, because 0 is the initial value.
            If (Me.ProfileField.Equals(value) <> true) Then
                Me.ProfileField = value
                Me.RaisePropertyChanged("Profile")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property RunAt() As System.Nullable(Of Date)
        Get
            Return Me.RunAtField
        End Get
        Set
            ' Nullable Equals treats two Nothing values as equal and otherwise compares the dates.
            ' For example, Nothing to Nothing is silent, while Nothing to a date raises the event.
            If (Me.RunAtField.Equals(value) <> true) Then
                Me.RunAtField = value
                Me.RaisePropertyChanged("RunAt")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Status() As PingStatus
        Get
            Return Me.StatusField
        End Get
        Set
            ' Compared with Equals, so only a different PingStatus value raises the event.
            If (Me.StatusField.Equals(value) <> true) Then
                Me.StatusField = value
                Me.RaisePropertyChanged("Status")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Client proxy for the profile handler contract. Each member passes its arguments unchanged to the
''' channel that ClientBase opens and returns the service's reply. No error handling is added, so
''' communication and service faults reach the caller. The instance owns that channel.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class ProfileHandlerClient
    Inherits System.ServiceModel.ClientBase(Of WeldaVan.UI.Login.Braberex.IProfileHandler)
    Implements WeldaVan.UI.Login.Braberex.IProfileHandler
    
    ''' <summary>
    ''' Takes the endpoint for the contract from the application configuration.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Picks the configured endpoint by name.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Keeps the named endpoint's settings but sends to remoteAddress instead of the configured
    ''' address, given here as a string.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Needs no configuration at all: binding and address both come from code.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Credentials and connectionType are sent exactly as given, and the returned string comes
    ''' straight from the reply.
    ''' </summary>
    Public Function GetConnectionString(ByVal profileId As Integer, ByVal publisher As String, ByVal username As String, ByVal password As String, ByVal connectionType As String) As String Implements WeldaVan.UI.Login.Braberex.IProfileHandler.GetConnectionString
        Return MyBase.Channel.GetConnectionString(profileId, publisher, username, password, connectionType)
    End Function
    
    ''' <summary>
    ''' Returns the channel's Task without awaiting it, leaving the caller to await the result;
    ''' every other Task-returning member below does the same.
    ''' </summary>
    Public Function GetConnectionStringAsync(ByVal profileId As Integer, ByVal publisher As String, ByVal username As String, ByVal password As String, ByVal connectionType As String) As System.Threading.Tasks.Task(Of String) Implements WeldaVan.UI.Login.Braberex.IProfileHandler.GetConnectionStringAsync
        Return MyBase.Channel.GetConnectionStringAsync(profileId, publisher, username, password, connectionType)
    End Function
    
    ''' <summary>
    ''' contno and cwskey go through unchanged, and a Nothing profileid is forwarded as Nothing.
    ''' </summary>
    Public Function GetContactProfiles(ByVal contno As Integer, ByVal cwskey As String, ByVal profileid As System.Nullable(Of Integer)) As WeldaVan.UI.Login.Braberex.ProfileConfiguration Implements WeldaVan.UI.Login.Braberex.IProfileHandler.GetContactProfiles
        Return MyBase.Channel.GetContactProfiles(contno, cwskey, profileid)
    End Function
    
    Public Function GetContactProfilesAsync(ByVal contno As Integer, ByVal cwskey As String, ByVal profileid As System.Nullable(Of Integer)) As System.Threading.Tasks.Task(Of WeldaVan.UI.Login.Braberex.ProfileConfiguration) Implements WeldaVan.UI.Login.Braberex.IProfileHandler.GetContactProfilesAsync
        Return MyBase.Channel.GetContactProfilesAsync(contno, cwskey, profileid)
    End Function
    
    ''' <summary>
    ''' Returns no value; the call completes when the channel call returns.
    ''' </summary>
    Public Sub ReloadProfilesFromWeb() Implements WeldaVan.UI.Login.Braberex.IProfileHandler.ReloadProfilesFromWeb
        MyBase.Channel.ReloadProfilesFromWeb
    End Sub
    
    Public Function ReloadProfilesFromWebAsync() As System.Threading.Tasks.Task Implements WeldaVan.UI.Login.Braberex.IProfileHandler.ReloadProfilesFromWebAsync
        Return MyBase.Channel.ReloadProfilesFromWebAsync
    End Function
    
    Public Sub UpdateStunnelConfig() Implements WeldaVan.UI.Login.Braberex.IProfileHandler.UpdateStunnelConfig
        MyBase.Channel.UpdateStunnelConfig
    End Sub
    
    Public Function UpdateStunnelConfigAsync() As System.Threading.Tasks.Task Implements WeldaVan.UI.Login.Braberex.IProfileHandler.UpdateStunnelConfigAsync
        Return MyBase.Channel.UpdateStunnelConfigAsync
    End Function
    
    ''' <summary>
    ''' Serializes the given Database together with force and returns a new PingResult built from
    ''' the reply. Edits to that result stay local.
    ''' </summary>
    Public Function Ping(ByVal profile As Integer, ByVal database As WeldaVan.UI.Login.Braberex.Database, ByVal force As Boolean) As WeldaVan.UI.Login.Braberex.PingResult Implements WeldaVan.UI.Login.Braberex.IProfileHandler.Ping
        Return MyBase.Channel.Ping(profile, database, force)
    End Function
    
    Public Function PingAsync(ByVal profile As Integer, ByVal database As WeldaVan.UI.Login.Braberex.Database, ByVal force As Boolean) As System.Threading.Tasks.Task(Of WeldaVan.UI.Login.Braberex.PingResult) Implements WeldaVan.UI.Login.Braberex.IProfileHandler.PingAsync
        Return MyBase.Channel.PingAsync(profile, database, force)
    End Function
    
    Public Sub ClearPingCache() Implements WeldaVan.UI.Login.Braberex.IProfileHandler.ClearPingCache
        MyBase.Channel.ClearPingCache
    End Sub
    
    Public Function ClearPingCacheAsync() As System.Threading.Tasks.Task Implements WeldaVan.UI.Login.Braberex.IProfileHandler.ClearPingCacheAsync
        Return MyBase.Channel.ClearPingCacheAsync
    End Function
    
    Public Sub InstallPlugins() Implements WeldaVan.UI.Login.Braberex.IProfileHandler.InstallPlugins
        MyBase.Channel.InstallPlugins
    End Sub
    
    Public Function InstallPluginsAsync() As System.Threading.Tasks.Task Implements WeldaVan.UI.Login.Braberex.IProfileHandler.InstallPluginsAsync
        Return MyBase.Channel.InstallPluginsAsync
    End Function
    
    ''' <summary>
    ''' Returns a string-to-string dictionary built from the reply.
    ''' </summary>
    Public Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String) Implements WeldaVan.UI.Login.Braberex.IProfileHandler.GetInsiderFeatures
        Return MyBase.Channel.GetInsiderFeatures
    End Function
    
    Public Function GetInsiderFeaturesAsync() As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, String)) Implements WeldaVan.UI.Login.Braberex.IProfileHandler.GetInsiderFeaturesAsync
        Return MyBase.Channel.GetInsiderFeaturesAsync
    End Function
    
    ''' <summary>
    ''' Sends only the profile id; nothing comes back.
    ''' </summary>
    Public Sub SetSupportElevator(ByVal profileId As Integer) Implements WeldaVan.UI.Login.Braberex.IProfileHandler.SetSupportElevator
        MyBase.Channel.SetSupportElevator(profileId)
    End Sub
    
    Public Function SetSupportElevatorAsync(ByVal profileId As Integer) As System.Threading.Tasks.Task Implements WeldaVan.UI.Login.Braberex.IProfileHandler.SetSupportElevatorAsync
        Return MyBase.Channel.SetSupportElevatorAsync(profileId)
    End Function
End Class
End Namespace
