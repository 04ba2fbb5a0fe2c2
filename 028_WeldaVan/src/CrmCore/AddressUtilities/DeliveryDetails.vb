' Holds a quotation's delivery details as bindable properties so UI controls can show and edit
' them. Each notifying property keeps a private backing field, and its setter hands that field by
' reference, plus the new value, to SetProp. SetProp stores the value and raises PropertyChanged
' named after the calling property, so listeners see the new value as soon as they are told. No
' state is shared between properties and no call order is needed; any property can be set at any
' time.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace CrmCore.AddressUtilities
''' <summary>
''' Bindable holder for a quotation's delivery details. Most setters go through SetProp, so bound
''' controls are told about every change.
''' </summary>
Public Class DeliveryDetails
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Integer fields such as this start at 0 until set, so a fresh instance reports quotation
    ''' number 0 rather than an empty value.
    ''' </summary>
    Private _quoteno As Integer
    Public Property Quoteno() As Integer
        Get
            Return _quoteno
        End Get
        Set(ByVal value As Integer)
            ' The name argument is left out so the compiler supplies "Quoteno"; passing an
            ' explicit name here would raise the event under that name instead.
            SetProp(_quoteno, value)
        End Set
    End Property
    Private _contno As Integer
    Public Property Contno() As Integer
        Get
            Return _contno
        End Get
        Set(ByVal value As Integer)
            SetProp(_contno, value)
        End Set
    End Property
    Private _divno As Integer
    Public Property Divno() As Integer
        Get
            Return _divno
        End Get
        Set(ByVal value As Integer)
            SetProp(_divno, value)
        End Set
    End Property
    ''' <summary>
    ''' String fields start as Nothing, not an empty string, until a setter runs, so readers of a
    ''' fresh instance should allow for Nothing.
    ''' </summary>
    Private _customerRef As String
    Public Property CustomerRef() As String
        Get
            Return _customerRef
        End Get
        Set(ByVal value As String)
            SetProp(_customerRef, value)
        End Set
    End Property
    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            SetProp(_name, value)
        End Set
    End Property
    ''' <summary>
    ''' Each address line is stored exactly as given, with no trimming or validation, and assigning
    ''' an empty string still notifies listeners.
    ''' </summary>
    Private _deliveryAddress1 As String
    Public Property DeliveryAddress1() As String
        Get
            Return _deliveryAddress1
        End Get
        Set(ByVal value As String)
            SetProp(_deliveryAddress1, value)
        End Set
    End Property
    Private _deliveryAddress2 As String
    Public Property DeliveryAddress2() As String
        Get
            Return _deliveryAddress2
        End Get
        Set(ByVal value As String)
            SetProp(_deliveryAddress2, value)
        End Set
    End Property
    Private _deliveryAddress3 As String
    Public Property DeliveryAddress3() As String
        Get
            Return _deliveryAddress3
        End Get
        Set(ByVal value As String)
            SetProp(_deliveryAddress3, value)
        End Set
    End Property
    Private _deliveryAddress4 As String
    Public Property DeliveryAddress4() As String
        Get
            Return _deliveryAddress4
        End Get
        Set(ByVal value As String)
            SetProp(_deliveryAddress4, value)
        End Set
    End Property
    Private _deliveryAddress5 As String
    Public Property DeliveryAddress5() As String
        Get
            Return _deliveryAddress5
        End Get
        Set(ByVal value As String)
            SetProp(_deliveryAddress5, value)
        End Set
    End Property
    Private _country As String
    Public Property Country() As String
        Get
            Return _country
        End Get
        Set(ByVal value As String)
            SetProp(_country, value)
        End Set
    End Property
    ''' <summary>
    ''' Postcode is kept as entered; no formatting or country check is applied here.
    ''' </summary>
    Private _postcode As String
    Public Property Postcode() As String
        Get
            Return _postcode
        End Get
        Set(ByVal value As String)
            SetProp(_postcode, value)
        End Set
    End Property
    ''' <summary>
    ''' The two note lines follow the same pattern as the address lines and are independent of each
    ''' other.
    ''' </summary>
    Private _deliveryNotes1 As String
    Public Property DeliveryNotes1() As String
        Get
            Return _deliveryNotes1
        End Get
        Set(ByVal value As String)
            SetProp(_deliveryNotes1, value)
        End Set
    End Property
    Private _deliveryNotes2 As String
    Public Property DeliveryNotes2() As String
        Get
            Return _deliveryNotes2
        End Get
        Set(ByVal value As String)
            SetProp(_deliveryNotes2, value)
        End Set
    End Property

    ''' <summary>
    ''' DefaultLocationID, HomeCountry and Opco assign their fields directly, so changing them
    ''' raises no PropertyChanged and bound controls will not refresh for them.
    ''' </summary>
    Private _defaultLocationID As Integer
    Public Property DefaultLocationID() As Integer
        Get
            Return _defaultLocationID
        End Get
        Set(ByVal value As Integer)
            _defaultLocationID = value
        End Set
    End Property
    Private _homeCountry As String
    Public Property HomeCountry() As String
        Get
            Return _homeCountry
        End Get
        Set(ByVal value As String)
            _homeCountry = value
        End Set
    End Property
    Private _opco As String
    Public Property Opco() As String
        Get
            Return _opco
        End Get
        Set(ByVal value As String)
            _opco = value
        End Set
    End Property
    ''' <summary>
    ''' VB's RaiseEvent does nothing when no handler is attached, so setters also work on an
    ''' instance with no bound controls.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' CallerMemberName fills name with the calling property's name, e.g. "Postcode" when called
    ''' from the Postcode setter. PropertyChanged is raised on every set, even when value equals the
    ''' current field.
    ''' </summary>
    Private Sub SetProp(Of T)(ByRef field As T, value As T, <CallerMemberName> Optional name As String = Nothing)
        ' field is ByRef, so the backing field is updated before listeners read the property back.
        field = value
        ' Handlers run synchronously inside the setter; if one throws, the exception leaves the
        ' property set with the field already changed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

End Class

End Namespace
