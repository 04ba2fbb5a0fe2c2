' Client-side WCF data contracts and a proxy for a remote profile service. Profile carries an Id,
' a Name and an array of Database. Each Database carries an array of ConnectionString plus
' publisher, service and type strings, and PingResult wraps one Database with a status, message
' and optional run time. ProfileHandlerClient sends every operation through the ClientBase channel
' to the service and returns whatever comes back. Each data property setter raises PropertyChanged
' only when its comparison finds a change, and ExtensionData keeps any unrecognised elements so
' they survive a round trip back to the service.
Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace BraberexClientService
    
    ''' <summary>
    ''' The Name and Namespace in the DataContractAttribute, not the class name, are what
    ''' DataContractSerializer matches against incoming XML. Changing either one stops Profile
    ''' elements from the service from mapping onto this class.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Profile", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
    Public Class Profile
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds elements received from the service that match no DataMember here, so they can be
        ''' written back unchanged. NonSerialized keeps it out of [Serializable]-style formatter
        ''' output, which is separate from the data contract path.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream that lacks this
        ''' field, leaving it at its default (Nothing here) instead of failing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DatabasesField() As Database
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        ''' <summary>
        ''' Browsable(false) hides the round-trip bag from property grids and designers. It does not
        ''' affect serialization.
        ''' </summary>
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
        Public Property Databases() As Database()
            Get
                Return Me.DatabasesField
            End Get
            Set
                ' The change test compares array references only. Assigning the same array
                ' instance raises nothing, and editing elements inside the current array never
                ' raises PropertyChanged. To notify listeners, assign a new array.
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
                ' Integer.Equals compares values. If Id is already 5, setting 5 again is a no-op
                ' with no event, while setting 6 stores it and raises "Id".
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
                ' String comparison here is by reference, not content. Two distinct string
                ' instances holding the same text count as a change and raise "Name". Nothing
                ' replaced by Nothing raises nothing.
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by the property setters with the property's own name, which is what data-binding
        ''' listeners match on.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raising with no subscribers does nothing in Visual Basic, so setters can call this
        ''' unconditionally. A misspelled name here would leave bound controls stale.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Same contract namespace as Profile, because the serializer must resolve Profile.Databases
    ''' elements against this contract name.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Database", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
    Public Class Database
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Each Database may hold several ConnectionString entries. A missing element deserializes
        ''' as Nothing, not an empty array, so callers must check before iterating.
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
        Public Property Connection() As ConnectionString()
            Get
                Return Me.ConnectionField
            End Get
            Set
                ' As with Databases, only a new array instance counts as a change. In-place
                ' element edits raise no event.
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
                ' Reference comparison, so setting equal text from a different instance still
                ' raises "Publisher".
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
        
        ''' <summary>
        ''' This property named Type hides the inherited Object.GetType only by name, not signature.
        ''' The wire element is "Type" because the DataMember has no Name override.
        ''' </summary>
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The DataContract name "ConnectionString" equals this class name, so the member that carries
    ''' the text needs a different VB identifier.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ConnectionString", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
    Public Class ConnectionString
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ConnectionStringMemberField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ConnectionTypeField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A VB member cannot share its class's name. The DataMember Name maps the wire element
        ''' "ConnectionString" onto ConnectionStringMember. The PropertyChanged name below uses the
        ''' VB property name, not the wire name.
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
                ' Reference comparison: identical text in a new string instance still counts as a
                ' change.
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
    
    ''' <summary>
    ''' This contract sits in a different XML namespace from Profile, Database and ConnectionString.
    ''' Moving it into theirs would stop PingResult replies from deserializing, even though it
    ''' embeds a Database from the other namespace.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="PingResult", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexService")>  _
    Public Class PingResult
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Holds a full Database instance, deserialized through the Database contract's own
        ''' namespace.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DatabaseField As Database
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MessageField As String
        
        ''' <summary>
        ''' This is an Integer, not a Profile instance, matching the Integer profile argument that
        ''' Ping takes.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProfileField As Integer
        
        ''' <summary>
        ''' Nullable, so an absent or nil RunAt element leaves Nothing rather than a default date.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RunAtField As System.Nullable(Of Date)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatusField As PingStatus
        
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
        Public Property Database() As Database
            Get
                Return Me.DatabaseField
            End Get
            Set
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
                ' Nullable(Of Date).Equals treats two Nothing values as equal and Nothing versus
                ' any date as different. Going from Nothing to a date raises "RunAt", and setting
                ' the same date twice raises only once.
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
                ' Compared with Equals on PingStatus values, so reassigning the current status
                ' raises no event.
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
    ''' ClientBase owns the channel. It is created from configuration or the supplied binding,
    ''' opened on first use and shared by every operation below. Once the channel faults, calls on
    ''' this instance keep failing, so a faulted client has to be aborted and a new one constructed.
    ''' Close or Abort, both inherited, release the connection.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(false),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ProfileHandlerClient
        Inherits System.ServiceModel.ClientBase(Of WeldaVan.BraberexClientService.IProfileHandler)
        Implements WeldaVan.BraberexClientService.IProfileHandler
        
        ''' <summary>
        ''' Uses the single client endpoint for this contract found in the application
        ''' configuration. If there are none, or several, WCF throws.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a named endpoint element from configuration, which must exist.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding and behaviours from the named configuration endpoint but overrides its
        ''' address with this URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload but with a prebuilt EndpointAddress, which can carry
        ''' identity and headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Skips configuration entirely, and the caller supplies both binding and address.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Passes all five arguments, including the password, straight to the service with no local
        ''' checks. Empty or Nothing values are sent as they are, and service faults surface here as
        ''' exceptions.
        ''' </summary>
        Public Function GetConnectionString(ByVal profileId As Integer, ByVal publisher As String, ByVal username As String, ByVal password As String, ByVal connectionType As String) As String Implements WeldaVan.BraberexClientService.IProfileHandler.GetConnectionString
            Return MyBase.Channel.GetConnectionString(profileId, publisher, username, password, connectionType)
        End Function
        
        ''' <summary>
        ''' A Nothing profileid is sent as a nil value rather than being replaced locally. What the
        ''' service does with it is up to the service.
        ''' </summary>
        Public Function GetContactProfiles(ByVal contno As Integer, ByVal cwskey As String, ByVal profileid As System.Nullable(Of Integer)) As WeldaVan.BraberexClientService.ProfileConfiguration Implements WeldaVan.BraberexClientService.IProfileHandler.GetContactProfiles
            Return MyBase.Channel.GetContactProfiles(contno, cwskey, profileid)
        End Function
        
        ''' <summary>
        ''' One-way or not, this returns only after the channel call completes, and errors from the
        ''' service come back as exceptions on this thread.
        ''' </summary>
        Public Sub ReloadProfilesFromWeb() Implements WeldaVan.BraberexClientService.IProfileHandler.ReloadProfilesFromWeb
            MyBase.Channel.ReloadProfilesFromWeb
        End Sub
        
        ''' <summary>
        ''' No arguments and no result. Everything happens on the service side, so nothing local is
        ''' changed by this call.
        ''' </summary>
        Public Sub InitialiseStunnelConfig() Implements WeldaVan.BraberexClientService.IProfileHandler.InitialiseStunnelConfig
            MyBase.Channel.InitialiseStunnelConfig
        End Sub
        
        Public Sub UpdateStunnelConfig() Implements WeldaVan.BraberexClientService.IProfileHandler.UpdateStunnelConfig
            MyBase.Channel.UpdateStunnelConfig
        End Sub
        
        ''' <summary>
        ''' The Database instance is serialized and sent as a copy. Changes the service makes to it
        ''' come back only inside the returned PingResult. The force flag is forwarded unchanged,
        ''' and the proxy itself caches nothing.
        ''' </summary>
        Public Function Ping(ByVal profile As Integer, ByVal database As WeldaVan.BraberexClientService.Database, ByVal force As Boolean) As WeldaVan.BraberexClientService.PingResult Implements WeldaVan.BraberexClientService.IProfileHandler.Ping
            Return MyBase.Channel.Ping(profile, database, force)
        End Function
        
        ''' <summary>
        ''' Any cache lives on the service side. This proxy keeps no ping state of its own to clear.
        ''' </summary>
        Public Sub ClearPingCache() Implements WeldaVan.BraberexClientService.IProfileHandler.ClearPingCache
            MyBase.Channel.ClearPingCache
        End Sub
        
        ''' <summary>
        ''' Like the other Sub operations, this returns nothing, so success is known only by the
        ''' absence of an exception.
        ''' </summary>
        Public Sub InstallPlugins() Implements WeldaVan.BraberexClientService.IProfileHandler.InstallPlugins
            MyBase.Channel.InstallPlugins
        End Sub
        
        ''' <summary>
        ''' Returns a new dictionary deserialized from the reply, so altering it locally does not
        ''' affect the service.
        ''' </summary>
        Public Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String) Implements WeldaVan.BraberexClientService.IProfileHandler.GetInsiderFeatures
            Return MyBase.Channel.GetInsiderFeatures
        End Function
    End Class
    
End Namespace
