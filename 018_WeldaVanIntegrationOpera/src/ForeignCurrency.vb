''' <summary>
''' Holds two integer properties, Multiply and HomeCurrency, with no behaviour.
''' </summary>
Public Class ForeignCurrency
    Property Multiply As Integer
    Property HomeCurrency As Integer

End Class
