' Defines the message types and the client proxy this program uses to call a remote profiles
' service over WCF. The data contract classes describe what travels in requests and replies, and
' ProfilesClient forwards each call to a channel kept by ClientBase. Database nests an array of
' ConnectionString, and AppUpgradeInfo nests arrays of OffPeakTime and Plugin, so the data
' contract serializer builds replies as small object graphs. Every class keeps message content it
' cannot map in ExtensionData, and it raises PropertyChanged when a setter stores a different
' value. No class checks its values: whatever the service sends is stored as is, and absent
' members keep their type's default.
Namespace BraberexWeb
    
    ''' <summary>
    ''' The serializer matches incoming XML against the contract name and namespace in this
    ''' attribute, not against the class name, so these must keep matching the service's contract
    ''' even if the class is renamed. Serializable also allows the classic formatters to handle the
    ''' class, and DebuggerStepThrough makes the debugger step over its members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Database", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class Database
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds elements the data contract serializer found in a message but could not map to a
        ''' member, so they survive a read-then-send round trip. NonSerialized keeps this field out
        ''' of binary serialization under SerializableAttribute.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization accept a stream that lacks this field and
        ''' leave it Nothing instead of failing. Every backing field in this file uses the same
        ''' pattern.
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
        ''' Browsable(false) hides this property from property grids. The serializer normally reads
        ''' and writes it, not application code.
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
        ''' Replacing the array raises PropertyChanged. Changing an element in place, or a
        ''' ConnectionString's own properties, does not, because only the array reference is watched
        ''' and child events are not passed on to this object.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Connection() As ConnectionString()
            Get
                Return Me.ConnectionField
            End Get
            Set
                ' ReferenceEquals compares identity. Assigning a different array with the same
                ' contents still counts as a change and notifies, while assigning the same
                ' instance again is silent.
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
                ' Strings are also compared by reference. A new String with the same text, such as
                ' one read back from an input box, still raises PropertyChanged. Nothing assigned
                ' over Nothing does not.
                If (Object.ReferenceEquals(Me.PublisherField, value) <> true) Then
                    Me.PublisherField = value
                    ' This literal must match the property name exactly. If the property is
                    ' renamed without updating it, bound listeners wait for a name that never
                    ' arrives.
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
        ''' Each object has its own subscriber list for this event, so subscribing to a Database
        ''' does not deliver changes made inside its ConnectionString elements.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Handlers run synchronously on the thread that called the setter and finish before the
        ''' setter returns. With no subscribers, RaiseEvent does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The contract name of this class is ConnectionString, and the member that carries the string
    ''' value maps to an element with that same name through DataMember Name, while the property
    ''' itself is named differently.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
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
        ''' On the wire this member is the element ConnectionString, but PropertyChanged reports
        ''' ConnectionStringMember. Listeners must use the property name, not the element name.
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
    ''' Returned by GetServiceUserInfo. It mixes reference-typed strings with one Integer, and the
    ''' two kinds use different change checks in their setters.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ServiceUserConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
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
        ''' As an Integer this field cannot be Nothing. When the message omits ProfileId it stays 0,
        ''' which callers cannot tell apart from a real 0.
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
                ' Value types are compared with Equals, so setting the same number again raises
                ' nothing. For example, 5 set to 5 stays silent, while 5 set to 6 raises
                ' ProfileId.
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
    ''' GetAppUpgradeInfo returns these as dictionary values. Each one groups a set of time windows
    ''' with a plugin list, so one reply entry carries both.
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
        ''' Either array is Nothing if its element is absent from the reply, and a zero-length array
        ''' if the element is present but empty, so readers should check for Nothing before
        ''' iterating.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OffPeakTimesField() As OffPeakTime
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PluginsField() As Plugin
        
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
        Public Property OffPeakTimes() As OffPeakTime()
            Get
                Return Me.OffPeakTimesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.OffPeakTimesField, value) <> true) Then
                    Me.OffPeakTimesField = value
                    Me.RaisePropertyChanged("OffPeakTimes")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' As with OffPeakTimes, only replacing the array notifies. Each Plugin raises its own
        ''' PropertyChanged, and this object does not relay it.
        ''' </summary>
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Each instance is one window on one weekday, given as StartTime and EndTime offsets. Nothing
    ''' here checks that StartTime comes before EndTime or that windows do not overlap.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="OffPeakTime", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class OffPeakTime
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Defaults to DayOfWeek.Sunday, the enum's zero value, when not supplied. A missing day
        ''' therefore reads as Sunday, not as unknown.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DayOfWeekField As System.DayOfWeek
        
        ''' <summary>
        ''' TimeSpan fields default to TimeSpan.Zero, so a window with both times missing reads as
        ''' 00:00 to 00:00.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EndTimeField As System.TimeSpan
        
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
        Public Property DayOfWeek() As System.DayOfWeek
            Get
                Return Me.DayOfWeekField
            End Get
            Set
                If (Me.DayOfWeekField.Equals(value) <> true) Then
                    Me.DayOfWeekField = value
                    Me.RaisePropertyChanged("DayOfWeek")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EndTime() As System.TimeSpan
            Get
                Return Me.EndTimeField
            End Get
            Set
                ' TimeSpan.Equals compares ticks. If the value is 1:30 and it is set again as
                ' TimeSpan.FromMinutes(90), the two are equal and no event is raised.
                If (Me.EndTimeField.Equals(value) <> true) Then
                    Me.EndTimeField = value
                    Me.RaisePropertyChanged("EndTime")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StartTime() As System.TimeSpan
            Get
                Return Me.StartTimeField
            End Get
            Set
                If (Me.StartTimeField.Equals(value) <> true) Then
                    Me.StartTimeField = value
                    Me.RaisePropertyChanged("StartTime")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes one plugin entry inside AppUpgradeInfo. Its nested enum travels under the contract
    ''' name Plugin.InitialisationType, set by the enum's own attribute, not by where the enum is
    ''' declared.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Plugin", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class Plugin
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationObjectField As String
        
        ''' <summary>
        ''' Defaults to COM, the zero member, when the reply omits it. The property name
        ''' InitilisationType is also the element name on the wire, so it must keep this exact
        ''' spelling to match the contract.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitilisationTypeField As InitialisationType
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InstallerArgsField As String
        
        ''' <summary>
        ''' PluginId and RequiredVersion are plain strings here. This class does not compare or
        ''' parse versions.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PluginIdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RequiredVersionField As String
        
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
        Public Property InitilisationType() As InitialisationType
            Get
                Return Me.InitilisationTypeField
            End Get
            Set
                ' Enum values are compared with Equals like other value types. Switching NET back
                ' to COM raises InitilisationType, and setting NET again does not.
                If (Me.InitilisationTypeField.Equals(value) <> true) Then
                    Me.InitilisationTypeField = value
                    Me.RaisePropertyChanged("InitilisationType")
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
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PluginId() As String
            Get
                Return Me.PluginIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PluginIdField, value) <> true) Then
                    Me.PluginIdField = value
                    Me.RaisePropertyChanged("PluginId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RequiredVersion() As String
            Get
                Return Me.RequiredVersionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RequiredVersionField, value) <> true) Then
                    Me.RequiredVersionField = value
                    Me.RaisePropertyChanged("RequiredVersion")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
        
        ''' <summary>
        ''' EnumMember makes each value travel as its name, COM or NET, rather than its number. A
        ''' reply carrying a name not listed here cannot be deserialized, so this list must follow
        ''' the service.
        ''' </summary>
        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
         System.Runtime.Serialization.DataContractAttribute(Name:="Plugin.InitialisationType", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
        Public Enum InitialisationType
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            COM = 0
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            NET = 1
        End Enum
    End Class
End Namespace

Namespace BraberexWeb
    
    ''' <summary>
    ''' Proxy for the IProfiles contract. Each method passes its arguments unchanged to Channel and
    ''' returns the service's reply, so serialization errors, transport errors and service faults
    ''' all surface as exceptions from these calls. ClientBase owns the channel's lifetime: callers
    ''' should Close the client after use, or Abort it once it has faulted.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ProfilesClient
        Inherits System.ServiceModel.ClientBase(Of AutomationMonitor.BraberexWeb.IProfiles)
        Implements AutomationMonitor.BraberexWeb.IProfiles
        
        ''' <summary>
        ''' Takes the endpoint for IProfiles from the application configuration. If several such
        ''' endpoints are configured, one of the name-based overloads must be used instead.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The given address replaces the configured one, while the binding and behaviours still
        ''' come from the named endpoint.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client without reading configuration, so the binding, security and address
        ''' all come from the caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Nothing can be passed for supportElevate, as its Nullable type allows, and is forwarded
        ''' as is. The ProfileConfiguration returned is whatever the service builds from the four
        ''' arguments.
        ''' </summary>
        Public Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As AutomationMonitor.BraberexWeb.ProfileConfiguration Implements AutomationMonitor.BraberexWeb.IProfiles.GetProfileConfiguration
            Return MyBase.Channel.GetProfileConfiguration(cwskey, contno, machinename, supportElevate)
        End Function
        
        ''' <summary>
        ''' The returned string comes entirely from the service. This client neither caches nor
        ''' parses it, so every call is a full round trip.
        ''' </summary>
        Public Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String Implements AutomationMonitor.BraberexWeb.IProfiles.GetConnectionString
            Return MyBase.Channel.GetConnectionString(profile, publisher, primary, hostednetwork, connectiontype)
        End Function
        
        Public Function GetServiceUserInfo(ByVal username As String) As AutomationMonitor.BraberexWeb.ServiceUserConfiguration Implements AutomationMonitor.BraberexWeb.IProfiles.GetServiceUserInfo
            Return MyBase.Channel.GetServiceUserInfo(username)
        End Function
        
        ''' <summary>
        ''' A new dictionary is built from each reply. A key the service did not include simply
        ''' won't be present, so lookups on the result are safer with TryGetValue.
        ''' </summary>
        Public Function GetVersionSpecificInfo(ByVal environment As String) As System.Collections.Generic.Dictionary(Of String, String) Implements AutomationMonitor.BraberexWeb.IProfiles.GetVersionSpecificInfo
            Return MyBase.Channel.GetVersionSpecificInfo(environment)
        End Function
        
        ''' <summary>
        ''' Parameterless calls still send a request each time, because nothing in this class caches
        ''' results between calls.
        ''' </summary>
        Public Function GetConnectionStringDbmgr() As String Implements AutomationMonitor.BraberexWeb.IProfiles.GetConnectionStringDbmgr
            Return MyBase.Channel.GetConnectionStringDbmgr
        End Function
        
        Public Function GetConnectionStringAsaCms() As String Implements AutomationMonitor.BraberexWeb.IProfiles.GetConnectionStringAsaCms
            Return MyBase.Channel.GetConnectionStringAsaCms
        End Function
        
        ''' <summary>
        ''' Like GetVersionSpecificInfo, this returns a fresh String-to-String dictionary per call.
        ''' The client attaches no meaning to its keys.
        ''' </summary>
        Public Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String) Implements AutomationMonitor.BraberexWeb.IProfiles.GetInsiderFeatures
            Return MyBase.Channel.GetInsiderFeatures
        End Function
        
        ''' <summary>
        ''' The whole profiles array goes in one message. The reply is a dictionary keyed by Integer
        ''' with one AppUpgradeInfo per key, and that object's nested arrays may be Nothing, as
        ''' noted on that class.
        ''' </summary>
        Public Function GetAppUpgradeInfo(ByVal profiles() As Integer) As System.Collections.Generic.Dictionary(Of Integer, AutomationMonitor.BraberexWeb.AppUpgradeInfo) Implements AutomationMonitor.BraberexWeb.IProfiles.GetAppUpgradeInfo
            Return MyBase.Channel.GetAppUpgradeInfo(profiles)
        End Function
        
        ''' <summary>
        ''' As a Sub, this tells the caller about failure only by throwing. All six strings,
        ''' including authkey, are sent unchanged over whatever binding the client was built with.
        ''' </summary>
        Public Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String) Implements AutomationMonitor.BraberexWeb.IProfiles.SendEmail
            MyBase.Channel.SendEmail(authkey, subject, message, toAddress, from, fromAddress)
        End Sub
    End Class
End Namespace
