' String helpers used for import range fields.
Imports System.Runtime.CompilerServices
Imports WeldaVan.Import

Module StringExtensions

    <Extension()>
    Public Function Truncate(aString As String, maxLength As Integer)
        ' For example, "abcdef" with maxLength 3 gives "abc"; a shorter string is returned whole.
        Return aString.Substring(0, Math.Min(aString.Length, maxLength))
    End Function

    <Extension()>
    Public Sub ErrorIfNonAlphanumeric(aString As String, fieldName As String)
        For Each c In aString
            ' This tests one character at a time, so spaces and accented letters fail, while an
            ' empty string passes.
            If Not c Like "[a-zA-Z0-9]" Then
                Throw New ArgumentException($"The '{fieldName}' field can only contain alphanumeric characters.")
            End If
        Next
    End Sub

    <Extension()>
    Public Sub ErrorIfRangeNonAlphaNumeric(settings As FromToImportItemSettings)
        ' To is checked before From, so when both are invalid the error names To.
        settings.To.ErrorIfNonAlphanumeric("To")
        settings.From.ErrorIfNonAlphanumeric("From")
    End Sub

End Module
