''' <summary>
''' Holds delivery details as plain strings, with no validation: a name, a charge and nominal code
''' kept as text, five address lines and a postcode.
''' </summary>
Public Class DeliveryInformation
  Public Property [Name] As String
  Public Property [Charge] As String
  Public Property [NominalCode] As String
  Public Property Address1 As String
  Public Property Address2 As String
  Public Property Address3 As String
  Public Property Address4 As String
  Public Property Address5 As String
  Public Property Postcode As String

End Class
