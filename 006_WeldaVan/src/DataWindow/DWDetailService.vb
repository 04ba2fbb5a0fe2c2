' Builds DataWindow source text from resource templates by replacing bracketed placeholders such
' as [COLUMN_NAME] with caller values. The working source is held in _syntax. SetSyntax must be
' called before AddTableColumn, which edits that text in place, and GetSyntax returns the result.
' AddColumnEdit and AddColumnText only return filled templates and leave _syntax untouched.
Imports WeldaVan.DataWindow
Imports Sybase.DataWindow
Namespace DataWindow
Public Class DWDetailService

    Private _throwExceptions As Boolean = True
    Private _dataStore As DataStore
    Private _syntax As String

    Public Sub New()
    End Sub

    Public Sub SetThrowExceptions(throwExceptions As Boolean)
        _throwExceptions = throwExceptions
    End Sub

    ''' <summary>
    ''' Disposes any held DataStore and clears the field, so a second call does nothing.
    ''' </summary>
    Private Sub DestroyExistingDataStore()
        If _dataStore IsNot Nothing Then
            _dataStore.Dispose()
            _dataStore = Nothing
        End If
    End Sub

    Public Sub SetSyntax(as_syntax As String)
        _syntax = as_syntax
    End Sub

    Public Function GetSyntax() As String
        Return _syntax
    End Function


    Public Function GetTableColumnSyntax(as_dataType As String, ai_length As Integer, as_columnName As String, as_dbName As String) As String
        Dim ls_syntax As String = My.Resources.DataWindowResources.TABLE_COLUMN
        Dim ls_dataType As String
        ' Only char gets a length suffix: ("char", 20) gives "char(20)", while for other types
        ' such as "long" the length is ignored. The test ignores case, but the caller's casing is
        ' kept in the output.
        Select Case LCase(as_dataType)
            Case "char"
                ls_dataType = as_dataType & "(" & ai_length & ")"
            Case Else
                ls_dataType = as_dataType
        End Select
        ls_syntax = Replace(ls_syntax, "[DATA_TYPE]", ls_dataType)
        ls_syntax = Replace(ls_syntax, "[COLUMN_NAME]", as_columnName)
        ls_syntax = Replace(ls_syntax, "[DB_NAME]", as_dbName)
        Return ls_syntax
    End Function
    Public Function AddTableColumn(as_dataType As String, ai_length As Integer, as_columnName As String, as_dbName As String) As Integer
        ' The new column text goes just before the ' retrieve="' marker. If _syntax lacks that
        ' marker, IndexOf gives -1 and Insert throws.
        Dim li_indexOf As Integer = _syntax.IndexOf(" retrieve=""")
        Dim ls_add As String = GetTableColumnSyntax(as_dataType, ai_length, as_columnName, as_dbName) & vbCr
        _syntax = _syntax.Insert(li_indexOf, ls_add)
        ' Counts every "column=(" in the updated text, so the return is the new column's position
        ' when each table column is written that way. With 3 columns before the call, Split gives
        ' 5 pieces and 4 is returned.
        Dim ls_split() As String = Split(_syntax, "column=(")
        Return ls_split.Count - 1
    End Function

    Public Function AddColumnEdit(as_id As String, as_columnName As String, as_limit As String) As String
        Dim ls_syntax As String = My.Resources.DataWindowResources.COLUMN_EDIT
        ls_syntax = Replace(ls_syntax, "[COLUMN_ID]", as_id)
        ls_syntax = Replace(ls_syntax, "[COLUMN_NAME]", as_columnName)
        ls_syntax = Replace(ls_syntax, "[EDIT_LIMIT]", as_limit)
        Return ls_syntax
    End Function

    Public Function AddColumnText(as_columnName As String, as_title As String) As String
        Dim ls_syntax As String = My.Resources.DataWindowResources.COLUMN_TEXT
        ls_syntax = Replace(ls_syntax, "[TEXT_NAME]", as_columnName)
        ls_syntax = Replace(ls_syntax, "[TEXT_TITLE]", as_title)
        Return ls_syntax
    End Function


End Class
End Namespace
