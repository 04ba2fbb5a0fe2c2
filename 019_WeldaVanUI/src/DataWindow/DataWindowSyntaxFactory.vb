' Edits DataWindow source text held as a string and builds fragments of it from placeholder
' templates in LayoutResources. SetSyntax must be called before AddTableColumn, which changes the
' stored text in place. GetTableColumnSyntax, AddColumnEdit and AddColumnText only return
' filled-in fragments and leave the stored syntax as it is. DwAdditionalColumn only carries
' properties that describe an extra column.
Namespace DataWindow
Public Class DataWindowSyntaxFactory
#Region " Member Variables "
    Private _syntax As String
#End Region

#Region " Methods "
    'sets the syntax
    Public Sub SetSyntax(ByVal as_syntax As String)
        _syntax = as_syntax
    End Sub

    'retrieves the syntax
    Public Function GetSyntax() As String
        Return _syntax
    End Function

    'Get the syntax for a column added to the table statement of the syntax.
    Public Function GetTableColumnSyntax(ByVal as_dataType As String, ByVal ai_length As Int32, ByVal as_columnName As String, ByVal as_dbName As String) As String
        Dim ls_columnSyntax As String = My.Resources.LayoutResources.TABLE_COLUMN

        ' Only "char", in any letter case, uses the length: "char" with 40 gives "char(40)". Other
        ' types such as "long" ignore ai_length.
        Select Case LCase(as_dataType)
            Case "char"
                ls_columnSyntax = Replace(ls_columnSyntax, "[DATA_TYPE]", as_dataType & "(" & ai_length & ")")
            Case Else
                ls_columnSyntax = Replace(ls_columnSyntax, "[DATA_TYPE]", as_dataType)
        End Select

        ls_columnSyntax = Replace(ls_columnSyntax, "[COLUMN_NAME]", as_columnName)
        ls_columnSyntax = Replace(ls_columnSyntax, "[DB_NAME]", as_dbName)

        Return ls_columnSyntax
    End Function

    Public Function AddTableColumn(ByVal as_dataType As String, ByVal ai_length As Int32, ByVal as_columnName As String, ByVal as_dbName As String) As Integer
        Dim li_retrieveIndex As Integer, li_columnCnt As Integer
        Dim ls_columnSyntax As String
        Dim ls_syntaxSplit() As String

        ' The column text goes just before the first " retrieve=""" in the syntax. If that text is
        ' absent, IndexOf returns -1 and Insert throws ArgumentOutOfRangeException.
        li_retrieveIndex = Me._syntax.IndexOf(" retrieve=""")
        ls_columnSyntax = Me.GetTableColumnSyntax(as_dataType, ai_length, as_columnName, as_dbName) & vbCr
        Me._syntax = Me._syntax.Insert(li_retrieveIndex, ls_columnSyntax)

        ' Splitting on "column=(" gives one more piece than there are matches. Three matches give
        ' four pieces, so the function returns 3, counted after the insertion.
        ls_syntaxSplit = Split(Me._syntax, "column=(")

        li_columnCnt = ls_syntaxSplit.Count() - 1
        Return li_columnCnt
    End Function

    'Get the syntax for a column added to the column edit section of the syntax.
    Public Function AddColumnEdit(ByVal as_id As String, ByVal as_columnName As String, ByVal as_limit As String) As String
        ' Returns a filled-in template and does not add it to the stored syntax.
        Dim ls_columnSyntax As String = My.Resources.LayoutResources.COLUMN_EDIT

        ls_columnSyntax = Replace(ls_columnSyntax, "[COLUMN_ID]", as_id)
        ls_columnSyntax = Replace(ls_columnSyntax, "[COLUMN_NAME]", as_columnName)
        ls_columnSyntax = Replace(ls_columnSyntax, "[EDIT_LIMIT]", as_limit)

        Return ls_columnSyntax
    End Function

    'Get the syntax for a column's header text.
    Public Function AddColumnText(ByVal as_columnName As String, ByVal as_title As String) As String
        Dim ls_columnSyntax As String = My.Resources.LayoutResources.COLUMN_TEXT

        ls_columnSyntax = Replace(ls_columnSyntax, "[TEXT_NAME]", as_columnName)
        ls_columnSyntax = Replace(ls_columnSyntax, "[TEXT_TITLE]", as_title)

        Return ls_columnSyntax
    End Function
#End Region
End Class

''' <summary>
''' Holds the settings for one additional column. No logic in this file reads or checks these
''' properties.
''' </summary>
Public Class DwAdditionalColumn
#Region " Member Variables "
    Property DwName As String
    Property FieldName As String
    Property FieldType As FieldType
    Property Definition As String
    Property Updateable As Boolean
    Property TableName As String
    Property ColumnName As String
    Property DomainName As String
    Property Width As Integer
    Property FriendlyName As String
#End Region
End Class
End Namespace
