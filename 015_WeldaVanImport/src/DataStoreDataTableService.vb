' Turns the SQL behind a DataWindow DataStore into an ODBC query, runs it in fixed-size pages and
' stores each page as an XML file inside a zip, then loads those files back into the same
' DataStore one block at a time. The sort-merge overloads rewrite the ORDER BY from a sort list,
' and RetrieveIntoBlocks uses them before it substitutes retrieval arguments. RetrieveIntoBlocks
' returns the zip entry names, schema first. RetrieveUsingBlock needs that schema entry plus one
' block entry, given with the same zip name and prefix. Every method shares the DataStore, a
' lazily made DataStoreFactory and a lazily made Compression.
Imports WeldaVan.Integration

Public Class DataStoreDataTableService
    Implements IDisposable

    ''' <summary>
    ''' Supplied by the caller; every method reads from it or appends to it. Dispose leaves it
    ''' alone, so the caller keeps ownership.
    ''' </summary>
    Private _dataStore As DataWindow.DataStore
    Private _dataStoreFactory As DataStoreFactory
    Private io_compression As Integration.Compression

    Private disposedValue As Boolean

    Public Sub New(ByVal dataStore As DataWindow.DataStore)
        Me._dataStore = dataStore
    End Sub

    ''' <summary>
    ''' Creates the Compression helper on first use from the DataStore's app object and reuses it
    ''' afterwards; Dispose releases it.
    ''' </summary>
    Protected Function GetCompression() As Integration.Compression

        If Me.io_compression Is Nothing Then
            Me.io_compression = New Integration.Compression(Me._dataStore.GetAppObject())
        End If
        Return Me.io_compression

    End Function


    ''' <summary>
    ''' Follows the same lazy pattern as GetCompression; the factory does the SQL conversion, sort
    ''' reading and ORDER BY replacement used below.
    ''' </summary>
    Private Function GetDataStoreFactory() As DataStoreFactory
        If Me._dataStoreFactory Is Nothing Then
            Me._dataStoreFactory = New DataStoreFactory()
        End If
        Return Me._dataStoreFactory
    End Function

    '********************************************************************
    '   Description : Gets the SQL off the dw and merges any sorting from
    '               : the datawindow into the SQL.
    '********************************************************************
    Public Function GetSqlWithDataWindowSortMergedIntoSql() As String
        ' Chains through the one-argument overload, which reads the DataStore's current DataWindow
        ' sort, to the two-argument overload that renders it.
        Return Me.GetSqlWithDataWindowSortMergedIntoSql(Me._dataStore.GetSqlSelect)
    End Function


    '********************************************************************
    '   Description : Gets the SQL off the dw and merges any sorting from
    '               : the datawindow into the SQL.
    '********************************************************************
    Public Function GetSqlWithDataWindowSortMergedIntoSql(ByVal as_sql As String) As String
        ' The factory reads the DataStore's sort, and that sort becomes the list the overload
        ' below renders.
        Return Me.GetSqlWithDataWindowSortMergedIntoSql(as_sql, Me.GetDataStoreFactory().GetDataWindowSort(Me._dataStore))
    End Function

    '********************************************************************
    '   Description : Gets the SQL off the dw and merges any sorting from
    '               : the datawindow into the SQL.
    '********************************************************************
    Public Function GetSqlWithDataWindowSortMergedIntoSql(ByVal as_sql As String, ByVal ao_sort As List(Of Database.SortSetting)) As String
        Dim ls_sort As String = ""
        Dim ls_dbName As String
        Dim ls_columnName() As String
        Dim ls_sqlSortCommand As String
        Dim ls_convertedSql As String
        Dim lo_sort As List(Of Database.SortSetting) = ao_sort

        ' With an empty sort list the result is as_sql unchanged.
        If lo_sort.Count > 0 Then
            ' Builds the ORDER BY text one entry at a time, each entry prefixed with a comma and
            ' space. For example, a column whose DBName is customer.name sorted ascending, then an
            ' unknown column qty sorted descending, gives ", "customer"."name" ASC, qty DESC"
            ' before the leading separator is cut.
            For Each lo_sortitem As Database.SortSetting In lo_sort
                Try
                    ' Sort entries name DataWindow columns. The column's DBName is preferred, and
                    ' a name with no matching column control falls into the catch and is used as
                    ' written.
                    ls_dbName = Me._dataStore.GetControlObject(Of DataWindow.DWColumn)(lo_sortitem.ColumnName).DBName
                Catch ex As System.Collections.Generic.KeyNotFoundException
                    ls_dbName = lo_sortitem.ColumnName
                End Try

                ' A qualified name is split on dots and each part is double-quoted; only elements
                ' 0 and 1 of the split are used.
                If ls_dbName.Contains(".") Then
                    ls_columnName = Split(ls_dbName, ".")
                    ls_sqlSortCommand = """" + ls_columnName(0) + """.""" + ls_columnName(1) + """"
                Else
                    ls_sqlSortCommand = If(ls_dbName, "")
                End If

                ' A non-default SortKey wraps the expression as SORTKEY(expr, n), where n is the
                ' enum's integer value; the default key leaves the expression bare.
                If lo_sortitem.SortKey <> Database.SortKey.DEFAULT Then
                    ls_sqlSortCommand = "SORTKEY(" + ls_sqlSortCommand + ", " & CInt(lo_sortitem.SortKey) & ")"
                End If
                ls_sort = ls_sort + ", " + ls_sqlSortCommand + " "

                If lo_sortitem.Direction = Database.SortDirection.ASC Then
                    ls_sort = ls_sort + "ASC"
                Else
                    ls_sort = ls_sort + "DESC"
                End If
            Next

            ' Drops the leading comma and space added by the first entry; the Count check above
            ' guarantees at least one entry exists.
            ls_sort = ls_sort.Substring(2)
            ls_convertedSql = as_sql

            ' The factory replaces the statement's ORDER BY with the list built above.
            ls_convertedSql = Me.GetDataStoreFactory.ChangeOrderByInSqlStatement(ls_convertedSql, ls_sort)

            Return ls_convertedSql
        Else
            Return as_sql
        End If
    End Function

    '********************************************************************
    '   Description : Basically, retrieves the dw into multiple compressed
    '               : xml files and adds them to a zip file.
    '********************************************************************
    Public Function RetrieveIntoBlocks(ByVal ai_blockSize As Integer, ByVal as_zipFileName As String, ByRef as_fileNamePrefix As String, ByVal ao_sortColumns As List(Of Database.SortSetting), ParamArray args() As Object) As List(Of String)

        Dim li_i As Integer
        Dim lo_queryParameters As New Dictionary(Of String, String)
        Dim ls_parameterValue As String
        Dim ls_sql As String
        Dim lo_table As DataTable
        Dim li_page As Integer
        Dim lb_continue As Boolean
        Dim lo_connection As Odbc.OdbcConnection
        Dim lo_command As Odbc.OdbcCommand
        Dim lo_adapter As Odbc.OdbcDataAdapter
        Dim lo_dwTemp As DataWindow.DataStore
        Dim ls_currentFileName As String
        Dim lo_fileNames As New List(Of String)
        Dim lo_retrievalArguments As List(Of KeyValuePair(Of String, String))
        Dim lo_dw As DataWindow.DataStore = Me._dataStore

        ' The DataWindow select is converted to plain SQL, the sort is merged in, and the whole
        ' statement is lowercased before arguments are substituted. As a result, argument values
        ' keep their case, but placeholder names are matched against lowercase text.
        ls_sql = Me.GetDataStoreFactory.ConvertPowerBuilderSelectToSql(lo_dw)
        ls_sql = Me.GetSqlWithDataWindowSortMergedIntoSql(ls_sql, ao_sortColumns).ToLower
        lo_retrievalArguments = Me.GetDataStoreFactory.GetRetrievalArgumentsDefinition(lo_dw)

        ' Arguments match the retrieval-argument definitions by position. Supplying fewer than
        ' required throws before any connection is taken, and extra arguments are ignored.
        If args.Count < lo_retrievalArguments.Count Then
            Throw New ArgumentException("The select statement requires " & lo_retrievalArguments.Count & " arguments however only " & args.Count & " were provided.")
        End If

        For Each lo_retrievalArgument As KeyValuePair(Of String, String) In lo_retrievalArguments
            ls_parameterValue = CStr(args(li_i))

            ' String and date arguments are quoted with embedded apostrophes doubled, so it's
            ' becomes 'it''s'. Every other type is inserted unquoted as its CStr text.
            Select Case lo_retrievalArgument.Value.ToLower
                Case "string", "date"
                    ls_parameterValue = "'" + Replace(ls_parameterValue, "'", "''") + "'"
            End Select

            lo_queryParameters.Add(lo_retrievalArgument.Key, ls_parameterValue)
            li_i = li_i + 1
        Next

        ' Uses plain case-sensitive text replacement, so every occurrence of :name in the
        ' statement text is replaced by the prepared value.
        For Each lo_item As KeyValuePair(Of String, String) In lo_queryParameters
            ls_sql = ls_sql.Replace(":" + lo_item.Key, lo_item.Value)
        Next

        lo_connection = Nothing
        lo_command = Nothing
        lo_adapter = Nothing

        Try
            ' The connection comes from the DataStore's connection manager and must be an ODBC
            ' connection for the cast. It is handed back in the outer Finally whether or not the
            ' paging succeeds.
            lo_connection = CType(Me._dataStore.GetConnectionManager().GetConnectionAndSetInUse(False), Odbc.OdbcConnection)
            lo_command = lo_connection.CreateCommand()
            lo_command.CommandText = ls_sql
            lo_adapter = New Odbc.OdbcDataAdapter(lo_command)

            lo_dwTemp = New DataWindow.DataStore()

            Try
                lo_dwTemp.Create(lo_dw.Syntax)
                lb_continue = True
                li_page = 0

                ' Pages through the result with Fill(start, max). For example, a block size of 100
                ' and 250 rows yields xmlschema.xml, 100.xml, 200.xml and 300.xml. A result that
                ' is an exact multiple of the block size ends on an empty fill rather than a short
                ' one, and an empty result writes nothing and returns an empty list.
                While lb_continue
                    lo_table = New DataTable("datatable")
                    Try
                        lo_adapter.Fill(li_page, ai_blockSize, lo_table)

                        If lo_table.Rows.Count = 0 Then
                            Exit While
                        End If

                        ' The schema is written once, from the first non-empty block, so
                        ' RetrieveUsingBlock can rebuild the column types for every block.
                        If li_page = 0 Then
                            ls_currentFileName = "xmlschema.xml"
                            lo_fileNames.Add(ls_currentFileName)
                            Using lo_ms As New IO.MemoryStream
                                lo_table.WriteXmlSchema(lo_ms)
                                Me.GetCompression().AddFileToZip(as_zipFileName, as_fileNamePrefix + ls_currentFileName, lo_ms)
                            End Using
                        End If

                        ' The offset advances before the name is formed, which is why each block
                        ' file is named by the offset just past its last row.
                        li_page = li_page + ai_blockSize

                        ' A block shorter than the block size means the result is exhausted, so no
                        ' further fill is attempted.
                        If lo_table.Rows.Count < ai_blockSize Then
                            lb_continue = False
                        End If

                        ls_currentFileName = li_page & ".xml"
                        lo_fileNames.Add(ls_currentFileName)

                        Using lo_ms As New IO.MemoryStream
                            lo_table.WriteXml(lo_ms)
                            Me.GetCompression().AddFileToZip(as_zipFileName, as_fileNamePrefix + ls_currentFileName, lo_ms)
                        End Using

                    Finally
                        If lo_table IsNot Nothing Then
                            lo_table.Dispose()
                        End If
                    End Try

                    GC.Collect()
                End While
            Finally
                If lo_dwTemp IsNot Nothing Then
                    lo_dwTemp.Dispose()
                End If
            End Try

        Finally
            ' The connection goes back to the DataStore's manager first; the adapter and command
            ' are disposed after it.
            If Me._dataStore IsNot Nothing Then
                Me._dataStore.GetConnectionManager().ReleaseConnection(lo_connection)
            End If

            If lo_adapter IsNot Nothing Then
                lo_adapter.Dispose()
                lo_adapter = Nothing
            End If

            If lo_command IsNot Nothing Then
                lo_command.Dispose()
                lo_command = Nothing
            End If
        End Try

        GC.Collect()

        Return lo_fileNames
    End Function

    ''' <summary>
    ''' Loads one block written by RetrieveIntoBlocks and appends its rows to the DataStore.
    ''' as_schemaFile is the schema entry and as_blockFileName one of the other returned names,
    ''' under the same zip and prefix. Returns the block's row count; a count of zero leaves the
    ''' DataStore untouched.
    ''' </summary>
    Public Function RetrieveUsingBlock(ByVal as_zipFileName As String, ByRef as_fileNamePrefix As String, ByVal as_schemaFile As String, ByVal as_blockFileName As String) As Long
        Using lo_table As New DataTable("datatable")
            Using lo_dwTemp As New DataWindow.DataStore
                Dim ll_rows As Long
                Dim ll_lastRowCounter As Integer

                ' A scratch DataStore built from the same syntax receives the block, so the rows
                ' are laid out exactly like the target's before copying.
                lo_dwTemp.Create(Me._dataStore.Syntax)

                ' The schema must be read before the data so the XML rows load with the stored
                ' column types.
                Using lo_stream As IO.Stream = Me.GetCompression().GetFileFromZip(as_zipFileName, (as_fileNamePrefix + as_schemaFile))
                    lo_table.ReadXmlSchema(lo_stream)
                End Using

                Using lo_stream As IO.Stream = Me.GetCompression().GetFileFromZip(as_zipFileName, (as_fileNamePrefix + as_blockFileName))
                    lo_table.ReadXml(lo_stream)
                End Using

                lo_dwTemp.SetSort("")
                lo_dwTemp.Sort()

                ll_rows = lo_dwTemp.RetrieveByDataTable(lo_table)

                If ll_rows > 0 Then
                    ' New rows go after the last existing row; with 40 rows already loaded the
                    ' insert position is 41, so blocks accumulate in the order they are loaded.
                    ll_lastRowCounter = Me._dataStore.RowCount + 1

                    If ll_lastRowCounter = 0 Then
                        ll_lastRowCounter = 1
                    End If
                    lo_dwTemp.RowsCopy(1, CInt(ll_rows), Sybase.DataWindow.DataBuffer.Primary, Me._dataStore, ll_lastRowCounter, Sybase.DataWindow.DataBuffer.Primary)

                    ' Resets the update flags on the whole DataStore, so neither the loaded rows
                    ' nor earlier edits are seen as pending changes afterwards.
                    Me._dataStore.ResetUpdateStatus()
                End If
                Return ll_rows
            End Using
        End Using
    End Function


#Region "IDisposable Support"

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases only the lazily created factory and compression helper; the DataStore stays
        ' with the caller, and repeated calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                If Me._dataStoreFactory IsNot Nothing Then
                    Me._dataStoreFactory.Dispose()
                    Me._dataStoreFactory = Nothing
                End If

                If Me.io_compression IsNot Nothing Then
                    Me.io_compression.Dispose()
                    Me.io_compression = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
