' Builds report DataStores. Each report is loaded from a library list and extended with extra
' columns defined in a shared lookup DataStore. It is then given grid or detail styling based on
' its processing mode and name. GetReport drives the flow: it defaults the library list, builds
' the store through GetReportWithAdditionalColumns, which rewrites the syntax, tags and SQL select
' from the column rows filtered for the report, and then calls ApplyStyles. The column table is
' shared across calls behind one lock object, and Dispose releases it together with the
' installation object.
Imports WeldaVan.DataWindow

Namespace DataWindow
    Public Class DataWindowFactory
        Inherits BaseObject

#Region "Constants/Private variables"

        Protected Const LOG_SECTION As String = "datawindowfactory"

        Private _installation As New WeldaVan.Configuration.Installation(AppObject)
        Private _dwAdditionalColumns As DataStore
        ''' <summary>
        ''' Guards both the lazy creation of the column table and each filter-and-read pass over it,
        ''' since filtering changes the table's state for every caller.
        ''' </summary>
        Private _syncLockAdditionalColumns As New Object()
        Private ReadOnly _gridStyle As New Styles.DwGridStyle()
        Private ReadOnly _detailStyle As New Styles.DwDetailStyle()

#End Region

        Public Sub New()
            MyBase.New(App.SharedInstance)
        End Sub

        Public Sub SetAsDefault()
            ' After this call the cache manager creates stores through the two-argument GetReport,
            ' so they also get the extra columns and styles.
            GetCacheManager.SetNewDsFunction(AddressOf GetReport)
        End Sub

#Region "DW additional columns"
        Private Property DwAdditionalColumns As DataStore
            Get
                ' SyncLock is reentrant for the same thread, which matters because
                ' GetAdditionalColumnsByDataWindow already holds this lock when it reads the
                ' property.
                SyncLock _syncLockAdditionalColumns
                    If _dwAdditionalColumns Is Nothing Then
                        _dwAdditionalColumns = New DataStore("d_system_dwcolumn_by_dw", AppObject)
                        ' Rows are retrieved once and reused by later calls until the field is
                        ' cleared, as Dispose does.
                        _dwAdditionalColumns.Retrieve()
                    End If
                End SyncLock

                Return _dwAdditionalColumns
            End Get
            Set(value As DataStore)
                _dwAdditionalColumns = value
            End Set
        End Property

#End Region

        Public Function GetReport(reportName As String, libraryList As String) As DataStore
            Return GetReport(reportName, libraryList, "")
        End Function

        Public Function GetReport(reportName As String, libraryList As String, context As String) As DataStore
            ' A Nothing argument also takes this branch, because VB compares Nothing equal to "".
            If libraryList = "" Then
                libraryList = _installation.GetCrmLibraryList()
            End If

            Dim aDataStore = GetNewReport(reportName, libraryList, context)
            ApplyStyles(aDataStore, reportName, context)
            Return aDataStore
        End Function

        Public Sub ApplyStyles(dataStore As DataStore, reportName As String, context As String)
            ' A processing value of "1" takes the grid path, and any other value can only get
            ' detail styles.
            Dim ls_processing As String = dataStore.Describe("DataWindow.Processing")

            If ls_processing = "1" Then
                ' Names are lowercased before the wildcard match, so "D_Detail_Order" matches
                ' d_detail_*. Grid reports named d_cache_* stay unstyled.
                If Not LCase(reportName) Like "d_cache_*" Then
                    dataStore = _gridStyle.ApplyStyles(dataStore, reportName, context)
                End If
            ElseIf LCase(reportName) Like "d_detail_*" Then
                dataStore = _detailStyle.ApplyStyles(dataStore, reportName, context)
            End If

            ' The flag is set on every path, including reports that received no styles.
            dataStore.StylesApplied = True
        End Sub

        ''' <summary>
        ''' Makes the same choice as ApplyStyles for a control, but every grid gets the grid service
        ''' with no d_cache_ exception. The name comes from the attached DataStore when one is set,
        ''' and otherwise from DataWindowObject.
        ''' </summary>
        Public Shared Function GetStyleService(dw As DataWindowControl) As Styles.DwStyleService
            Dim ls_processing As String = dw.Describe("DataWindow.Processing")

            If ls_processing = "1" Then Return New Styles.DwGridStyleService
            Dim dwName As String

            If dw.DataStoreSet Then
                dwName = dw.GetDataStore.GetDataWindowName
            Else
                dwName = dw.DataWindowObject
            End If

            If LCase(dwName) Like "d_detail_*" Then
                Return New Styles.DwDetailStyleService
            Else
                Return New Styles.DwNoStylesService
            End If

        End Function

        Private Function GetNewReport(reportName As String, libraryList As String, context As String) As DataStore
            Return GetReportWithAdditionalColumns(reportName, libraryList, context)
        End Function

#Region "DW additional column support"

        Private Function GetAdditionalColumnsByDataWindow(dwName As String, context As String) As List(Of DwAdditionalColumn)
            Dim r As New List(Of DwAdditionalColumn)

            SyncLock _syncLockAdditionalColumns
                With DwAdditionalColumns
                    ' Clears the previous filter and then keeps only rows whose dwname equals the
                    ' report name. The name is placed into the expression unquoted and unescaped.
                    .SetFilter("")
                    .Filter()
                    .SetFilter("dwname = '" & dwName & "'")
                    .Filter()
                    ' DataStore rows are 1-based, so this covers every row left by the filter, and
                    ' none when the report has no extra columns.
                    For i As Integer = 1 To .RowCount
                        ' A fieldtype of "R" in either case gives Retrieve and anything else gives
                        ' Computed. Updateable is true only for the value 1, and an empty width
                        ' becomes 0.
                        r.Add(New DwAdditionalColumn With {
                                    .DwName = dwName,
                                    .FieldName = DwAdditionalColumns.GetItem(i, "fieldname"),
                                    .FieldType = IIf(UCase(DwAdditionalColumns.GetItem(i, "fieldtype")) = "R", FieldType.Retrieve, FieldType.Computed),
                                    .Definition = DwAdditionalColumns.GetItem(i, "definition"),
                                    .Updateable = (DwAdditionalColumns.GetItem(i, "updateable") = 1),
                                    .TableName = DwAdditionalColumns.GetItem(i, "t_name"),
                                    .ColumnName = DwAdditionalColumns.GetItem(i, "c_name"),
                                    .DomainName = DwAdditionalColumns.GetItem(i, "domain_name"),
                                    .Width = IIf(DwAdditionalColumns.GetItem(i, "width") = "", 0, DwAdditionalColumns.GetItem(i, "width")),
                                    .FriendlyName = DwAdditionalColumns.GetItem(i, "friendlyname")
                                })
                    Next
                End With
            End SyncLock

            Return r
        End Function

        Private Function GetReportWithAdditionalColumns(as_reportName As String, libraryList As String, context As String) As DataStore
            Dim sortedAdditionalColumns = GetAdditionalColumnsByDataWindow(as_reportName, context)
            Dim ls_syntax, ls_tag As String
            Dim li_columnNo, li_width As Integer
            Dim syntaxFactory As New WeldaVan.UI.DataWindow.DataWindowSyntaxFactory
            Dim ds As New WeldaVan.DataWindow.DataStore(as_reportName, libraryList, AppObject)
            Dim ls_computedFields As String = ""

            ds.SetContext(context)

            ' Set the DW syntax of the report
            ls_syntax = ds.Describe("DataWindow.Syntax")
            syntaxFactory.SetSyntax(ls_syntax)

            Dim ls_computeSyntax, ls_fieldDomainName As String
            Dim ls_tagText As String = ""

            ' Each extra column adds its definition to the select list, a table column, an edit, a
            ' header text and a tag. The modify strings are gathered into one text that is applied
            ' after Create.
            For Each additionalColumn In sortedAdditionalColumns
                ls_fieldDomainName = additionalColumn.DomainName
                li_width = additionalColumn.Width
                ls_computeSyntax = additionalColumn.Definition

                ' Definitions "orders.total" and "orders.tax" produce ", orders.total,
                ' orders.tax", which is inserted before FROM below.
                ls_computedFields += ", " + ls_computeSyntax

                ' Maps database domains to DataWindow column types. An unknown domain yields an
                ' empty type string.
                Select Case LCase(ls_fieldDomainName)
                    Case "varchar", "long varchar", "char"
                        ls_fieldDomainName = "char"
                    Case "smallint", "integer", "tinyint", "unsigned int", "unsigned smallint", "unsigned bigint"
                        ls_fieldDomainName = "long"
                    Case "numeric", "float", "double", "bigint", "decimal"
                        ls_fieldDomainName = "number"
                    Case "date"
                        ls_fieldDomainName = "date"
                    Case "time"
                        ls_fieldDomainName = "time"
                    Case Else
                        ls_fieldDomainName = ""
                End Select

                ' Add table column
                li_columnNo = syntaxFactory.AddTableColumn(ls_fieldDomainName, li_width, additionalColumn.FieldName, ls_computeSyntax)
                ls_tagText += " " + syntaxFactory.AddColumnEdit(li_columnNo, additionalColumn.FieldName, li_width)
                ' The header text object is named fieldname_t and shows the friendly name, or the
                ' field name when the friendly name is empty.
                ls_tagText += " " + syntaxFactory.AddColumnText(additionalColumn.FieldName + "_t", IIf(additionalColumn.FriendlyName = "", additionalColumn.FieldName, additionalColumn.FriendlyName))
                Dim ls_arguments() As String
                ' The text before the first dot names the table for the tag, so "orders.total"
                ' gives Tag='ps_mtu=dba.orders'. A definition with no dot is used whole.
                ls_arguments = Split(ls_computeSyntax, ".")
                ls_tag = ls_arguments(0)
                ls_tagText += " " + additionalColumn.FieldName + ".Tag='ps_mtu=dba." + ls_tag + "'"
            Next

            ' Set the DW syntax
            ls_syntax = syntaxFactory.GetSyntax
            ' Create replaces the store's definition with the rebuilt syntax. Modify must come
            ' after it, because the edits, texts and tags refer to the new columns.
            ds.Create(ls_syntax)
            ds.Modify(ls_tagText)

            ' Add the computed fields to the SQL select
            Dim ls_sql As String = ds.GetSqlSelect
            ' Line breaks are flattened so the " FROM " match can succeed. Replace is
            ' case-sensitive here and acts on every occurrence.
            ls_sql = Replace(ls_sql, vbCrLf, " ")
            ls_sql = Replace(ls_sql, " FROM ", ls_computedFields + " FROM ")
            ' Escape double and single quotes with a tilde (ascii code 126)
            ls_sql = Replace(ls_sql, """", "~""")
            ' The select is embedded in a single-quoted Modify argument, so quotes inside it must
            ' be tilde-escaped or the expression would end early.
            ls_sql = Replace(ls_sql, "'", "~'")
            ds.Modify("DataWindow.Table.Select='" + ls_sql + "'")

            ls_syntax = ds.Describe("DataWindow.Syntax")

            Return ds
        End Function

#End Region

#Region "Dispose methods"

        Protected Overrides Function GetNewInternalObject() As Object
            ' The factory wraps no internal object.
            Return Nothing
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The base class is disposed first, then the column table and installation object this
            ' factory created.
            MyBase.Dispose(disposing)

            If disposing Then
                If _dwAdditionalColumns IsNot Nothing Then
                    _dwAdditionalColumns.Dispose()
                    _dwAdditionalColumns = Nothing
                End If

                If _installation IsNot Nothing Then
                    _installation.Dispose()
                    _installation = Nothing
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
