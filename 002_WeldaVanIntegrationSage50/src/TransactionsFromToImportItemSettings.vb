' Normalises a From/To range of transaction numbers before the base validation runs: both bounds
' must be numeric and are zero-padded to eight digits.
Imports WeldaVan.Core
Imports WeldaVan.Import
Imports WeldaVan.UI.ErrorHandler

Public Class TransactionsFromToImportItemSettings
    Inherits FromToImportItemSettings

    Public Sub New(App As App)
        MyBase.New(App)
    End Sub

    Public Overrides Function ValidateSettings() As Long
        ' A To value starting with "Z" becomes the nine-digit "999999999", which the padding
        ' leaves unchanged; a From of " 42" becomes "00000042".
        If Left(Me.To, 1) = "Z" Then Me.To = "999999999"

        If IsNumeric(Me.From.Trim) Then
            Me.From = Me.From.Trim.PadLeft(8, "0"c)
        Else
            Throw New ArgumentException("The 'From' parameter must be a number.")
        End If

        If IsNumeric(Me.To.Trim) Then
            Me.To = Me.To.Trim.PadLeft(8, "0"c)
        Else
            Throw New ArgumentException("The 'To' parameter must be a number.")
        End If

        Return MyBase.ValidateSettings()
    End Function

End Class
