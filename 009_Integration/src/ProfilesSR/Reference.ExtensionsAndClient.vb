' Defines the data contracts exchanged with the profiles service and a client proxy that calls it.
' Extension, OffPeakTime and AppVersion are serializable shapes whose setters raise
' PropertyChanged only when the stored value changes. Plugin extends Extension with initialisation
' details, and Extension holds an AppVersion as its required version. ProfilesClient wraps a WCF
' channel for IProfiles, and each of its methods hands its arguments straight to that channel and
' returns the reply unchanged. Members that these contracts do not declare are kept in
' ExtensionData, so they survive a read-modify-write round trip instead of being dropped.
Namespace ProfilesSR
    
    ''' <summary>
    ''' The KnownType entries let the data contract serializer accept a Plugin or an Ame wherever an
    ''' Extension is declared; without them, a derived payload would fail to deserialize. The
    ''' contract name and namespace must match the service's exactly, or no members bind and every
    ''' property arrives empty.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Extension", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(Plugin)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(Ame))>  _
    Public Class Extension
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the extension data out of Serializable (binary) serialization, so it
        ''' is carried only by the data contract serializer through IExtensibleDataObject.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization of a stream that lacks this field succeed,
        ''' leaving the field Nothing instead of throwing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        ''' <summary>
        ''' Holds a reference to the assigned AppVersion, not a copy, so later changes to that
        ''' object raise its own PropertyChanged and not this class's.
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
                ' Strings are compared by reference, so a different String instance with the same
                ' text still counts as a change and raises the event again. Assigning Nothing over
                ' Nothing raises nothing.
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
                ' Reference comparison again: a new AppVersion with the same Major and Minor, for
                ' example 2.1 replacing another 2.1, still raises RequiredVersion.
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
        ''' RaiseEvent with no handlers attached does nothing, so setters work whether or not
        ''' anything is listening.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so that Plugin's setters notify through this same event. The name passed must
        ''' match the property name exactly, or bound listeners ignore the change.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes one weekly slot as a day of the week, a start time of day and an Integer duration,
    ''' with the same change-notification pattern as Extension.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="OffPeakTime", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
    Public Class OffPeakTime
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DayOfWeekField As DayOfWeek
        
        ''' <summary>
        ''' Duration is a plain Integer with no range check here, so zero or negative values are
        ''' stored exactly as given.
        ''' </summary>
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
                ' Value types are compared with Equals, so assigning Monday over Monday raises no
                ' event, while Monday to Tuesday does.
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
                ' Integer equality, so setting 30 over 30 is a no-op, and setting 30 over 0 raises
                ' Duration.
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
                ' TimeSpan equality compares ticks, so TimeSpan.FromHours(9) replacing New
                ' TimeSpan(9, 0, 0) is equal and raises nothing.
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
    ''' Inherits Id, RequiredVersion, Url and ExtensionData from Extension. A Plugin can travel in a
    ''' field typed as Extension only because of the KnownType entry on the base class.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Plugin", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
    Public Class Plugin
        Inherits Extension
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationObjectField As String
        
        ''' <summary>
        ''' Until it is set or deserialized, this field holds 0, which is COM.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationTypeField As PluginInitialisationType
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InstallerArgsField As String
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InitialisationObject() As String
            Get
                Return Me.InitialisationObjectField
            End Get
            Set
                ' Same reference comparison as the base class's string properties: a new instance
                ' with equal text still notifies.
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
                ' Enum values are compared by Equals, so switching COM to NET raises
                ' InitialisationType, but reassigning NET does not.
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
        ''' The contract name is prefixed with "Plugin." so this nested enum maps to the service's
        ''' nested type name and not to a top-level one.
        ''' </summary>
        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
         System.Runtime.Serialization.DataContractAttribute(Name:="Plugin.PluginInitialisationType", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
        Public Enum PluginInitialisationType
            
            ''' <summary>
            ''' With EnumMember, values travel by member name (COM, NET) rather than by number. A
            ''' name from the service that is not listed here makes deserialization fail.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            COM = 0
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            NET = 1
        End Enum
    End Class
    
    ''' <summary>
    ''' A two-part version made of Major and Minor. No ordering or comparison logic lives here, so
    ''' any version checks must compare the two fields themselves.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AppVersion", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
    Public Class AppVersion
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Both parts default to 0 when they are absent from the message, so a missing version
        ''' reads as 0.0, not Nothing.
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
                ' Integer equality, so setting Major to 3 when it is already 3 raises nothing.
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
                ' Same pattern for Minor: only an actual value change reaches listeners.
                If (Me.MinorField.Equals(value) <> true) Then
                    Me.MinorField = value
                    Me.RaisePropertyChanged("Minor")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' ClientBase creates and owns the channel to IProfiles. After a communication failure the
    ''' channel is faulted and later calls throw, so a new ProfilesClient is needed; closing or
    ''' aborting the client releases the channel.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ProfilesClient
        Inherits System.ServiceModel.ClientBase(Of Integration.ProfilesSR.IProfiles)
        Implements Integration.ProfilesSR.IProfiles
        
        ''' <summary>
        ''' Uses the single endpoint configured for IProfiles in the application configuration. This
        ''' throws if there is no such endpoint, or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the named endpoint element from configuration, which is needed when several
        ''' endpoints share this contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the binding of the named endpoint but sends calls to remoteAddress instead of the
        ''' configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely from code, with no configuration lookup.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Accessing Channel opens it on first use. Each call blocks until the reply arrives;
        ''' service faults surface as FaultException, and transport problems surface as
        ''' CommunicationException or TimeoutException.
        ''' </summary>
        Public Function GetProfileStunnelData(ByVal accessToken As String) As Integration.ProfilesSR.ProfileStunnelData Implements Integration.ProfilesSR.IProfiles.GetProfileStunnelData
            Return MyBase.Channel.GetProfileStunnelData(accessToken)
        End Function
        
        ''' <summary>
        ''' supportElevate is nullable, so Nothing is sent to the service as an absent value,
        ''' distinct from 0.
        ''' </summary>
        Public Function GetProfileConfig(ByVal contno As Integer, ByVal supportElevate As System.Nullable(Of Integer), ByVal supportFeatures As Boolean) As Integration.ProfilesSR.ProfileConfiguration Implements Integration.ProfilesSR.IProfiles.GetProfileConfig
            Return MyBase.Channel.GetProfileConfig(contno, supportElevate, supportFeatures)
        End Function
        
        Public Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As Integration.ProfilesSR.ProfileConfiguration Implements Integration.ProfilesSR.IProfiles.GetProfileConfiguration
            Return MyBase.Channel.GetProfileConfiguration(cwskey, contno, machinename, supportElevate)
        End Function
        
        ''' <summary>
        ''' The five arguments are forwarded in this order with no validation. Three are Strings, so
        ''' swapping profile and publisher compiles silently.
        ''' </summary>
        Public Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String Implements Integration.ProfilesSR.IProfiles.GetConnectionString
            Return MyBase.Channel.GetConnectionString(profile, publisher, primary, hostednetwork, connectiontype)
        End Function
        
        Public Function GetServiceUserInfo(ByVal username As String) As Integration.ProfilesSR.ServiceUserConfiguration Implements Integration.ProfilesSR.IProfiles.GetServiceUserInfo
            Return MyBase.Channel.GetServiceUserInfo(username)
        End Function
        
        Public Function GetConnectionStringDbmgr() As String Implements Integration.ProfilesSR.IProfiles.GetConnectionStringDbmgr
            Return MyBase.Channel.GetConnectionStringDbmgr
        End Function
        
        Public Function GetConnectionStringAsaCms() As String Implements Integration.ProfilesSR.IProfiles.GetConnectionStringAsaCms
            Return MyBase.Channel.GetConnectionStringAsaCms
        End Function
        
        Public Function GetConnectionStringInsight() As String Implements Integration.ProfilesSR.IProfiles.GetConnectionStringInsight
            Return MyBase.Channel.GetConnectionStringInsight
        End Function
        
        ''' <summary>
        ''' Returns the dictionary produced from the reply with no copying or filtering here.
        ''' </summary>
        Public Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String) Implements Integration.ProfilesSR.IProfiles.GetInsiderFeatures
            Return MyBase.Channel.GetInsiderFeatures
        End Function
        
        ''' <summary>
        ''' The profiles array is sent as given, and the reply is keyed by Integer.
        ''' </summary>
        Public Function GetAppUpgradeInfo(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As System.Collections.Generic.Dictionary(Of Integer, AppUpgradeInfo) Implements Integration.ProfilesSR.IProfiles.GetAppUpgradeInfo
            Return MyBase.Channel.GetAppUpgradeInfo(profiles, softwareVersion)
        End Function
        
        Public Function GetExtensionUrl(ByVal profiles() As Integer, ByVal extensionId As String, ByVal packageVersion As String) As String Implements Integration.ProfilesSR.IProfiles.GetExtensionUrl
            Return MyBase.Channel.GetExtensionUrl(profiles, extensionId, packageVersion)
        End Function
        
        ''' <summary>
        ''' reserved is forwarded unchanged like every other argument, and no value is substituted
        ''' for it here.
        ''' </summary>
        Public Function GetAccountsImportLogin(ByVal reserved As Integer, ByVal accessToken As String, ByVal publisher As String) As System.Collections.Generic.Dictionary(Of String, String) Implements Integration.ProfilesSR.IProfiles.GetAccountsImportLogin
            Return MyBase.Channel.GetAccountsImportLogin(reserved, accessToken, publisher)
        End Function
        
        ''' <summary>
        ''' All six parameters are Strings and are passed positionally, so the order of toAddress,
        ''' from and fromAddress must match the contract, or mail fields are silently mixed up.
        ''' </summary>
        Public Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String) Implements Integration.ProfilesSR.IProfiles.SendEmail
            MyBase.Channel.SendEmail(authkey, subject, message, toAddress, from, fromAddress)
        End Sub
        
        Public Sub StoreSecureData(ByVal backupKey As String) Implements Integration.ProfilesSR.IProfiles.StoreSecureData
            MyBase.Channel.StoreSecureData(backupKey)
        End Sub
        
        ''' <summary>
        ''' The reply is a dictionary keyed by Integer with String values, passed back exactly as
        ''' received.
        ''' </summary>
        Public Function ListProfiles(ByVal securityKey As String, ByVal searchTerm As String) As System.Collections.Generic.Dictionary(Of Integer, String) Implements Integration.ProfilesSR.IProfiles.ListProfiles
            Return MyBase.Channel.ListProfiles(securityKey, searchTerm)
        End Function
        
        Public Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String Implements Integration.ProfilesSR.IProfiles.GetDocumentLink
            Return MyBase.Channel.GetDocumentLink(accessToken, documentId)
        End Function
        
        ''' <summary>
        ''' Like the other Subs, this returns no result. Failures reported by the channel reach the
        ''' caller as exceptions.
        ''' </summary>
        Public Sub SendMessages(ByVal accessToken As String) Implements Integration.ProfilesSR.IProfiles.SendMessages
            MyBase.Channel.SendMessages(accessToken)
        End Sub
    End Class
End Namespace
