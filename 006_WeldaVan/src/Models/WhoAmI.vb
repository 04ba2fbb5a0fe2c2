' Holds a user's name, email, profile, codes and locale; ContactId is nullable, so it may be
' absent.
Namespace Models
Public Class WhoAmI
    Property Name As String
    Property Email As String
    Property ProfileName As String
    Property ProfileId As Integer
    Property ContactId As Integer?
    Property UserCode As String
    Property Locale As String
End Class
End Namespace
