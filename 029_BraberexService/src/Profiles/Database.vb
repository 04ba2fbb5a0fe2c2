' Data contract for one database entry within a profile, carrying its connection strings, a
' publisher, two service names and a type. Each setter stores the value and raises PropertyChanged
' only when the new value differs from the stored one, so bound listeners are not notified for
' no-op assignments. Extension data holds members the contract does not know, so they survive a
' read-then-write round trip.
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Profiles
    ''' <summary>
    ''' The contract name and namespace must match those on the other side of the wire, or the data
    ''' contract serializer will not map incoming elements onto this type.
    ''' </summary>
    <Serializable, DebuggerStepThrough, System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="Database", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class Database
        Implements IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged


        ''' <summary>
        ''' NonSerialized keeps extension data out of formatter-based serialization that
        ''' Serializable enables. The data contract serializer reaches it through the ExtensionData
        ''' property instead.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject
        ''' <summary>
        ''' OptionalField lets formatter deserialization of older streams that lack this field
        ''' succeed, leaving the field at its default value.
        ''' </summary>
        <OptionalField>
        Private ConnectionField As ConnectionString()
        <OptionalField>
        Private PublisherField As String
        <OptionalField>
        Private Service1Field As String
        <OptionalField>
        Private Service2Field As String
        <OptionalField>
        Private TypeField As String


        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property


        <DataMember()>
        Public Property Connection() As ConnectionString()
            Get
                Return Me.ConnectionField
            End Get
            Set(value As ConnectionString())
                ' The comparison is by reference. Assigning the same array instance raises nothing
                ' even if its elements were changed in place, while a new array with equal
                ' contents does raise the event.
                If (Object.ReferenceEquals(Me.ConnectionField, value) <> True) Then
                    Me.ConnectionField = value
                    Me.RaisePropertyChanged("Connection")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Publisher() As String
            Get
                Return Me.PublisherField
            End Get
            Set(value As String)
                ' Strings are also compared by reference, so an equal string held in a different
                ' instance still counts as a change and raises the event.
                If (Object.ReferenceEquals(Me.PublisherField, value) <> True) Then
                    Me.PublisherField = value
                    Me.RaisePropertyChanged("Publisher")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Service1 As String
            Get
                Return Me.Service1Field
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.Service1Field, value) <> True) Then
                    Me.Service1Field = value
                    Me.RaisePropertyChanged("Service1")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Service2 As String
            Get
                Return Me.Service2Field
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.Service2Field, value) <> True) Then
                    Me.Service2Field = value
                    Me.RaisePropertyChanged("Service2")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Type As String
            Get
                Return Me.TypeField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.TypeField, value) <> True) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' With no subscriber attached, RaiseEvent does nothing, so setters can run before any
        ''' binding exists.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
