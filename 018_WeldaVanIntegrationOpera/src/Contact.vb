''' <summary>
''' Holds a person's name with an address id, full address object and division.
''' </summary>
Public Class Contact
    Property Title As String
    Property Forename As String
    Property Surname As String
    Property AddressId As Integer
    Property Division As Division
    Property Address As Address

End Class
