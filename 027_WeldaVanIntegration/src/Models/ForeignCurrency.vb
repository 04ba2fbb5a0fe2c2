' Holds a currency code field; SalesLedger's Currency property references it.
Namespace Models
    Public Class ForeignCurrency
        Public IsoCode As String
    End Class
End Namespace
