' Data contract for one profile: its id, name, the databases it holds and a flag for a failed
' connection. It follows the same change-notifying pattern as the Database contract. Value-type
' members are compared with Equals and reference-type members by reference before a change is
' raised.
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Profiles
    <Serializable, DebuggerStepThrough, System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="Profile", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class Profile
        Implements IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Excluded from formatter serialization. The data contract serializer reads and writes it
        ''' through ExtensionData.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject

        ''' <summary>
        ''' Without OptionalField, formatter deserialization of a stream missing this member would
        ''' fail. With it, a missing flag reads as False.
        ''' </summary>
        <OptionalField>
        Private ConnectionFailedField As Boolean
        <OptionalField>
        Private DatabasesField As Database()
        <OptionalField>
        Private IdField As Integer
        <OptionalField>
        Private NameField As String


        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <DataMember()>
        Public Property ConnectionFailed() As Boolean
            Get
                Return Me.ConnectionFailedField
            End Get
            Set(value As Boolean)
                ' Booleans compare by value. Setting True when the field is already True raises
                ' nothing, while False to True raises ConnectionFailed.
                If (Me.ConnectionFailedField.Equals(value) <> True) Then
                    Me.ConnectionFailedField = value
                    Me.RaisePropertyChanged("ConnectionFailed")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Databases() As Database()
            Get
                Return Me.DatabasesField
            End Get
            Set(value As Database())
                ' Only a different array instance triggers a notification. Editing elements of the
                ' current array goes unreported.
                If (Object.ReferenceEquals(Me.DatabasesField, value) <> True) Then
                    Me.DatabasesField = value
                    Me.RaisePropertyChanged("Databases")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Id() As Integer
            Get
                Return Me.IdField
            End Get
            Set(value As Integer)
                ' For example, setting Id to 5 when it is 5 raises nothing, while changing 5 to 6
                ' raises Id once.
                If (Me.IdField.Equals(value) <> True) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set(value As String)
                ' Equal text held in a separate string instance still passes this check and raises
                ' Name.
                If (Object.ReferenceEquals(Me.NameField, value) <> True) Then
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
End Namespace
