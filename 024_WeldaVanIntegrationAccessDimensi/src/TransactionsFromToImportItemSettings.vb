' Range settings for transaction imports that adjust the To bound, and can reject non-alphanumeric
' sort-wise ranges, before the base validation runs.
Imports Import = WeldaVan.Import

Public Class TransactionsFromToImportItemSettings
    Inherits Import.FromToImportItemSettings

    Dim _allowNonAlphanumericRanges As Boolean

    Public Sub New(appObject As App, Optional allowNonAlphanumericRanges As Boolean = True)
        MyBase.New(appObject)
        _allowNonAlphanumericRanges = allowNonAlphanumericRanges
    End Sub

    Public Overrides Function ValidateSettings() As Long
        ' A To bound that starts with Z is replaced by "0999999999" before any other check.
        If Left(Me.[To], 1) = "Z" Then Me.[To] = "0999999999"

        ' The alphanumeric check runs only when the constructor disallowed such ranges and the
        ' range is sort-wise; by default such ranges are allowed.
        If Not Me._allowNonAlphanumericRanges And Me.RangeType = Import.RangeType.SortWise Then StringExtensions.ErrorIfRangeNonAlphaNumeric(Me)
        Return MyBase.ValidateSettings()
    End Function

End Class
