' Defines the data-contract types that describe app upgrade details, and a client that relays each
' operation of the IProfiles service contract over its channel. GetAppUpgradeInfo returns a
' dictionary of AppUpgradeInfo values, each carrying arrays of Ame, Extension, OffPeakTime and
' Plugin items. Ame and Plugin derive from Extension, which lists them as known types so the
' serializer can rebuild the derived instances from Extension-typed data. Every contract class
' keeps unrecognised incoming members in ExtensionData so they survive being sent back, and its
' setters raise PropertyChanged only when the stored value changes.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

Namespace ProfilesSR
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="AppUpgradeInfo", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManag"& _
        "ementService")>  _
    Partial Public Class AppUpgradeInfo
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds members the service sent that this contract does not declare; NonSerialized keeps
        ''' it out of formatter-based serialization, while the data-contract serializer fills and
        ''' writes it through ExtensionData.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept data that lacks this member,
        ''' leaving the array Nothing; callers must allow a null array here and in the three fields
        ''' below.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AmesField() As Ame
        
        ''' <summary>
        ''' Typed as the base contract, so elements may arrive as Ame or Plugin instances because of
        ''' the known-type list on Extension.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppsField() As Extension
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OffPeakTimesField() As OffPeakTime
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PluginsField() As Plugin
        
        ''' <summary>
        ''' Hidden from property grids by Browsable(false); it carries round-trip data only, so code
        ''' should pass it through rather than edit it.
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
        Public Property Ames() As Ame()
            Get
                Return Me.AmesField
            End Get
            Set
                ' Compares references, not contents: assigning a new array with the same elements
                ' still raises PropertyChanged, while changing an element inside the current array
                ' raises nothing.
                If (Object.ReferenceEquals(Me.AmesField, value) <> true) Then
                    Me.AmesField = value
                    Me.RaisePropertyChanged("Ames")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Apps() As Extension()
            Get
                Return Me.AppsField
            End Get
            Set
                ' Same reference rule as Ames: replacing the array notifies, but editing its items
                ' in place does not.
                If (Object.ReferenceEquals(Me.AppsField, value) <> true) Then
                    Me.AppsField = value
                    Me.RaisePropertyChanged("Apps")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property OffPeakTimes() As OffPeakTime()
            Get
                Return Me.OffPeakTimesField
            End Get
            Set
                ' The OffPeakTimes array follows the same rule, so a replaced array notifies even
                ' if its entries are unchanged.
                If (Object.ReferenceEquals(Me.OffPeakTimesField, value) <> true) Then
                    Me.OffPeakTimesField = value
                    Me.RaisePropertyChanged("OffPeakTimes")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Plugins() As Plugin()
            Get
                Return Me.PluginsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PluginsField, value) <> true) Then
                    Me.PluginsField = value
                    Me.RaisePropertyChanged("Plugins")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners receive only the property name; they must read the new value back from the
        ''' instance.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raises PropertyChanged for the given name; every setter in this class passes its own
        ''' property name as a string, so renaming a property also requires updating that string to
        ''' keep listeners in step.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' PropertyChangedEvent is the hidden delegate field behind the event; copying it to a
            ' local first means a handler removed by another thread between the test and the call
            ' cannot cause a null invocation.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Ame", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementServ"& _
        "ice")>  _
    Partial Public Class Ame
        Inherits Extension
        
        ''' <summary>
        ''' Ame adds two string members to those inherited from Extension, which supplies Id,
        ''' RequiredVersion, Url, ExtensionData and the PropertyChanged plumbing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ApplicationNameField As String
        
        ''' <summary>
        ''' Declared separately from Plugin's member of the same name because Extension has no such
        ''' field; the two are independent of each other.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationObjectField As String
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ApplicationName() As String
            Get
                Return Me.ApplicationNameField
            End Get
            Set
                ' Strings are compared by reference, so setting a different string instance with
                ' identical text, such as a freshly read copy of the current name, still raises
                ' the event.
                If (Object.ReferenceEquals(Me.ApplicationNameField, value) <> true) Then
                    Me.ApplicationNameField = value
                    Me.RaisePropertyChanged("ApplicationName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InitialisationObject() As String
            Get
                Return Me.InitialisationObjectField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InitialisationObjectField, value) <> true) Then
                    Me.InitialisationObjectField = value
                    Me.RaisePropertyChanged("InitialisationObject")
                End If
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(Plugin)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(Ame))>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Extension", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagemen"& _
        "tService")>  _
    Partial Public Class Extension
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Unknown incoming members for Extension and its subclasses land here, since Ame and
        ''' Plugin declare no extension field of their own.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Id, RequiredVersion and Url are inherited by Ame and Plugin. The KnownType list above
        ''' the class is what lets the serializer produce those subclasses from Extension-typed
        ''' data, so any new subclass needs an entry there too.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        ''' <summary>
        ''' A nested contract object that may be Nothing when the service omits it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RequiredVersionField As AppVersion
        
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
        Public Property RequiredVersion() As AppVersion
            Get
                Return Me.RequiredVersionField
            End Get
            Set
                ' Uses reference comparison, so a new AppVersion with the same Major and Minor,
                ' say 7 and 0, still counts as a change and raises the event.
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
                If (Object.ReferenceEquals(Me.UrlField, value) <> true) Then
                    Me.UrlField = value
                    Me.RaisePropertyChanged("Url")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Subclasses declare no event of their own; their setters call the inherited
        ''' RaisePropertyChanged, so listeners attach here for every member of an Ame or Plugin.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="OffPeakTime", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagem"& _
        "entService")>  _
    Partial Public Class OffPeakTime
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' These fields are value types, so when absent from incoming data they keep their
        ''' defaults: the enum's zero member, 0, and a zero TimeSpan.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DayOfWeekField As DayOfWeek
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DurationField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StartTimeField As System.TimeSpan
        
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
        Public Property DayOfWeek() As DayOfWeek
            Get
                Return Me.DayOfWeekField
            End Get
            Set
                ' Value types are compared with Equals, so reassigning the current day raises
                ' nothing and only a different value notifies.
                If (Me.DayOfWeekField.Equals(value) <> true) Then
                    Me.DayOfWeekField = value
                    Me.RaisePropertyChanged("DayOfWeek")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Duration() As Integer
            Get
                Return Me.DurationField
            End Get
            Set
                ' For example, with Duration at 30, setting 30 again raises nothing, while setting
                ' 45 stores it and raises PropertyChanged with the name Duration.
                If (Me.DurationField.Equals(value) <> true) Then
                    Me.DurationField = value
                    Me.RaisePropertyChanged("Duration")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StartTime() As System.TimeSpan
            Get
                Return Me.StartTimeField
            End Get
            Set
                ' TimeSpan equality compares ticks, so one hour and sixty minutes count as the
                ' same start time and do not notify.
                If (Me.StartTimeField.Equals(value) <> true) Then
                    Me.StartTimeField = value
                    Me.RaisePropertyChanged("StartTime")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="Plugin", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagemen"& _
        "tService")>  _
    Partial Public Class Plugin
        Inherits Extension
        
        ''' <summary>
        ''' Plugin adds install-related members to the inherited Extension ones; its
        ''' InitialisationObject is a separate member from Ame's, matched by name within each
        ''' contract.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationObjectField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationTypeField As PluginInitialisationType
        
        ''' <summary>
        ''' Stored as a single string; nothing here splits or checks it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InstallerArgsField As String
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InitialisationObject() As String
            Get
                Return Me.InitialisationObjectField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InitialisationObjectField, value) <> true) Then
                    Me.InitialisationObjectField = value
                    Me.RaisePropertyChanged("InitialisationObject")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InitialisationType() As PluginInitialisationType
            Get
                Return Me.InitialisationTypeField
            End Get
            Set
                ' The enum is compared by value, so assigning the current member raises no event.
                If (Me.InitialisationTypeField.Equals(value) <> true) Then
                    Me.InitialisationTypeField = value
                    Me.RaisePropertyChanged("InitialisationType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InstallerArgs() As String
            Get
                Return Me.InstallerArgsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InstallerArgsField, value) <> true) Then
                    Me.InstallerArgsField = value
                    Me.RaisePropertyChanged("InstallerArgs")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The contract name qualifies the enum by its enclosing class. The namespace string,
        ''' joined across two lines with &amp;, must stay identical to the other contracts'
        ''' namespace for the service to match it.
        ''' </summary>
        <System.Runtime.Serialization.DataContractAttribute(Name:="Plugin.PluginInitialisationType", [Namespace]:="http://schemas.datacontract.org/200"& _
            "4/07/BraberexManagementService"),  _
         System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Enum PluginInitialisationType As Integer
            
            ''' <summary>
            ''' EnumMember makes each value travel by member name rather than by number; an integer
            ''' other than 0 or 1 cast into this type has no member and cannot be serialized.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            COM = 0
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            NET = 1
        End Enum
    End Class
    
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="AppVersion", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManageme"& _
        "ntService")>  _
    Partial Public Class AppVersion
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Defaults to 0 when the service leaves it out, so a missing version reads as Major 0 and
        ''' Minor 0 rather than Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MajorField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MinorField As Integer
        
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
        Public Property Major() As Integer
            Get
                Return Me.MajorField
            End Get
            Set
                ' Integer comparison: setting Major from 2 to 2 raises nothing, while setting it
                ' from 2 to 3 notifies.
                If (Me.MajorField.Equals(value) <> true) Then
                    Me.MajorField = value
                    Me.RaisePropertyChanged("Major")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Minor() As Integer
            Get
                Return Me.MinorField
            End Get
            Set
                If (Me.MinorField.Equals(value) <> true) Then
                    Me.MinorField = value
                    Me.RaisePropertyChanged("Minor")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class ProfilesClient
        Inherits System.ServiceModel.ClientBase(Of IProfiles)
        Implements IProfiles
        
        ''' <summary>
        ''' The parameterless form reads the client endpoint for IProfiles from application
        ''' configuration; it fails if configuration does not resolve to exactly one matching
        ''' endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a named endpoint element from configuration, which is needed when several
        ''' endpoints for this contract exist.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named configuration's binding but replaces its address with the given string,
        ''' which must form a valid endpoint URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code with no configuration lookup; the caller supplies
        ''' both the binding and the address.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Every operation below passes its arguments unchanged to the service channel and returns
        ''' the channel's result. Channel opens the client on first use, each call blocks until the
        ''' reply arrives, and service faults or communication errors reach the caller as exceptions
        ''' with no retry here.
        ''' </summary>
        Public Function GetProfileConfig(ByVal contno As Integer, ByVal supportElevate As System.Nullable(Of Integer), ByVal supportFeatures As Boolean) As ProfileConfiguration Implements IProfiles.GetProfileConfig
            Return MyBase.Channel.GetProfileConfig(contno, supportElevate, supportFeatures)
        End Function
        
        ''' <summary>
        ''' Takes the same nullable elevation argument as GetProfileConfig; passing Nothing sends
        ''' the parameter as absent rather than as 0.
        ''' </summary>
        Public Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As ProfileConfiguration Implements IProfiles.GetProfileConfiguration
            Return MyBase.Channel.GetProfileConfiguration(cwskey, contno, machinename, supportElevate)
        End Function
        
        ''' <summary>
        ''' The result is a plain string from the service; nothing here checks it before returning.
        ''' </summary>
        Public Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String Implements IProfiles.GetConnectionString
            Return MyBase.Channel.GetConnectionString(profile, publisher, primary, hostednetwork, connectiontype)
        End Function
        
        Public Function GetServiceUserInfo(ByVal username As String) As ServiceUserConfiguration Implements IProfiles.GetServiceUserInfo
            Return MyBase.Channel.GetServiceUserInfo(username)
        End Function
        
        ''' <summary>
        ''' The three parameterless connection-string calls differ only in which service operation
        ''' they invoke.
        ''' </summary>
        Public Function GetConnectionStringDbmgr() As String Implements IProfiles.GetConnectionStringDbmgr
            Return MyBase.Channel.GetConnectionStringDbmgr
        End Function
        
        Public Function GetConnectionStringAsaCms() As String Implements IProfiles.GetConnectionStringAsaCms
            Return MyBase.Channel.GetConnectionStringAsaCms
        End Function
        
        Public Function GetConnectionStringInsight() As String Implements IProfiles.GetConnectionStringInsight
            Return MyBase.Channel.GetConnectionStringInsight
        End Function
        
        ''' <summary>
        ''' Each call returns a dictionary freshly built from the reply; this client caches nothing.
        ''' </summary>
        Public Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String) Implements IProfiles.GetInsiderFeatures
            Return MyBase.Channel.GetInsiderFeatures
        End Function
        
        ''' <summary>
        ''' Returns AppUpgradeInfo values keyed by integer, as the service sends them; any value's
        ''' arrays may be Nothing, so check them before iterating.
        ''' </summary>
        Public Function GetAppUpgradeInfo(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As System.Collections.Generic.Dictionary(Of Integer, AppUpgradeInfo) Implements IProfiles.GetAppUpgradeInfo
            Return MyBase.Channel.GetAppUpgradeInfo(profiles, softwareVersion)
        End Function
        
        ''' <summary>
        ''' Sends the integer array and both strings unchanged; a Nothing array travels as absent.
        ''' </summary>
        Public Function GetExtensionUrl(ByVal profiles() As Integer, ByVal extensionId As String, ByVal packageVersion As String) As String Implements IProfiles.GetExtensionUrl
            Return MyBase.Channel.GetExtensionUrl(profiles, extensionId, packageVersion)
        End Function
        
        ''' <summary>
        ''' The first parameter is passed through as given, and the reply is a string-to-string
        ''' dictionary from the service.
        ''' </summary>
        Public Function GetAccountsImportLogin(ByVal reserved As Integer, ByVal accessToken As String, ByVal publisher As String) As System.Collections.Generic.Dictionary(Of String, String) Implements IProfiles.GetAccountsImportLogin
            Return MyBase.Channel.GetAccountsImportLogin(reserved, accessToken, publisher)
        End Function
        
        ''' <summary>
        ''' Returns no value, so a caller learns of a failure only through an exception raised by
        ''' the channel.
        ''' </summary>
        Public Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String) Implements IProfiles.SendEmail
            MyBase.Channel.SendEmail(authkey, subject, message, toAddress, from, fromAddress)
        End Sub
        
        Public Sub StoreSecureData(ByVal backupKey As String) Implements IProfiles.StoreSecureData
            MyBase.Channel.StoreSecureData(backupKey)
        End Sub
        
        ''' <summary>
        ''' Any filtering by the search term is left to the service; this method only relays the
        ''' term.
        ''' </summary>
        Public Function ListProfiles(ByVal securityKey As String, ByVal searchTerm As String) As System.Collections.Generic.Dictionary(Of Integer, String) Implements IProfiles.ListProfiles
            Return MyBase.Channel.ListProfiles(securityKey, searchTerm)
        End Function
        
        Public Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String Implements IProfiles.GetDocumentLink
            Return MyBase.Channel.GetDocumentLink(accessToken, documentId)
        End Function
        
        ''' <summary>
        ''' As with the other calls that return nothing, only an exception from the channel signals
        ''' failure.
        ''' </summary>
        Public Sub SendMessages(ByVal accessToken As String) Implements IProfiles.SendMessages
            MyBase.Channel.SendMessages(accessToken)
        End Sub
    End Class
End Namespace
