' Plain currency data object with no JSON attributes. Rate, Multiply and Obsolete are non-nullable
' Integer and stay 0 when absent, unlike DivisionId and BaseToConsolidationRate.
Namespace Models
    Public Class HomeCurrency
        Property OperatingCompanyCode As String
        Property Description As String
        Property Code As String
        Property CurrencyDescription As String
        Property Mask As String
        Property Rate As Integer
        Property Multiply As Integer
        Property Obsolete As Integer
        Property DivisionId As Integer?
        Property IsoCode As String
        Property CountryCode As String
        Property BaseToConsolidationRate As Decimal?
    End Class
End Namespace
