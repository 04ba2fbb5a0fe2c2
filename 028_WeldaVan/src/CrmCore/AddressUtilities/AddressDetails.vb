' Holds one address record with its ledger account, country code and looked-up country name, and
' tells bound views about edits through PropertyChanged. Every property setter except CountryDesc
' goes through SetProp, which stores the value and raises the event under the caller's name.
' SetProperties fills all fields in one call and reads the country name from the country table, so
' it needs a working connection from the shared App instance. ShallowCopy gives callers a second
' instance to edit or compare.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports WeldaVan.Core
Namespace CrmCore.AddressUtilities
<ComClass(AddressDetails.ClassId, AddressDetails.InterfaceId, AddressDetails.EventsId)> _
Public Class AddressDetails
  Implements System.ComponentModel.INotifyPropertyChanged

  Public Const ClassId As String = "4fb75489-087d-44be-9592-c622dd50ab98"
  Public Const InterfaceId As String = "dac700a9-18a2-4e06-928b-2ca6db15242a"
  Public Const EventsId As String = "b7cf15d8-b3e3-4e1f-bda0-c1cb39fde20f"

  ''' <summary>
  ''' -1 marks an address that has not been loaded. The save controllers refuse any AddressNo below
  ''' 1, so a fresh instance cannot be saved until this is set.
  ''' </summary>
  Private _addressNo As Integer = -1
  Private _name As String = ""
  Private _slAccount As String = ""
  Private _address1 As String = ""
  Private _address2 As String = ""
  Private _address3 As String = ""
  Private _address4 As String = ""
  Private _address5 As String = ""
  Private _postcode As String = ""
  Private _country As String = ""
  Private _countryDesc As String = ""
  Private _phone As String = ""
  Private _fax As String = ""

  Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

  Public Property AddressNo As Integer
    Get
      Return _addressNo
    End Get
    Set(ByVal value As Integer)
      SetProp(_addressNo, value)
    End Set
  End Property

  Public Property Name As String
    Get
      Return _name
    End Get
    Set(ByVal value As String)
      SetProp(_name, value)
    End Set
  End Property

  Public Property SLAccount As String
    Get
      Return _slAccount
    End Get
    Set(ByVal value As String)
      SetProp(_slAccount, value)
    End Set
  End Property

  Public Property Address1 As String
    Get
      Return _address1
    End Get
    Set(ByVal value As String)
      SetProp(_address1, value)
    End Set
  End Property

  Public Property Address2 As String
    Get
      Return _address2
    End Get
    Set(ByVal value As String)
      SetProp(_address2, value)
    End Set
  End Property

  Public Property Address3 As String
    Get
      Return _address3
    End Get
    Set(ByVal value As String)
      SetProp(_address3, value)
    End Set
  End Property

  Public Property Address4 As String
    Get
      Return _address4
    End Get
    Set(ByVal value As String)
      SetProp(_address4, value)
    End Set
  End Property

  Public Property Address5 As String
    Get
      Return _address5
    End Get
    Set(ByVal value As String)
      SetProp(_address5, value)
    End Set
  End Property

  Public Property Postcode As String
    Get
      Return _postcode
    End Get
    Set(ByVal value As String)
      SetProp(_postcode, value)
    End Set
  End Property

  Public Property Country As String
    Get
      Return _country
    End Get
    Set(ByVal value As String)
      SetProp(_country, value)
    End Set
  End Property

  Public Property CountryDesc As String
    Get
      Return _countryDesc
    End Get
    Set(ByVal value As String)
      ' Assigned directly rather than through SetProp, so changing it raises no PropertyChanged.
      ' SetProperties sets it from a database lookup.
      _countryDesc = value
    End Set
  End Property

  Public Property Phone As String
    Get
      Return _phone
    End Get
    Set(ByVal value As String)
      SetProp(_phone, value)
    End Set
  End Property

  Public Property Fax As String
    Get
      Return _fax
    End Get
    Set(ByVal value As String)
      SetProp(_fax, value)
    End Set
  End Property

  Public Function ShallowCopy() As AddressDetails
    ' MemberwiseClone copies every field, including the hidden delegate behind PropertyChanged, so
    ' handlers attached to the original also hear changes made on the copy. String fields need no
    ' deeper copy because strings are immutable.
    Return DirectCast(Me.MemberwiseClone(), AddressDetails)
  End Function

  ''' <summary>
  ''' Arguments come as number, name, account, five address lines, country, postcode, phone, fax.
  ''' Country comes before postcode here, though the properties list postcode first. It always
  ''' returns 1.
  ''' </summary>
  Public Function SetProperties(ByVal ai_addressNo As Integer, ByVal as_name As String, _
                                ByVal as_slaccount As String, ByVal as_address1 As String, _
                                ByVal as_address2 As String, ByVal as_address3 As String, _
                                ByVal as_address4 As String, ByVal as_address5 As String, _
                                ByVal as_country As String, ByVal as_postcode As String, _
                                ByVal as_phone As String, ByVal as_fax As String) As Integer
    Me.AddressNo = ai_addressNo
    Me.Name = as_name
    Me.SLAccount = as_slaccount
    Me.Address1 = as_address1
    Me.Address2 = as_address2
    Me.Address3 = as_address3
    Me.Address4 = as_address4
    Me.Address5 = as_address5
    Me.Country = as_country
    ' Runs after Country is assigned because the lookup binds Me.Country. A code such as 'GB'
    ' fetches the country column of that row as the description.
    Me.CountryDesc = CStr(App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar( _
      "SELECT country FROM dba.country WHERE countrycode = ?", Me.Country))
    Me.Postcode = as_postcode
    Me.Phone = as_phone
    Me.Fax = as_fax

    Return 1
  End Function

  ''' <summary>
  ''' CallerMemberName supplies the calling property's name, so the Name setter raises
  ''' PropertyChanged("Name"). The event fires on every assignment, even when the new value equals
  ''' the old one.
  ''' </summary>
  Private Sub SetProp(Of T)(ByRef field As T, ByVal value As T, <CallerMemberName()> Optional ByVal propertyName As String = Nothing)
    field = value
    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
  End Sub

End Class
End Namespace
