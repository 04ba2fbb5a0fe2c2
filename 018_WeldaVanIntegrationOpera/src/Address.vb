''' <summary>
''' Plain data holder for a postal address: five free-form lines, country and postcode.
''' </summary>
Public Class Address
    Property AddressLine1 As String
    Property AddressLine2 As String
    Property AddressLine3 As String
    Property AddressLine4 As String
    Property AddressLine5 As String
    Property Country As String
    Property Postcode As String

End Class
