' Plain holder for three integer VAT-related country settings.
Namespace Models
    Public Class VatCountry

        Public Property VatHome As Integer
        Public Property EcMember As Integer
        Public Property VatRegistered As Integer

    End Class

End Namespace
