' Attaches an optional alternate invoice date and telephone to a quote by QuoteId.
Namespace Models
    Public Class ObsarioQuoteXtra
        Property QuoteId As Integer
        Property AlternateInvoiceDate As Date?
        Property AlternateTelephone As String
    End Class
End Namespace
