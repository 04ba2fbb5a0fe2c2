' Data contract for one contact's configuration: a company number, a contact number, a name and
' the profiles assigned to it. ProfileData keeps a list of these for XML storage, so the same
' shape is used both on the wire and in that list. Setters raise PropertyChanged only when the
' stored value actually changes, by Equals for the integer and by reference for strings and the
' profile array.
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Profiles
    <Serializable, DebuggerStepThrough, System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"), DataContract(Name:="ProfileConfiguration", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ProfileConfiguration
        Implements IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged


        ''' <summary>
        ''' Formatter serialization skips this field. Unknown contract members reach it through
        ''' ExtensionData during data contract deserialization.
        ''' </summary>
        <NonSerialized>
        Private extensionDataField As ExtensionDataObject
        ''' <summary>
        ''' OptionalField lets formatter streams that lack this member deserialize, leaving it
        ''' Nothing.
        ''' </summary>
        <OptionalField>
        Private CompNoField As String
        ''' <summary>
        ''' A missing contact number from an older stream reads as 0.
        ''' </summary>
        <OptionalField>
        Private ContNoField As Integer
        <OptionalField>
        Private NameField As String
        <OptionalField>
        Private ProfilesField As Profile()


        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <DataMember()>
        Public Property CompNo() As String
            Get
                Return Me.CompNoField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.CompNoField, value) <> True) Then
                    Me.CompNoField = value
                    Me.RaisePropertyChanged("CompNo")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property ContNo() As Integer
            Get
                Return Me.ContNoField
            End Get
            Set(value As Integer)
                ' The integer compares by value. For example, assigning 12 over 12 raises nothing,
                ' while 12 to 13 raises ContNo.
                If (Me.ContNoField.Equals(value) <> True) Then
                    Me.ContNoField = value
                    Me.RaisePropertyChanged("ContNo")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set(value As String)
                If (Object.ReferenceEquals(Me.NameField, value) <> True) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Profiles() As Profile()
            Get
                Return Me.ProfilesField
            End Get
            Set(value As Profile())
                ' Replacing the array with a new instance notifies listeners. Changing a Profile
                ' inside the current array raises nothing here; that Profile raises its own events
                ' instead.
                If (Object.ReferenceEquals(Me.ProfilesField, value) <> True) Then
                    Me.ProfilesField = value
                    Me.RaisePropertyChanged("Profiles")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
