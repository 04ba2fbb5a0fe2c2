''' <summary>
''' Links a home currency record to its Country object.
''' </summary>
Public Class HomeCurrency
    Property Country As Country

End Class
