' Defines the data contracts that carry profile and upgrade information across a service boundary.
' A ProfileConfiguration holds an array of Profile, each Profile an array of Database, and each
' Database an array of ConnectionString, while ServiceUserConfiguration and AppUpgradeInfo are
' separate top-level contracts. Every class keeps its state in private backing fields and exposes
' each data member through a property whose setter stores a new value only when it differs, then
' raises PropertyChanged with the property's name. The contract names and XML namespace in each
' DataContract attribute, together with the member names, fix the wire format, so renaming a class
' or data property changes what the serializer reads and writes. No constructors or validation
' exist, so a member absent from an incoming message keeps its field default: Nothing for strings
' and arrays, 0 for integers and False for booleans.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

Namespace ProfilesSR
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these trivial accessors. The DataContract
    ''' Name and Namespace must match the contract on the other side exactly, or the serializer will
    ''' not map incoming elements to this type. SerializableAttribute also lets the formatter-based
    ''' runtime serializers write the private fields directly, which is why the fields below carry
    ''' NonSerialized and OptionalField markers.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ProfileConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class ProfileConfiguration
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Marked NonSerialized so formatter-based serialization skips it. DataContractSerializer
        ''' instead fills it through the ExtensionData property with any elements it could not map
        ''' to a DataMember, and writes them back when this object is serialized again, so data from
        ''' a newer contract survives a read-modify-write round trip.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream that lacks this
        ''' field, leaving it at its default. The same attribute on every data field below serves
        ''' the same purpose.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompNoField As String
        
        ''' <summary>
        ''' Integer defaults to 0, so a ContNo of 0 cannot be told apart from a message that omitted
        ''' the member.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ContNoField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProfilesField() As Profile
        
        ''' <summary>
        ''' Browsable(False) hides this from designers and property grids. Unlike the data
        ''' properties, the setter raises no PropertyChanged, so replacing the extension data is
        ''' invisible to listeners.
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
        ''' No Order is given on any DataMember, so DataContractSerializer writes members
        ''' alphabetically by name: CompNo, ContNo, Name, Profiles, which here matches the field
        ''' order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CompNo() As String
            Get
                Return Me.CompNoField
            End Get
            Set
                ' Strings are compared by reference, not by text. Setting CompNo to a second
                ' string instance holding the same characters still stores it and raises
                ' PropertyChanged, while assigning the very same instance, or Nothing when the
                ' field is already Nothing, does neither.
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
                ' Value types go through Equals instead, so setting ContNo to 5 twice raises
                ' PropertyChanged once, on the first assignment only.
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
                ' Only replacing the whole array is detected. The getter hands out the field
                ' itself, so writing Profiles(0) = something changes the shared array in place
                ' with no event, and assigning back the same array that was read is a no-op.
                If (Object.ReferenceEquals(Me.ProfilesField, value) <> true) Then
                    Me.ProfilesField = value
                    ' Changes made inside a Profile raise that Profile's own event, not this one,
                    ' so a handler here hears nothing when a nested element changes.
                    Me.RaisePropertyChanged("Profiles")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised synchronously on the thread that runs the setter. Because the DataMember
        ''' attributes sit on the properties, the serializer goes through these setters, so events
        ''' fire during deserialization too, normally before anyone has subscribed.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so that derived types can raise the event for their own properties.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent with no subscribers does nothing, so no null check is needed; a new
            ' event-args object is allocated on every change.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<summary>
    '''Models a Profile that is part of a full Profile Configuration
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Profile", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class Profile
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds unmapped elements found inside a Profile element only, separate from the
        ''' ExtensionData of the enclosing ProfileConfiguration.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Boolean defaults to False, so a message that omits ConnectionFailed reads the same as
        ''' one reporting False.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ConnectionFailedField As Boolean
        
        ''' <summary>
        ''' Each Profile holds its own Database array, and each Database in turn a ConnectionString
        ''' array, giving the three-level tree under ProfileConfiguration.Profiles.
        ''' </summary>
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
        
        ''' <summary>
        ''' Members serialize alphabetically here as well: ConnectionFailed, Databases, Id, Name.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ConnectionFailed() As Boolean
            Get
                Return Me.ConnectionFailedField
            End Get
            Set
                ' Boolean.Equals means switching False to True raises PropertyChanged once;
                ' setting True again raises nothing.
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
                ' Setting Nothing clears the reference and raises PropertyChanged unless the field
                ' was already Nothing. An empty array is a distinct reference from Nothing and is
                ' serialized as an empty element rather than a nil one.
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
                ' Id defaults to 0 when absent; assigning 12 and then 12 again raises
                ' PropertyChanged only on the first assignment.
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
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<summary>
    '''Models a database that is part of a full Profile
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Database", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class Database
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Named in the singular but typed as an array, so one Database can carry several
        ''' ConnectionString entries, each with its own ConnectionType text.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ConnectionField() As ConnectionString
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PublisherField As String
        
        ''' <summary>
        ''' Service1 and Service2 are independent strings with no link between them here; each
        ''' setter raises only its own property name.
        ''' </summary>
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
        
        ''' <summary>
        ''' Alphabetical member order for this contract is Connection, Publisher, Service1,
        ''' Service2, Type.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Connection() As ConnectionString()
            Get
                Return Me.ConnectionField
            End Get
            Set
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
        ''' Type is a reserved word in Visual Basic, so the property name is bracketed. The brackets
        ''' are not part of the name, so the serialized member and the PropertyChanged name are both
        ''' plain Type.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property [Type]() As String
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
    
    '''<summary>
    '''Models a connection String for a database
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ConnectionString", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class ConnectionString
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' The field and property carry a Member suffix, while the data member keeps the wire name
        ''' ConnectionString through the Name argument on its DataMember attribute.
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
        ''' Renaming this property leaves the wire format alone, because Name:="ConnectionString"
        ''' fixes the element name. Listeners, however, receive ConnectionStringMember, the name
        ''' passed to RaisePropertyChanged. Members serialize by data member name: ConnectionString,
        ''' then ConnectionType.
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
                ' ConnectionType is free text; nothing here restricts it to a set of values or
                ' checks it against ConnectionStringMember.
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
    ''' Stands apart from ProfileConfiguration and refers to a profile only through the integer
    ''' ProfileId and the ProfileDescription string, so nothing here checks that the id matches any
    ''' Profile.Id.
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
        
        ''' <summary>
        ''' Alphabetical member order for this contract is Name, ProfileDescription, ProfileId,
        ''' Publisher, UserName.
        ''' </summary>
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
                ' ProfileId defaults to 0 when the member is absent; the Equals check raises
                ' PropertyChanged only when the number actually changes, for example 3 to 4 but
                ' not 4 to 4.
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
    ''' Groups four arrays, Ames, Apps, OffPeakTimes and Plugins, each replaced only as a whole by
    ''' its setter. Ames is typed as Ame(), while Apps is typed as Extension(), the base type of
    ''' Ame.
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
        ''' The four arrays are independent of one another. A message that omits them all leaves all
        ''' four Nothing, so code that loops over one of them meets Nothing rather than an empty
        ''' array.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AmesField() As Ame
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppsField() As Extension
        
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
        Public Property Ames() As Ame()
            Get
                Return Me.AmesField
            End Get
            Set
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
                ' As with the other arrays, editing an OffPeakTime element in place raises nothing
                ' on this object; only assigning a different array reference does.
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each class declares its own PropertyChanged event and raiser, so a handler attached to
        ''' an AppUpgradeInfo is told only about its four array properties, never about changes
        ''' inside the array elements.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Ame declares no ExtensionData, event or raiser of its own, so the RaisePropertyChanged calls
    ''' below resolve to members inherited from Extension. DataContractSerializer writes the base
    ''' type's members first, then this type's members alphabetically: ApplicationName,
    ''' InitialisationObject.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Ame", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class Ame
        Inherits Extension
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ApplicationNameField As String
        
        ''' <summary>
        ''' InitialisationObject is carried as a plain string; nothing here parses or validates its
        ''' contents.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationObjectField As String
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ApplicationName() As String
            Get
                Return Me.ApplicationNameField
            End Get
            Set
                ' The same reference comparison applies here. An equal but separately built string
                ' still counts as a change and raises PropertyChanged with the name
                ' ApplicationName.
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
                ' Raises PropertyChanged with the name InitialisationObject through the inherited
                ' raiser, so handlers attached to this Ame receive it under the same event as its
                ' inherited members.
                If (Object.ReferenceEquals(Me.InitialisationObjectField, value) <> true) Then
                    Me.InitialisationObjectField = value
                    Me.RaisePropertyChanged("InitialisationObject")
                End If
            End Set
        End Property
    End Class
    
End Namespace
