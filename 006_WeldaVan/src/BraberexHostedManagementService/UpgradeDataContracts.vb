' Defines three data contracts for the management service: a weekly off-peak window, a plugin
' description, and an app version. Every property setter compares the new value with the stored
' one and raises PropertyChanged only when they differ, so bound listeners see real changes only.
' OptionalField marks let a formatter stream that lacks a field still deserialize, leaving that
' field at its default. ExtensionData holds elements the contract does not declare, so they
' survive a read and write-back. Plugin declares no PropertyChanged or ExtensionData of its own;
' its RaisePropertyChanged calls resolve to the member it inherits from Extension.
Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace BraberexHostedManagementService
    
    ''' <summary>
    ''' A weekly window made of the day it falls on, a start time and a length; nothing here checks
    ''' the start or the duration, so any TimeSpan is stored as given.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="OffPeakTime", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class OffPeakTime
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The DataContractSerializer fills this with undeclared elements and writes them back out;
        ''' NonSerialized keeps it out of [Serializable] formatter output.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' When a formatter stream lacks this field, it keeps the enum default, Sunday.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DayOfWeekField As System.DayOfWeek
        
        ''' <summary>
        ''' Duration and StartTime both default to TimeSpan.Zero when absent from a formatter
        ''' stream.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DurationField As System.TimeSpan
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StartTimeField As System.TimeSpan
        
        ''' <summary>
        ''' Browsable(False) hides it from property grids, as it holds raw unknown elements rather
        ''' than an editable value.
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
        Public Property DayOfWeek() As System.DayOfWeek
            Get
                Return Me.DayOfWeekField
            End Get
            Set
                ' Assigning Monday when Monday is already stored leaves the field unchanged and
                ' raises no event.
                If (Me.DayOfWeekField.Equals(value) <> true) Then
                    Me.DayOfWeekField = value
                    Me.RaisePropertyChanged("DayOfWeek")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Duration() As System.TimeSpan
            Get
                Return Me.DurationField
            End Get
            Set
                ' TimeSpan equality compares ticks, so replacing 90 minutes with 1.5 hours counts
                ' as no change and raises nothing.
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
                If (Me.StartTimeField.Equals(value) <> true) Then
                    Me.StartTimeField = value
                    Me.RaisePropertyChanged("StartTime")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners such as data binding receive the name of the property that changed.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setters can call this at any
        ''' time, including while the serializer fills the properties.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Extends Extension with how the plugin is started and the arguments passed to its installer.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Plugin", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class Plugin
        Inherits WeldaVan.BraberexHostedManagementService.Extension
        
        ''' <summary>
        ''' The string fields stay Nothing when absent from a formatter stream.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationObjectField As String
        
        ''' <summary>
        ''' When absent from a formatter stream, this keeps the enum's zero value, COM.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InitialisationTypeField As WeldaVan.BraberexHostedManagementService.Plugin.PluginInitialisationType
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InstallerArgsField As String
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InitialisationObject() As String
            Get
                Return Me.InitialisationObjectField
            End Get
            Set
                ' Strings are compared by reference, not content: a distinct string equal to the
                ' stored one still replaces it and raises the event, while the same instance does
                ' not.
                If (Object.ReferenceEquals(Me.InitialisationObjectField, value) <> true) Then
                    Me.InitialisationObjectField = value
                    Me.RaisePropertyChanged("InitialisationObject")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InitialisationType() As WeldaVan.BraberexHostedManagementService.Plugin.PluginInitialisationType
            Get
                Return Me.InitialisationTypeField
            End Get
            Set
                ' Enum Equals compares the underlying integer values.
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
                ' Same reference comparison as InitialisationObject.
                If (Object.ReferenceEquals(Me.InstallerArgsField, value) <> true) Then
                    Me.InstallerArgsField = value
                    Me.RaisePropertyChanged("InstallerArgs")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Only members marked EnumMember belong to the contract, so serializing a value other than
        ''' 0 or 1 fails.
        ''' </summary>
        <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
         System.Runtime.Serialization.DataContractAttribute(Name:="Plugin.PluginInitialisationType", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>  _
        Public Enum PluginInitialisationType As Integer
            
            ''' <summary>
            ''' Zero, so it is the value of any Plugin whose InitialisationType was never set.
            ''' </summary>
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            COM = 0
            
            <System.Runtime.Serialization.EnumMemberAttribute()>  _
            [NET] = 1
        End Enum
    End Class
    
    ''' <summary>
    ''' A version given as two numbers, for example Major 7 and Minor 2 for 7.2, with no build or
    ''' revision part.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AppVersion", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService"),  _
     System.SerializableAttribute()>  _
    Public Class AppVersion
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Major and Minor both default to 0 when absent from a formatter stream.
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
                ' Setting Major to 7 twice raises PropertyChanged only the first time.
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
        
        ''' <summary>
        ''' Raised by the Major and Minor setters, and only when a value actually changes.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
