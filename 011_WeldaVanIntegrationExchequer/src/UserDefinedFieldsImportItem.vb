' Copies user-defined column values from Exchequer toolkit objects into a CRM table and its
' companion extra table. Column mappings are read once from a mapping report and cached in
' `_fieldMappings` until `CleanupImport` clears them. Each mapping gives both the SQL column for
' the target query built in `GetNewReport` and the lower-cased source column that
' `LoadSourceFromExchequer` fills. That loader walks the Exchequer records with `GetFirst` and
' `GetNext`. For each mapping it finds the named property by reflection on the newest numbered
' interface type chosen by `FindMostRecentType`, then writes the value into the source report.
Imports WeldaVan.Database

''' <summary>
''' Handles copying column values from Exchequer records to CRM tables. 
''' </summary>
Public MustInherit Class UserDefinedFieldsImportItem(Of TExchequerObject)
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Logger section for the type-discovery and "Max Type Number" output written by
    ''' `FindMostRecentType`.
    ''' </summary>
    Private Const LOG_SECTION As String = "exchuserdefinedfields"

    ''' <summary>
    ''' Cache built on first use by `GetFieldMappings` and shared by every later call until
    ''' `CleanupImport` sets it back to Nothing.
    ''' </summary>
    Private _fieldMappings As System.Collections.Generic.List(Of FieldMapping)

    ''' <summary>
    ''' One configured mapping: `XtraField` is the source-report column name, `SqlField` is the
    ''' qualified column in the target SELECT, `ExchequerField` is the property read from the
    ''' toolkit object, and `PSCRMLookupField` is an optional lookup prefix.
    ''' </summary>
    Private Structure FieldMapping
        Private is_xtraField As String
        Private is_exchequerField As String
        Private is_pscrmLookupField As String
        Private is_sqlField As String

        Public ReadOnly Property XtraField() As String
            Get
                Return is_xtraField
            End Get
        End Property
        Public ReadOnly Property SqlField() As String
            Get
                Return is_sqlField
            End Get
        End Property
        Public ReadOnly Property ExchequerField() As String
            Get
                Return is_exchequerField
            End Get
        End Property
        Public ReadOnly Property PSCRMLookupField() As String
            Get
                Return is_pscrmLookupField
            End Get
        End Property

        Public Sub New(ByVal as_xtraField As String, _
                       ByVal as_sqlField As String, _
                       ByVal as_exchequerField As String, _
                       ByVal as_PSCRMLookupField As String)
            ' Each argument is trimmed here, so none of them may be Nothing.
            is_xtraField = as_xtraField.Trim
            is_sqlField = as_sqlField.Trim
            is_exchequerField = as_exchequerField.Trim
            is_pscrmLookupField = as_PSCRMLookupField.Trim
        End Sub
    End Structure

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)

        ' The key name "<table>_<pk>" matches the `XtraField` of the last mapping added in
        ' `GetFieldMappings`, so source and target rows pair up on the main table's primary key.
        Me.SetTargetPrimaryKeys(New String() {Me.TableName & "_" & GetCrmPrimaryKeyColumn()})
        MyBase.PerformCataloguePriorityChecks = False

        'always update
        MyBase.ImportProperties = WeldaVan.Import.ImportProperties.All - WeldaVan.Import.ImportProperties.NewRow
    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Each import item may have different columns on their mapping tables.
    ''' </summary>
    Protected Overridable Function GetConfigTableColumns() As System.Collections.Generic.List(Of String)
        Dim columns As New System.Collections.Generic.List(Of String)
        columns.Add(Me.MapToField)
        columns.Add(Me.ExchequerField)
        If Me.PscrmLookupField <> "" Then
            columns.Add(Me.PscrmLookupField)
        End If

        Return columns
    End Function

    Private Function GetFieldMappings() As System.Collections.Generic.List(Of FieldMapping)
        ' The lock makes sure only one caller builds the list and then publishes the finished list
        ' to the cache.
        SyncLock Me
            If _fieldMappings Is Nothing Then
                'This creates the data store that is used to build the mapping structures in the import logic
                Dim mappingFields = Me.GetConfigTableColumns()
                Dim xtraField, sqlField, psField As String
                Dim mappings As New System.Collections.Generic.List(Of FieldMapping)
                Dim tables As New System.Collections.Generic.List(Of String)

                ' Zero is used when there is no schedule item, and it is also the fallback key for
                ' mappings that are not tied to a schedule item.
                Dim scheduleItemId As Integer
                If Me.ScheduleItem IsNot Nothing Then
                    scheduleItemId = Me.ScheduleItem.ScheduleItemID
                Else
                    scheduleItemId = 0
                End If

                ' Mapping rows are asked for both the main table and the extra table.
                tables.Add(Me.TableName)
                tables.Add(Me.XtraTableName)

                'open the mapping usercode
                Using report = New WeldaVan.DataWindow.DataStore(Me.GetMappingsReport, ExchequerImportItem.GetLibraryLocation, Me.AppObject)

                    Dim retrieved As Integer = report.Retrieve(Me.OperatingCompany, tables.ToArray, scheduleItemId)
                    ' If the current schedule item has no mapping rows of its own, the
                    ' schedule-independent rows stored under id 0 are used instead.
                    If retrieved < 1 AndAlso scheduleItemId > 0 Then
                        retrieved = report.Retrieve(Me.OperatingCompany, tables.ToArray, 0)
                    End If

                    For row As Integer = 1 To retrieved
                        Dim psSourceTable = report.GetItem(row, Me.MapToTable)
                        psField = report.GetItem(row, Me.MapToField)

                        ' Example: table "customer" and column "region" give source column
                        ' "customer_region" and SQL column "customer.region".
                        xtraField = psSourceTable & "_" & psField
                        sqlField = psSourceTable & "." & psField

                        'Add a new import field mapping
                        mappings.Add(New FieldMapping(xtraField, sqlField, _
                                                      report.GetItem(row, Me.ExchequerField), Trim(report.GetItem(row, Me.PscrmLookupField))))
                    Next row

                    'add in the xtra primary key
                    xtraField = Me.XtraTableName & "_" & Me.GetCrmPrimaryKeyColumn
                    ' Two key mappings are always appended, one for the extra table and one for
                    ' the main table. Both read the Exchequer primary-key property, so every
                    ' source row carries its key under both names.
                    sqlField = Me.XtraTableName & "." & Me.GetCrmPrimaryKeyColumn
                    mappings.Add(New FieldMapping(xtraField, sqlField, Me.GetExchPrimaryKeyColumn, ""))
                    xtraField = Me.TableName & "_" & Me.GetCrmPrimaryKeyColumn
                    sqlField = Me.TableName & "." & Me.GetCrmPrimaryKeyColumn
                    mappings.Add(New FieldMapping(xtraField, sqlField, Me.GetExchPrimaryKeyColumn, ""))

                    _fieldMappings = mappings
                End Using
            End If
        End SyncLock
        Return _fieldMappings
    End Function

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        ' The source report has no operating-company columns and is not updateable. It only holds
        ' values loaded from Exchequer.
        Return GetNewReport(False, False)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        ' The target report also selects both operating-company columns and is set up for
        ' multi-table updates, so changes are written back to the main and extra tables.
        Return GetNewReport(True, True)
    End Function

    Protected Function GetReportColumns() As System.Collections.Generic.List(Of String)
        ' The SELECT column order follows the mapping order, with the two key columns last.
        Return GetFieldMappings.Select(Function(x) x.SqlField).ToList()
    End Function

    Protected Overridable Function GetNewReport(ByVal ab_includeOpco As Boolean, ByVal ab_updateable As Boolean) As WeldaVan.DataWindow.DataStore
        Dim opcowClause As WeldaVan.Database.WhereClause = New WeldaVan.Database.WhereClause(Me.OpCoColumnName, WeldaVan.Database.CriteriaMatchType.EqualTo, "'" & Me.OperatingCompany & "'")
        Dim newReport As WeldaVan.DataWindow.DataStore
        Dim SQL As String = "SELECT "

        ' Both tables' operating-company columns are selected so that each table's update can be
        ' keyed on them.
        If ab_includeOpco Then
            SQL &= Me.TableName & "." & Me.OpCoColumnName & ", "

            SQL &= Me.TableName & "_xtra." & Me.OpCoColumnName & ", "
        End If

        For Each field As String In Me.GetReportColumns()
            SQL &= field & ", "
        Next

        'finish the sql statement
        SQL = SQL.Substring(0, SQL.Length - 2)
        SQL &= " FROM dba." & Me.TableName & " JOIN dba." & Me.TableName & "_xtra ON "
        ' The two tables are joined on primary key and operating company, and the result is
        ' limited to the current operating company, with quotes doubled in that value.
        SQL &= Me.TableName & "." & Me.GetCrmPrimaryKeyColumn & " = " & Me.TableName & "_xtra." & Me.GetCrmPrimaryKeyColumn & " AND "
        SQL &= Me.TableName & "." & Me.OpCoColumnName & " = " & Me.TableName & "_xtra." & Me.OpCoColumnName & " AND "
        SQL &= Me.TableName & "." & Me.OpCoColumnName & "= '" & Replace(Me.OperatingCompany, "'", "''") & "'"

        newReport = DirectCast(Me.GetTargetDataStoreFactory, WeldaVan.DataWindow.DataStoreFactory).GenerateDataStoreBySql(SQL)

        If ab_updateable Then
            newReport.Table.PerformMultiTableUpdates = True
            ' Each table is registered for update with its own primary-key and operating-company
            ' columns as the row key.
            newReport.Table.MultiTableUpdateService.AddToUpdate(Me.TableName, {Me.TableName & "." & Me.GetCrmPrimaryKeyColumn, Me.TableName & "." & Me.OpCoColumnName})
            newReport.Table.MultiTableUpdateService.AddToUpdate(Me.TableName & "_xtra", {Me.TableName & "_xtra." & Me.GetCrmPrimaryKeyColumn, Me.TableName & "_xtra." & Me.OpCoColumnName})

        End If
        Return newReport
    End Function

    Protected Overrides Function LoadData() As Long
        Try
            Dim sql As String

            ' A resource SQL template is filled in with the table, operating-company column,
            ' primary-key column and company value before it is run.
            sql = My.Resources.Resources.SQL_USERDEFINEDFIELDS
            sql = sql.Replace("[TABLE_NAME]", Me.TableName)
            sql = sql.Replace("[OPCO_FIELD]", Me.OpCoColumnName)
            sql = sql.Replace("[PK_FIELD]", Me.GetCrmPrimaryKeyColumn)
            sql = sql.Replace("[OPCO_VALUE]", Me.OperatingCompany)

            Me.AppObject.GetConnectionFactory().GetConnectionManager.ExecuteNonQuery(sql)
        Catch ex As Exception
            Me.OnError(ex)
            Me.SetErrorLoading()
        End Try

        Return MyBase.LoadData()
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        'Populates SourceReport (DataStore) with records to be imported
        'from the Exchequer database. 
        '
        'Must Override in the Import Item

        'Method should return the number of rows populated.
        Dim li_curRow As Integer
        Dim li_ResultOK As Integer
        ' The newest numbered version of the generic object type is resolved once, before any
        ' records are read.
        Dim lo_type As Type = Me.FindMostRecentType(GetType(TExchequerObject))

        ' The two key mappings are always present, so fewer than three entries means no configured
        ' mapping rows were retrieved.
        If _fieldMappings.Count < 3 Then
            Me.OnMessage("The " & Me.GetTitle() & " import failed because there were no mappings configured.")
            Me.SetErrorLoading()
            Return 1
        End If

        Me.SourceReport.Reset()

        Dim mappings As System.Collections.Generic.List(Of FieldMapping)

        Dim currentObject = Me.GetNewExchequerObject

        Try
            mappings = Me.GetFieldMappings

            ' Toolkit calls return 0 on success, so the loop runs until `GetFirst` or `GetNext`
            ' returns anything else.
            li_ResultOK = currentObject.GetFirst

            Do While li_ResultOK = 0
                If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                    ' A stop request returns 1 at once, leaving any rows already inserted in the
                    ' source report.
                    Return 1
                End If

                If Not Me.CanProcessRow(currentObject) Then
                    ' Get next D record
                    li_ResultOK = currentObject.GetNext
                    Continue Do
                End If

                ' Progress is reported before the insert, so the count passed is the previous row
                ' number, which is 0 on the first record.
                Me.OnSourceRetrieved("Loading " & li_curRow)

                'Ensure that the progress bar has a maximum!
                Me.OnSourceRowRetrieved(li_curRow)

                ' `li_curRow` takes the number returned by `InsertRow`, and its last value is what
                ' the method returns.
                li_curRow = Me.SourceReport.InsertRow(0)
                For Each mapping As FieldMapping In mappings
                    ' When `CanProcessField` returns False, whatever the override placed in
                    ' `value` is written unchanged apart from trimming. The base override always
                    ' returns True.
                    Dim value As String = Nothing
                    If Me.CanProcessField(mapping.ExchequerField, currentObject, value) Then
                        'Look for most recent type
                        Dim selectedProperty As System.Reflection.PropertyInfo = Nothing

                        ' Depth-first search: the resolved type is tried first, and only if the
                        ' property is missing there are its interfaces pushed and searched.
                        ' Matching ignores case.
                        Dim currentTypes As New System.Collections.Generic.Stack(Of Type)
                        currentTypes.Push(lo_type)
                        While currentTypes.Count > 0 AndAlso selectedProperty Is Nothing
                            Dim t As Type = currentTypes.Pop
                            selectedProperty = t.GetProperty(mapping.ExchequerField, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                            If selectedProperty Is Nothing Then
                                For Each i As Type In t.GetInterfaces
                                    currentTypes.Push(i)
                                Next
                            End If
                        End While

                        If selectedProperty Is Nothing Then
                            Me.OnError(New Exception("Configuration error - The following Exchequer field not exist: " & mapping.ExchequerField))
                            ' An unknown Exchequer field is reported, and that cell is left unset
                            ' while the rest of the row continues.
                            Continue For
                        End If

                        Dim cashValue As Object = selectedProperty.GetValue(currentObject, Nothing)
                        ' A null property value becomes an empty string so that the `ToString`
                        ' calls below cannot fail.
                        If cashValue Is Nothing Then
                            cashValue = ""
                        End If

                        If String.IsNullOrEmpty(mapping.PSCRMLookupField) Then
                            'no lookup so just insert the value. 
                            value = cashValue.ToString
                        Else
                            'Format the "value" with key, so it can pass the validation when updating catalogue
                            Dim tmp As String = mapping.PSCRMLookupField.Trim
                            ' The lookup key is padded to at least six characters before the value
                            ' is appended. For example, "REG" and "North" give "REG   North".
                            If tmp.Length < 6 Then
                                tmp = tmp.PadRight(6)
                            End If
                            value = tmp & cashValue.ToString
                        End If
                    End If

                    ' The column name is lower-cased to match the source report columns. `Trim` of
                    ' Nothing yields an empty string.
                    Me.SourceReport.SetItem(li_curRow, LCase(mapping.XtraField), Trim(value))
                Next mapping
                'Move to next item
                li_ResultOK = currentObject.GetNext
            Loop

            Me.OnSourceEndRetrieved(li_curRow)
        Finally
            If (currentObject IsNot Nothing) Then
                ' The toolkit object is a COM object, so it is released explicitly even when the
                ' loop throws or returns early.
                Runtime.InteropServices.Marshal.FinalReleaseComObject(currentObject)
                currentObject = Nothing
            End If
            GC.Collect()
        End Try

        Return li_curRow
    End Function

    Protected Overridable Function CanProcessField(ByVal exchequerField As String, ByVal current As TExchequerObject, ByRef result As String) As Boolean
        Return True
    End Function
    Protected Overridable Function CanProcessRow(ByVal current As TExchequerObject) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Default upper limit on the numbered type suffix. Overrides can lower it for a given
    ''' Exchequer version.
    ''' </summary>
    Protected Overridable Function GetMaxTypeByVersion(ByVal versionNo As Integer) As Integer
        Return 99
    End Function
    ''' <summary>
    ''' Probes the same assembly for types named with a numeric suffix appended to the full name,
    ''' starting at 2, and keeps the last one found. The search stops at the first missing number or
    ''' when the number equals the maximum.
    ''' </summary>
    Private Function FindMostRecentType(ByVal ao_startType As System.Type) As Type
        Dim assembly As Reflection.Assembly = ao_startType.Assembly

        Dim lo_endType As Type = ao_startType
        Dim li_typeNum As Integer = 2
        Dim li_version As Integer
        Dim li_maxversion As Integer

        li_version = Me.GetExchVersion(Me.ExchequerToolkit)

        li_maxversion = Me.GetMaxTypeByVersion(li_version)
        Me.AppObject.GetLogger().WriteLine("Max Type Number: " & li_maxversion, LOG_SECTION)


        If Me.AppObject.GetLogger.IsLogSectionEnabled(LOG_SECTION) Then
            Me.AppObject.GetLogger().WriteLine("The following types exist on the assembly:", LOG_SECTION)
            For Each t As Type In assembly.GetTypes()
                Me.AppObject.GetLogger().WriteLine("Type Name: " & t.Name, LOG_SECTION)
            Next
        End If

        Me.AppObject.GetLogger().WriteLine("Find Most Recent Type, start type:= " & ao_startType.FullName, LOG_SECTION)
        Do
            ' Example: with T2 and T3 present but no T4, and a maximum of 99, T3 is returned. With
            ' a maximum of 2, T2 is returned.
            Dim startType = assembly.GetType(ao_startType.FullName & li_typeNum.ToString)
            If startType Is Nothing Then
                Exit Do
            End If
            Me.AppObject.GetLogger().WriteLine("Next Type, type:= " & startType.FullName, LOG_SECTION)
            lo_endType = startType
            ' The check is for equality only, so a maximum below 2 never stops the loop early, and
            ' the search runs until a type is missing.
            If li_maxversion = li_typeNum Then
                Me.AppObject.GetLogger().WriteLine("Max Version Detected", LOG_SECTION)
                Exit Do
            End If
            li_typeNum = li_typeNum + 1
        Loop
        Me.AppObject.GetLogger().WriteLine("Return Type, type:= " & lo_endType.FullName, LOG_SECTION)

        If Me.AppObject.GetLogger.IsLogSectionEnabled(LOG_SECTION) Then
            Me.AppObject.GetLogger().WriteLine("The following properties exist on the type:", LOG_SECTION)
            For Each p As System.Reflection.PropertyInfo In lo_endType.GetProperties()
                Me.AppObject.GetLogger().WriteLine("Name: " & p.Name, LOG_SECTION)
            Next
        End If

        ' If no numbered type exists, the start type itself is returned.
        Return lo_endType
    End Function

    Protected ReadOnly Property ReportTable() As String
        Get
            Return "int_udfmapping"
        End Get
    End Property
    ''' <summary>
    ''' The next four properties are the column names read from each mapping report row.
    ''' </summary>
    Protected ReadOnly Property MapToTable() As String
        Get
            Return "crmtablename"
        End Get
    End Property
    Protected ReadOnly Property MapToField() As String
        Get
            Return "crmcolumnname"
        End Get
    End Property
    Protected ReadOnly Property ExchequerField() As String
        Get
            Return "acccolumnname"
        End Get
    End Property
    Protected ReadOnly Property PscrmLookupField() As String
        Get
            Return "lookuplist"
        End Get
    End Property

    Protected MustOverride ReadOnly Property TableName() As String
    Protected MustOverride ReadOnly Property OpCoColumnName() As String
    Protected MustOverride ReadOnly Property XtraTableName() As String
    Protected MustOverride Function GetCrmPrimaryKeyColumn() As String
    Protected MustOverride Function GetExchPrimaryKeyColumn() As String

    Protected MustOverride Function GetMappingsReport() As String

    Protected MustOverride Function GetCrmField(ByVal ao_report As WeldaVan.DataWindow.DataStore, ByVal ai_row As Integer) As String
    Protected MustOverride Function GetNewExchequerObject() As Object
    Protected MustOverride Function FindFirstRecord(ByVal ao_object As TExchequerObject) As Integer

    Public Overrides Sub CleanupImport()
        ' Clearing the cache makes the next run read its mappings again.
        Me._fieldMappings = Nothing
        MyBase.CleanupImport()
    End Sub
End Class
