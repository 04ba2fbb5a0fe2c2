' Pulls user defined field values from an Access source and synchronises them into a CRM table and
' its "_xtra" companion for one operating company. Start builds the mapping report from the
' schedule, and the FieldMappings property lazily reads and filters it. Subclasses supply the
' table, key, opco and source SQL settings. Those settings drive the source query, with LEFT OUTER
' JOINs for mapped secondary tables, and the updatable target query over both CRM tables.
' MappingReport must be created before FieldMappings is first read, which Start does before
' calling the base import.
Imports WeldaVan.Database

''' <summary>
''' Abstract base class to implement User Defined Field Import functionality. Configures a regoster entry syncronizsation loosely based on the mappings that are
''' configured in CRM. The subclass needs to provide a listing of the AccessTables and it's primary key as well as any joins that need to take place. Once complete
''' it is fairly straightforward to catalogue and process according to standard dataware design.
''' </summary>
Public MustInherit Class AccessUDFImportItem
    Inherits AccessImportItem

    Private Const LOG_SECTION As String = "accessudfimportitem"

    ''' <summary>
    ''' Created in Start from the schedule's UDF mapping SQL; FieldMappings reads and caches its
    ''' rows on first use.
    ''' </summary>
    Protected MappingReport As DataWindow.DataStore


    Protected MustOverride ReadOnly Property TableName As String
    Protected MustOverride ReadOnly Property OpCoColumnName As String
    Protected MustOverride ReadOnly Property CrmPrimaryKeyColumn As String
    Protected MustOverride ReadOnly Property AccPrimaryKeyColumn As String
    Protected MustOverride ReadOnly Property SourceReportSql As String
    Protected MustOverride ReadOnly Property AccTables As Dictionary(Of String, String)

    Protected Overridable ReadOnly Property CrmCustomSortColumn As String
        Get
            Return Nothing
        End Get
    End Property

    Protected Overridable ReadOnly Property AccCustomSortColumn As String
        Get
            Return Nothing
        End Get
    End Property

    Protected Overridable ReadOnly Property AccAdditionalTables As String()
        Get
            Return {}
        End Get
    End Property

    Protected Overridable ReadOnly Property DataTableArgs As List(Of SqlArgument)
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Cache behind FieldMappings; Start sets it back to Nothing so each run reads the mappings
    ''' again.
    ''' </summary>
    Private _fieldMappings As FieldMapping()

    Protected Overridable ReadOnly Property FieldMappings As FieldMapping()
        Get
            ' Only the first read after Start retrieves the report; later reads return the cached,
            ' filtered array.
            If _fieldMappings Is Nothing Then
                Dim count As Integer = MappingReport.Retrieve
                AppObject.GetLogger.WriteLine("Mappings Report Retrieve:" & count, LOG_SECTION)

                ' RowCount - 1 gives a zero-length array when no mappings come back, so an empty
                ' result still produces an empty array rather than Nothing.
                ReDim _fieldMappings(MappingReport.RowCount - 1)
                ' DataStore rows are 1-based, so row i fills array slot i - 1.
                For i = 1 To MappingReport.RowCount
                    _fieldMappings(i - 1) = New FieldMapping(MappingReport.GetItem(i, "crmtablename"),
                                                             MappingReport.GetItem(i, "crmcolumnname"),
                                                             MappingReport.GetItem(i, "acctablename"),
                                                             MappingReport.GetItem(i, "acccolumnname")) With {
                        .AliasAccFieldAsCrmName = True
                    }
                    AppObject.GetLogger.WriteLine("Add new mapping: " & _fieldMappings(i - 1).ToString, LOG_SECTION)
                Next

                ' Keeps a mapping only if its Access table name ends with one of the AccTables
                ' keys or AccAdditionalTables entries, ignoring case. For example, "dbo.Orders"
                ' matches the key "Orders", while a mapping for an unlisted table is dropped.
                _fieldMappings = _fieldMappings.Where(Function(f) AccTables.Any(Function(t) f.AccTableName.EndsWith(t.Key, StringComparison.InvariantCultureIgnoreCase)) _
                    OrElse AccAdditionalTables.Any(Function(t) f.AccTableName.EndsWith(t, StringComparison.InvariantCultureIgnoreCase))).ToArray

                AppObject.GetLogger.WriteLine("Field Mappings after restrictions: " & _fieldMappings.Count, LOG_SECTION)

            End If
            Return _fieldMappings
        End Get
    End Property

    Public Sub New(appObject As App, ao_connectionModule As ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)

        Me.PerformCataloguePriorityChecks = False

        ' Picks the target key column. If CrmCustomSortColumn is "x.ref AS sortref", the key is
        ' the alias "sortref". Without " AS ", it is AccCustomSortColumn if set, otherwise the CRM
        ' expression itself. With no custom sort, it is CrmPrimaryKeyColumn.
        Dim tatgetSortColumn As String
        If CrmCustomSortColumn IsNot Nothing Then
            Dim asIndex As Integer = CrmCustomSortColumn.IndexOf(" AS ", StringComparison.InvariantCultureIgnoreCase)
            If asIndex > 0 Then
                tatgetSortColumn = CrmCustomSortColumn.Substring(asIndex + 4).Trim
            Else
                tatgetSortColumn = If(AccCustomSortColumn, CrmCustomSortColumn)
            End If
        Else
            tatgetSortColumn = CrmPrimaryKeyColumn
        End If

        SetTargetPrimaryKeys({tatgetSortColumn})
        ' The source key mirrors the target choice: the Access custom sort column when one is
        ' given, otherwise the Access primary key.
        SetSourcePrimaryKeys({If(AccCustomSortColumn, AccPrimaryKeyColumn)})
        ' AllowDelete lets the import remove target rows that no longer appear in the source.
        ImportProperties = Import.ImportProperties.AllowDelete
    End Sub

    ''' <summary>
    ''' Expands the {TABLE_JOINS} placeholder in SourceReportSql. The first AccTables entry is the
    ''' main table. For AccTables {"Orders":"OrderID","Extras":"OrderRef"} with a mapping on Extras,
    ''' this yields "LEFT OUTER JOIN Extras ON Orders.OrderID = Extras.OrderRef".
    ''' </summary>
    Protected Function GetSourceSqlWithJoins() As String

        Dim sql As String = SourceReportSql

        ' Mappings whose table is not an exact key, ignoring case, get a default pair with a
        ' Nothing value and are dropped by the Where. Distinct makes each join table appear once
        ' however many fields map to it.
        Dim joinTables = FieldMappings.
            Select(Function(m) AccTables.FirstOrDefault(Function(t) t.Key.Equals(m.AccTableName, StringComparison.InvariantCultureIgnoreCase))).
            Distinct().
            Where(Function(k) k.Value IsNot Nothing AndAlso Not k.Key.Equals(AccTables.Keys(0)))

        Dim joins As String = ""

        If joinTables.Count > 0 Then
            Dim mainTable As String = AccTables.Keys(0)
            mainTable &= "." & AccTables(mainTable)

            For Each kvp In joinTables
                joins &= "LEFT OUTER JOIN " & kvp.Key & " ON " & mainTable & " = " & kvp.Key & "." & kvp.Value & System.Environment.NewLine
            Next
        End If

        ' When no join is needed the placeholder is replaced with an empty string, so the SQL
        ' still runs.
        sql = sql.Replace("{TABLE_JOINS}", joins)

        Return sql
    End Function

    Public Overrides Sub Start()
        _fieldMappings = Nothing

        ' Substitutes the schedule id, CRM table and "_xtra" table into the mapping query before
        ' generating MappingReport.
        Using dsetfactory As New DataWindow.DataStoreFactory(AppObject)
            Dim mappingSql As String = My.Resources.GetScheduleUDFMappingsSQL.
                Replace("{SCHEDULEID}", ScheduleItem.ScheduleItemID).
                Replace("{TABLE}", TableName).
                Replace("{XTRA_TABLE}", TableName & "_xtra")
            AppObject.GetLogger.WriteLine("Mappings SQL: " & mappingSql, LOG_SECTION)
            MappingReport = dsetfactory.GenerateDataStoreBySql(mappingSql)

            ' Reading FieldMappings here triggers the retrieve. With no usable mappings the import
            ' reports a message and returns before the base Start.
            If FieldMappings.Length = 0 Then
                OnMessage("No " & GetTitle() & " mappings set up")
                Exit Sub
            End If
        End Using

        MyBase.Start()
    End Sub

    Protected Overrides ReadOnly Property LoadDataAsynchronously As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function GetSourceArgs() As Object()
        ' Yields the argument values in DataTableArgs order, or an empty array when there are
        ' none.
        Return If(DataTableArgs, New List(Of SqlArgument)).Select(Function(a) a.Value).ToArray
    End Function

    ''' <summary>
    ''' Runs the user defined field preparation SQL against CRM for this table and opco. A failure
    ''' is logged and marked as a loading error, but base loading still runs.
    ''' </summary>
    Protected Overrides Function LoadData() As Long
        Try
            Dim dataPrepSql As String = My.Resources.SQL_USERDEFINEDFIELDS
            dataPrepSql = dataPrepSql.Replace("[TABLE_NAME]", TableName)
            dataPrepSql = dataPrepSql.Replace("[OPCO_FIELD]", OpCoColumnName)
            dataPrepSql = dataPrepSql.Replace("[PK_FIELD]", CrmPrimaryKeyColumn)
            dataPrepSql = dataPrepSql.Replace("[OPCO_VALUE]", OperatingCompany)

            'Delete/Insert or update into CRM tables
            AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(dataPrepSql)
        Catch ex As Exception
            OnError(ex)
            SetErrorLoading()
        End Try

        Return MyBase.LoadData()

    End Function

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        'Grab Lines
        Dim sql As String = "SELECT (" & AccPrimaryKeyColumn & ") as " & TableName & "_" & CrmPrimaryKeyColumn & ", " _
            & String.Join(", ", GetSourceReportColumns()) & " " _
            & GetSourceSqlWithJoins()

        Return GetNewAccessReport(sql)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Return GetNewCRMReport(True, True)
    End Function

    Protected Function GetTargetReportColumns() As String()
        Return FieldMappings.Select(Function(x) CStr(x.CrmSqlField)).ToArray
    End Function

    Protected Function GetSourceReportColumns() As String()
        Return FieldMappings.Select(Function(x) CStr(x.AccSqlField)).ToArray
    End Function

    Protected Overridable Function GetNewAccessReport(as_sql As String) As DataWindow.DataStore

        Using conn As New AccessConnection(OperatingCompany, SourceConnectionModule, AppObject, AppObject.GetConnectionFactory())
            Using dsetFactory As New Import.DataStoreFactory(AppObject)
                ' With arguments, the report syntax is generated against the Access connection and
                ' each argument is declared as a string retrieval argument. Each quoted "{Name}"
                ' placeholder becomes a ":Name" bind reference, filled later from GetSourceArgs.
                If DataTableArgs IsNot Nothing AndAlso DataTableArgs.Count > 0 Then
                    Dim repSyntax As String = dsetFactory.GenerateDataStoreSyntaxBySQL(as_sql, conn)
                    repSyntax = dsetFactory.SetRetrievalArguments(repSyntax, DataTableArgs.Select(Function(arg) New KeyValuePair(Of String, String)(arg.Name, "string")).ToList)
                    For Each arg As SqlArgument In DataTableArgs
                        repSyntax = repSyntax.Replace("'{" & arg.Name & "}'", ":" & arg.Name)
                    Next
                    Dim repResult As New DataWindow.DataStore(AppObject)
                    repResult.Create(repSyntax)
                    Return repResult
                Else
                    ' Without arguments the report is generated directly from the SQL after
                    ' connecting a transaction.
                    Dim trans As New Transaction(AppObject)
                    conn.Connect(trans)
                    Return dsetFactory.GenerateDataStoreBySql(as_sql)
                End If

            End Using
        End Using

    End Function

    Protected Overridable Function GetNewCRMReport(ab_includeOpco As Boolean, ab_updateable As Boolean) As DataWindow.DataStore

        Dim opcoClause As New WhereClause(OpCoColumnName, CriteriaMatchType.Equal, "'" & OperatingCompany & "'")

        Dim sql As String = "SELECT "

        ' Both tables' opco columns are selected so each can be keyed in the multi-table update
        ' below.
        If ab_includeOpco Then
            sql &= TableName & "." & OpCoColumnName & ", "
            sql &= TableName & "_xtra." & OpCoColumnName & ", "
        End If


        ' A key given with " as " is used verbatim, for example an expression with its own alias.
        ' Otherwise it is qualified with the table name.
        If CrmPrimaryKeyColumn.IndexOf(" as ", System.StringComparison.InvariantCultureIgnoreCase) > -1 Then
            sql &= CrmPrimaryKeyColumn & ", "
        Else
            sql &= TableName & "." & CrmPrimaryKeyColumn & ", "
        End If

        sql &= TableName & "_xtra." & CrmPrimaryKeyColumn & ", "

        If CrmCustomSortColumn IsNot Nothing Then
            If CrmCustomSortColumn.IndexOf(" AS ", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                sql &= CrmCustomSortColumn & ", "
            Else
                ' An unaliased CRM sort column is aliased to AccCustomSortColumn, matching the
                ' target key the constructor chose in that case.
                sql &= CrmCustomSortColumn & " as " & AccCustomSortColumn & ", "
            End If
        End If


        sql &= String.Join(",", GetTargetReportColumns)

        ' Joins the table to its "_xtra" companion on both key and opco, then restricts to this
        ' opco. Single quotes in the opco value are doubled.
        sql &= " FROM dba." & TableName & " JOIN dba." & TableName & "_xtra ON "
        sql &= TableName & "." & CrmPrimaryKeyColumn & " = " & TableName & "_xtra." & CrmPrimaryKeyColumn & " AND "
        sql &= TableName & "." & OpCoColumnName & " = " & TableName & "_xtra." & OpCoColumnName & " AND "
        sql &= TableName & "." & OpCoColumnName & "= '" & If(OperatingCompany, "").Replace("'", "''") & "'"

        Dim ld_targetReport As DataWindow.DataStore

        Using dsetFactory As New DataWindow.DataStoreFactory(AppObject)
            ld_targetReport = dsetFactory.GenerateDataStoreBySql(sql)
        End Using

        ' Registers both tables for multi-table update, each keyed by its table_column key and
        ' opco columns, so saving writes back to each table separately.
        If ab_updateable Then
            ld_targetReport.Table.PerformMultiTableUpdates = True
            ld_targetReport.Table.MultiTableUpdateService.AddToUpdate(TableName, {TableName & "_" & CrmPrimaryKeyColumn, TableName & "_" & OpCoColumnName})
            ld_targetReport.Table.MultiTableUpdateService.AddToUpdate(TableName & "_xtra", {TableName & "_xtra_" & CrmPrimaryKeyColumn, TableName & "_xtra_" & OpCoColumnName})

        End If

        Return ld_targetReport

    End Function
End Class
