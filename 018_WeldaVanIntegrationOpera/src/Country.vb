''' <summary>
''' Carries a single country name as a string property.
''' </summary>
Public Class Country
    Property CountryName As String

End Class
