' Describes a WCF profile-management contract on the caller's side. Six data-contract classes
' carry the results: Profile, Database, ConnectionString, ServiceUserConfiguration, AppUpgradeInfo
' and Extension. ProfilesClient forwards each IProfiles operation to a channel that ClientBase
' supplies. Results nest: a Profile holds Database entries, each Database holds ConnectionString
' entries, and AppUpgradeInfo holds arrays of Extension, OffPeakTime and Plugin. Each data class
' keeps its values in private backing fields and raises PropertyChanged only when a setter's guard
' finds a different value. Each one also keeps members it does not recognise in ExtensionData, so
' they survive a read-and-resend round trip.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace BraberexHostedManagementService
    
    ''' <summary>
    ''' Profile is serialized under the contract name Profile. DebuggerStepThrough makes the
    ''' debugger step over its accessors, and ComVisible(false) keeps it out of COM type libraries.
    ''' Serializable also lets binary formatters handle it, which is why the fields below carry
    ''' NonSerialized and OptionalField.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Profile", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute(),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false)>  _
    Public Class Profile
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds message members that the data-contract deserializer did not match to a property,
        ''' so sending the object back repeats them unchanged. NonSerialized keeps this bag out of
        ''' binary serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization accept a stream that lacks this field; it is
        ''' then left at its type default. Here that is False; for the fields below it is Nothing
        ''' for arrays and strings and 0 for Id.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ConnectionFailedField As Boolean
        
        ''' <summary>
        ''' Can stay Nothing when the message omits Databases, so callers should test for Nothing
        ''' before iterating it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DatabasesField() As WeldaVan.BraberexHostedManagementService.Database
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        ''' <summary>
        ''' Browsable(false) hides this bag from property grids. Unlike the data members, its setter
        ''' assigns without a guard and raises no change notification.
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
        
        ''' <summary>
        ''' DataMember sits on the property rather than the field, so the serialized element name is
        ''' the property name, ConnectionFailed.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ConnectionFailed() As Boolean
            Get
                Return Me.ConnectionFailedField
            End Get
            Set
                ' Value-type members are compared with Equals. Setting False while the field
                ' already holds False raises nothing; only an actual change notifies listeners.
                If (Me.ConnectionFailedField.Equals(value) <> true) Then
                    Me.ConnectionFailedField = value
                    Me.RaisePropertyChanged("ConnectionFailed")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Databases() As WeldaVan.BraberexHostedManagementService.Database()
            Get
                Return Me.DatabasesField
            End Get
            Set
                ' Arrays are compared by reference. Assigning a new array with identical contents
                ' still raises PropertyChanged, while replacing an element inside the current
                ' array raises nothing.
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
                ' For example, setting Id to 5 twice in a row stores the value once and raises a
                ' single PropertyChanged event.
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
                ' Strings are compared by reference, not by content. Two distinct String instances
                ' holding the same text count as a change and raise an event; assigning the same
                ' instance again does not.
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers receive the name each setter passes to RaisePropertyChanged, which is always
        ''' the VB property name.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setters can call this freely
        ''' once their guard passes.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Database is the element type of Profile.Databases. It carries its own ConnectionString
    ''' entries, a publisher, two service strings and a type string, and its setters follow the same
    ''' change rules as Profile's.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Database", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute(),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false)>  _
    Public Class Database
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' May be Nothing when the message leaves Connection out; an empty array and Nothing are
        ''' distinct states here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ConnectionField() As WeldaVan.BraberexHostedManagementService.ConnectionString
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PublisherField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Service1Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Service2Field As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TypeField As String
        
        ''' <summary>
        ''' Same round-trip bag as in Profile, and it likewise sends no change notification.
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
        Public Property Connection() As WeldaVan.BraberexHostedManagementService.ConnectionString()
            Get
                Return Me.ConnectionField
            End Get
            Set
                ' Reference comparison: handing back the array obtained from the getter, after
                ' editing its elements, raises no event.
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
                ' Service1 and Service2 are stored independently; nothing in this class ties one
                ' to the other or requires either to be set.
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
        ''' Type is bracketed because it is a VB keyword. The serialized name and the name passed to
        ''' PropertyChanged are both plain Type.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property [Type]() As String
            Get
                Return Me.TypeField
            End Get
            Set
                ' The guard compares string references, as in the other string properties.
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
    ''' ConnectionString pairs connection text with a connection-type string. Because its natural
    ''' member name equals the class name, the property below is renamed.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ConnectionString", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute(),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false)>  _
    Public Class ConnectionString
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Backing field for the renamed member; it defaults to Nothing when the message omits it.
        ''' </summary>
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
        ''' VB does not allow a member with the same name as its class, so the property is called
        ''' ConnectionStringMember. Name:="ConnectionString" keeps the serialized element name;
        ''' renaming the property is harmless only while this Name argument stays.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Name:="ConnectionString")>  _
        Public Property ConnectionStringMember() As String
            Get
                Return Me.ConnectionStringMemberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ConnectionStringMemberField, value) <> true) Then
                    Me.ConnectionStringMemberField = value
                    ' The notification uses the VB name ConnectionStringMember, not the serialized
                    ' name, so bindings must refer to ConnectionStringMember.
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
                ' Reference comparison again: a ConnectionType read from a new message arrives as
                ' a new string instance, so assigning it raises an event even when the text is
                ' unchanged.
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
    ''' GetServiceUserInfo returns this class. It links a user name to one profile through ProfileId
    ''' and adds name, description and publisher strings.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceUserConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute(),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false)>  _
    Public Class ServiceUserConfiguration
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProfileDescriptionField As String
        
        ''' <summary>
        ''' If the message omits ProfileId it stays 0, which this class cannot tell apart from a
        ''' sent value of 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProfileIdField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PublisherField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UserNameField As String
        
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
        Public Property ProfileDescription() As String
            Get
                Return Me.ProfileDescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ProfileDescriptionField, value) <> true) Then
                    Me.ProfileDescriptionField = value
                    Me.RaisePropertyChanged("ProfileDescription")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ProfileId() As Integer
            Get
                Return Me.ProfileIdField
            End Get
            Set
                ' Integer comparison with Equals, so only a different id raises ProfileId.
                If (Me.ProfileIdField.Equals(value) <> true) Then
                    Me.ProfileIdField = value
                    Me.RaisePropertyChanged("ProfileId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Publisher() As String
            Get
                Return Me.PublisherField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PublisherField, value) <> true) Then
                    Me.PublisherField = value
                    Me.RaisePropertyChanged("Publisher")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UserName() As String
            Get
                Return Me.UserNameField
            End Get
            Set
                ' UserName follows the same reference-based change rule as every string property
                ' in this class.
                If (Object.ReferenceEquals(Me.UserNameField, value) <> true) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Each member forwards straight to MyBase.Channel, which ClientBase creates on first use from
    ''' the endpoint chosen in the constructor. The class adds no logic, so service faults and
    ''' communication errors surface unchanged. Closing or aborting the connection is done through
    ''' the ClientBase members the caller inherits.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.InteropServices.ComVisibleAttribute(false)>  _
    Public Class ProfilesClient
        Inherits System.ServiceModel.ClientBase(Of WeldaVan.BraberexHostedManagementService.IProfiles)
        Implements WeldaVan.BraberexHostedManagementService.IProfiles
        
        ''' <summary>
        ''' Uses the single endpoint configured for the IProfiles contract in the application
        ''' configuration. ClientBase throws if there is no such endpoint or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the endpoint element with this name from configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes binding and behaviours from the named endpoint but replaces its address with this
        ''' URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the address arrives already parsed as an
        ''' EndpointAddress, which can also carry identity and headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration entry at all: binding and address both come from the caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Blocks until the service replies. supportElevate is Nullable(Of Integer), so Nothing can
        ''' be sent when the caller has no value.
        ''' </summary>
        Public Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As WeldaVan.BraberexHostedManagementService.ProfileConfiguration Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetProfileConfiguration
            Return MyBase.Channel.GetProfileConfiguration(cwskey, contno, machinename, supportElevate)
        End Function
        
        ''' <summary>
        ''' Returns the channel's Task without awaiting it, so exceptions appear when the caller
        ''' awaits. Sync and async variants share the one channel owned by this client.
        ''' </summary>
        Public Function GetProfileConfigurationAsync(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As System.Threading.Tasks.Task(Of WeldaVan.BraberexHostedManagementService.ProfileConfiguration) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetProfileConfigurationAsync
            Return MyBase.Channel.GetProfileConfigurationAsync(cwskey, contno, machinename, supportElevate)
        End Function
        
        ''' <summary>
        ''' Arguments reach the service in declared order. primary and hostednetwork are forwarded
        ''' as plain flags, and this client does not interpret them.
        ''' </summary>
        Public Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetConnectionString
            Return MyBase.Channel.GetConnectionString(profile, publisher, primary, hostednetwork, connectiontype)
        End Function
        
        Public Function GetConnectionStringAsync(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As System.Threading.Tasks.Task(Of String) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetConnectionStringAsync
            Return MyBase.Channel.GetConnectionStringAsync(profile, publisher, primary, hostednetwork, connectiontype)
        End Function
        
        ''' <summary>
        ''' Returns the ServiceUserConfiguration the service builds for this user name, or whatever
        ''' the service sends for an unknown name; this code adds no check.
        ''' </summary>
        Public Function GetServiceUserInfo(ByVal username As String) As WeldaVan.BraberexHostedManagementService.ServiceUserConfiguration Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetServiceUserInfo
            Return MyBase.Channel.GetServiceUserInfo(username)
        End Function
        
        Public Function GetServiceUserInfoAsync(ByVal username As String) As System.Threading.Tasks.Task(Of WeldaVan.BraberexHostedManagementService.ServiceUserConfiguration) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetServiceUserInfoAsync
            Return MyBase.Channel.GetServiceUserInfoAsync(username)
        End Function
        
        ''' <summary>
        ''' The dictionary is exactly what the service returns; no particular keys are checked or
        ''' required here.
        ''' </summary>
        Public Function GetVersionSpecificInfo(ByVal environment As String) As System.Collections.Generic.Dictionary(Of String, String) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetVersionSpecificInfo
            Return MyBase.Channel.GetVersionSpecificInfo(environment)
        End Function
        
        Public Function GetVersionSpecificInfoAsync(ByVal environment As String) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, String)) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetVersionSpecificInfoAsync
            Return MyBase.Channel.GetVersionSpecificInfoAsync(environment)
        End Function
        
        ''' <summary>
        ''' The operation takes no parameters. VB allows the call without empty parentheses, so
        ''' MyBase.Channel.GetConnectionStringDbmgr is an invocation that returns the string.
        ''' </summary>
        Public Function GetConnectionStringDbmgr() As String Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetConnectionStringDbmgr
            Return MyBase.Channel.GetConnectionStringDbmgr
        End Function
        
        Public Function GetConnectionStringDbmgrAsync() As System.Threading.Tasks.Task(Of String) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetConnectionStringDbmgrAsync
            Return MyBase.Channel.GetConnectionStringDbmgrAsync
        End Function
        
        ''' <summary>
        ''' Another parameterless call written without parentheses, like GetConnectionStringDbmgr.
        ''' </summary>
        Public Function GetConnectionStringAsaCms() As String Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetConnectionStringAsaCms
            Return MyBase.Channel.GetConnectionStringAsaCms
        End Function
        
        Public Function GetConnectionStringAsaCmsAsync() As System.Threading.Tasks.Task(Of String) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetConnectionStringAsaCmsAsync
            Return MyBase.Channel.GetConnectionStringAsaCmsAsync
        End Function
        
        ''' <summary>
        ''' Parameterless; it returns the service's string-to-string dictionary as received.
        ''' </summary>
        Public Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetInsiderFeatures
            Return MyBase.Channel.GetInsiderFeatures
        End Function
        
        Public Function GetInsiderFeaturesAsync() As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, String)) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetInsiderFeaturesAsync
            Return MyBase.Channel.GetInsiderFeaturesAsync
        End Function
        
        ''' <summary>
        ''' profiles is sent as an Integer array together with softwareVersion. Results come back
        ''' keyed by Integer, and this code does not check which keys are present, so callers should
        ''' look each key up rather than assume it exists.
        ''' </summary>
        Public Function GetAppUpgradeInfo(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As System.Collections.Generic.Dictionary(Of Integer, WeldaVan.BraberexHostedManagementService.AppUpgradeInfo) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetAppUpgradeInfo
            Return MyBase.Channel.GetAppUpgradeInfo(profiles, softwareVersion)
        End Function
        
        Public Function GetAppUpgradeInfoAsync(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of Integer, WeldaVan.BraberexHostedManagementService.AppUpgradeInfo)) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetAppUpgradeInfoAsync
            Return MyBase.Channel.GetAppUpgradeInfoAsync(profiles, softwareVersion)
        End Function
        
        ''' <summary>
        ''' From is a VB keyword, hence the brackets on the sender-name parameter. All six strings
        ''' are forwarded unchanged, including authkey.
        ''' </summary>
        Public Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal [from] As String, ByVal fromAddress As String) Implements WeldaVan.BraberexHostedManagementService.IProfiles.SendEmail
            MyBase.Channel.SendEmail(authkey, subject, message, toAddress, [from], fromAddress)
        End Sub
        
        ''' <summary>
        ''' Returns a non-generic Task that completes when the channel call finishes; there is no
        ''' result value to read.
        ''' </summary>
        Public Function SendEmailAsync(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal [from] As String, ByVal fromAddress As String) As System.Threading.Tasks.Task Implements WeldaVan.BraberexHostedManagementService.IProfiles.SendEmailAsync
            Return MyBase.Channel.SendEmailAsync(authkey, subject, message, toAddress, [from], fromAddress)
        End Function
        
        ''' <summary>
        ''' The link string comes straight from the service; accessToken and documentId are
        ''' forwarded as given.
        ''' </summary>
        Public Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetDocumentLink
            Return MyBase.Channel.GetDocumentLink(accessToken, documentId)
        End Function
        
        Public Function GetDocumentLinkAsync(ByVal accessToken As String, ByVal documentId As String) As System.Threading.Tasks.Task(Of String) Implements WeldaVan.BraberexHostedManagementService.IProfiles.GetDocumentLinkAsync
            Return MyBase.Channel.GetDocumentLinkAsync(accessToken, documentId)
        End Function
    End Class
    
    ''' <summary>
    ''' AppUpgradeInfo groups three arrays for one upgrade result. Unlike the profile classes, it
    ''' has no ComVisible attribute, so it follows the assembly's default COM visibility.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AppUpgradeInfo", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class AppUpgradeInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Apps, OffPeakTimes and Plugins are independent arrays. Any of them can be Nothing when
        ''' the message leaves it out.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppsField() As WeldaVan.BraberexHostedManagementService.Extension
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OffPeakTimesField() As WeldaVan.BraberexHostedManagementService.OffPeakTime
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PluginsField() As WeldaVan.BraberexHostedManagementService.Plugin
        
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
        Public Property Apps() As WeldaVan.BraberexHostedManagementService.Extension()
            Get
                Return Me.AppsField
            End Get
            Set
                ' Reference comparison: replacing Apps with a new array of the same Extension
                ' objects still raises Apps.
                If (Object.ReferenceEquals(Me.AppsField, value) <> true) Then
                    Me.AppsField = value
                    Me.RaisePropertyChanged("Apps")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property OffPeakTimes() As WeldaVan.BraberexHostedManagementService.OffPeakTime()
            Get
                Return Me.OffPeakTimesField
            End Get
            Set
                ' Same rule for OffPeakTimes: only a different array reference counts as a change.
                If (Object.ReferenceEquals(Me.OffPeakTimesField, value) <> true) Then
                    Me.OffPeakTimesField = value
                    Me.RaisePropertyChanged("OffPeakTimes")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Plugins() As WeldaVan.BraberexHostedManagementService.Plugin()
            Get
                Return Me.PluginsField
            End Get
            Set
                ' Plugins and Apps are held separately even though Plugin is registered as a known
                ' type of Extension below.
                If (Object.ReferenceEquals(Me.PluginsField, value) <> true) Then
                    Me.PluginsField = value
                    Me.RaisePropertyChanged("Plugins")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' KnownType(Plugin) lets the data-contract serializer accept a Plugin where an Extension is
    ''' declared, such as inside Apps. Without it, a message carrying a Plugin in that position
    ''' would fail to deserialize.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Extension", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(WeldaVan.BraberexHostedManagementService.Plugin)),  _
     System.SerializableAttribute()>  _
    Public Class Extension
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Id is a String here, unlike Profile.Id, which is an Integer.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        ''' <summary>
        ''' Holds an AppVersion object reference that can be Nothing when the message omits it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RequiredVersionField As WeldaVan.BraberexHostedManagementService.AppVersion
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UrlField As String
        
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
        Public Property Id() As String
            Get
                Return Me.IdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IdField, value) <> true) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RequiredVersion() As WeldaVan.BraberexHostedManagementService.AppVersion
            Get
                Return Me.RequiredVersionField
            End Get
            Set
                ' Compared by reference: a new AppVersion with identical contents still counts as
                ' a change and raises RequiredVersion.
                If (Object.ReferenceEquals(Me.RequiredVersionField, value) <> true) Then
                    Me.RequiredVersionField = value
                    Me.RaisePropertyChanged("RequiredVersion")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Url() As String
            Get
                Return Me.UrlField
            End Get
            Set
                ' Url is stored as received; nothing here validates its format.
                If (Object.ReferenceEquals(Me.UrlField, value) <> true) Then
                    Me.UrlField = value
                    Me.RaisePropertyChanged("Url")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Same notification contract as the other data classes: handlers get the VB property name.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Safe to call with no subscribers, because RaiseEvent skips an empty handler list.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
