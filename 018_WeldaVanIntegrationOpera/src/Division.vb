''' <summary>
''' Pairs a division name with its sales ledger identifier string.
''' </summary>
Public Class Division
    Property SalesLedgerId As String
    Property Name As String

End Class
