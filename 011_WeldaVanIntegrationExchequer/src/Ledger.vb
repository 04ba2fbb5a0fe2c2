''' <summary>
''' Holds one ledger account's code, name, contact numbers, contact name, five address lines and
''' postcode as plain strings, each property storing and returning its value unchanged.
''' </summary>
Public Class Ledger
	''' <summary>
	''' No field is set by the constructor, so each property returns Nothing until it is assigned;
	''' callers that concatenate or trim these values must allow for that.
	''' </summary>
	Private ms_code As String
	Private ms_name As String
	Private ms_phone As String
	Private ms_fax As String
	Private ms_mobile As String
	''' <summary>
	''' The five address lines are independent fields; nothing here requires earlier lines to be
	''' filled before later ones or keeps the postcode out of them.
	''' </summary>
	Private ms_address1 As String
	Private ms_address2 As String
	Private ms_address3 As String
	Private ms_address4 As String
	Private ms_address5 As String
	Private ms_postcode As String
	Private ms_contactName As String

	''' <summary>
	''' The empty constructor lets callers build the object first and then fill properties one at a
	''' time, in any order.
	''' </summary>
	Public Sub New()

	End Sub

	Public Property Code As String
		Get
			Return ms_code
		End Get
		Set(value As String)
			ms_code = value
		End Set
	End Property

	Public Property ContactName As String
		Get
			Return ms_contactName
		End Get
		Set(value As String)
			ms_contactName = value
		End Set
	End Property

	Public Property Name As String
		Get
			Return ms_name
		End Get
		Set(value As String)
			ms_name = value
		End Set
	End Property

	Public Property Phone As String
		Get
			Return ms_phone
		End Get
		Set(value As String)
			ms_phone = value
		End Set
	End Property

	Public Property Fax As String
		Get
			Return ms_fax
		End Get
		Set(value As String)
			ms_fax = value
		End Set
	End Property

	Public Property Mobile As String
		Get
			Return ms_mobile
		End Get
		Set(value As String)
			ms_mobile = value
		End Set
	End Property

	Public Property Address1 As String
		Get
			Return ms_address1
		End Get
		Set(value As String)
			ms_address1 = value
		End Set
	End Property

	Public Property Address2 As String
		Get
			Return ms_address2
		End Get
		Set(value As String)
			ms_address2 = value
		End Set
	End Property

	Public Property Address3 As String
		Get
			Return ms_address3
		End Get
		Set(value As String)
			ms_address3 = value
		End Set
	End Property

	Public Property Address4 As String
		Get
			Return ms_address4
		End Get
		Set(value As String)
			ms_address4 = value
		End Set
	End Property

	Public Property Address5 As String
		Get
			Return ms_address5
		End Get
		Set(value As String)
			ms_address5 = value
		End Set
	End Property

	Public Property Postcode As String
		Get
			Return ms_postcode
		End Get
		Set(value As String)
			ms_postcode = value
		End Set
	End Property

End Class
