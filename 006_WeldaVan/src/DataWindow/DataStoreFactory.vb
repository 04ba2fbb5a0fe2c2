Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports Sybase.DataWindow
Imports WeldaVan.ErrorHandler
Imports WeldaVan.Configuration
Imports Id3.Debug
Imports WeldaVan.Utility
Imports WeldaVan.Utility.ExceptionExtensions
Imports Id3.Static

Namespace DataWindow
''' <summary>
''' Builds DataStores and their syntax from SQL or table metadata, and adjusts keys, updatability,
''' defaults, sorting, arguments and company-code filtering.
''' </summary>
<LogSection()> _
Public Class DataStoreFactory
    Inherits BaseObject
    Private Const LOG_SECTION As String = "datastorefactory"

#Region "Class Level Properties"

    Private _connectionFactory As ConnectionFactory


#End Region

#Region "Public Constructors"

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        Me.New(appObject, appObject.GetConnectionFactory())
    End Sub

    Public Sub New(appObject As App, connectionFactory As ConnectionFactory)
        MyBase.New(appObject)
        Me._connectionFactory = connectionFactory
    End Sub
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Uses the "SYSTEM" connection manager.
    ''' </summary>
    Public Function GenerateDataStoreBySql(ByVal sql As String) As DataStore
        Return GenerateDataStoreBySql(sql, Me._connectionFactory.GetConnectionManager("SYSTEM"))
    End Function

    ''' <summary>
    ''' Generates a DataStore from a SQL statement.
    ''' </summary>
    ''' <param name="sql">The Sql select statement</param>
    ''' <param name="connectionManager">The ConnectionManager object to open a DataStore against</param>
    ''' <returns>A DataStore created from the Datawindow syntax represented by the specified SQL statement</returns>
    Public Function GenerateDataStoreBySql(ByVal sql As String, ByVal connectionManager As ConnectionManager) As DataStore
        Return GenerateDataStoreBySql(sql, connectionManager, DataWindowStyle.TabularForm)
    End Function

    Public Function GenerateDataStoreBySql(sql As String, connectionManager As Database.ConnectionManager, dataWindowStyle As DataWindowStyle) As DataStore
        ' The DataStore is created from SQL-generated syntax using the retrying generator below.
        Dim dataStoreObject As DataStore = New DataStore(Me.AppObject)
        Dim dataStoreSyntax As String = GenerateDataStoreSyntaxBySQL(sql, connectionManager, dataWindowStyle)

        dataStoreObject.Create(dataStoreSyntax)

        Return dataStoreObject
    End Function

    ''' <summary>
    ''' Generates the Syntax of a DataWindoww object from a SQL statement.
    ''' </summary>
    ''' <param name="sql">The Sql select statement</param>
    ''' <returns>The PowerBuilder syntax of the Datawindow object represented by the specified SQL statement</returns>
    Public Function GenerateDataStoreSyntaxBySQL(ByVal sql As String) As String
        Return GenerateDataStoreSyntaxBySQL(sql, Me._connectionFactory.GetConnectionManager("SYSTEM"))
    End Function

    ''' <summary>
    ''' Generates the Syntax of a DataWindoww object from a SQL statement.
    ''' </summary>
    ''' <param name="sql">The Sql select statement</param>
    ''' <returns>The PowerBuilder syntax of the Datawindow object represented by the specified SQL statement</returns>
    Public Function GenerateDataStoreSyntaxBySQL(ByVal sql As String, ByVal connectionManager As ConnectionManager) As String
        Return GenerateDataStoreSyntaxBySQL(sql, connectionManager, DataWindowStyle.TabularForm)
    End Function

    Public Function GenerateDataStoreSyntaxBySQL(sql As String, connectionManager As Database.ConnectionManager, dataWindowStyle As DataWindowStyle) As String
        ' The transaction is marked in use before the loop. Every caught path that gives it up
        ' clears InUse so it can be handed out again.
        Dim transaction As Database.Transaction = connectionManager.GetAvailableTransactionAndSetInUse()
        Dim retry As Integer
        Dim powerBuilderReportSyntax As String
        Me.AppObject.GetLogger().WriteLine("GenerateReportSyntaxBySQL, as_sql: " + sql, LOG_SECTION)
        Me.AppObject.GetLogger().WriteLine("GenerateReportSyntaxBySQL, ao_type: " & CInt(dataWindowStyle), LOG_SECTION)
        For retry = 1 To 5
            Try
                If Not transaction Is Nothing Then
                    Me.AppObject.GetLogger().WriteLine("GenerateReportSyntaxBySQL, transaction is connected: " & transaction.IsConnected, LOG_SECTION)
                    Me.AppObject.GetLogger().WriteLine("GenerateReportSyntaxBySQL, transaction connection died: " & transaction.ConnectionDied, LOG_SECTION)
                Else
                    Me.AppObject.GetLogger().WriteLine("GenerateReportSyntaxBySQL,About to generate with a null transaction object", LOG_SECTION)
                End If
                powerBuilderReportSyntax = DataWindowSyntaxGenerator.DataWindowSyntaxFromSql(CType(transaction, Sybase.DataWindow.Transaction), sql, dataWindowStyle)
                ' The lock is released only on the success path.
                If Not IsNothing(transaction) Then transaction.ReleaseLock()
                transaction.InUse = False
                Return powerBuilderReportSyntax
            Catch ex As Sybase.DataWindow.MethodFailureException When ex.Message.Contains("Connection was terminated")
                If Not IsNothing(transaction) Then
                    transaction.InUse = False
                    Me.AppObject.GetLogger().WriteLine("TransactionException Exception, message =" & ex.Message & " : " & transaction.Name & ", " & retry, LOG_SECTION)
                Else
                    Me.AppObject.GetLogger().WriteLine("TransactionException Exception, message =" & ex.Message & " : no transaction, " & retry, LOG_SECTION)
                End If
                ' The transaction is passed ByRef, so a replacement obtained here is used on the
                ' next pass.
                ValidateTransactionObject(ex, retry, transaction, connectionManager)
            Catch ex As Sybase.DataWindow.MethodFailureException
                If Not IsNothing(transaction) Then
                    transaction.InUse = False
                    Me.AppObject.GetLogger().WriteLine("Method Failure Exception: " & transaction.Name & ", " & retry, LOG_SECTION)
                Else
                    Me.AppObject.GetLogger().WriteLine("Method Failure Exception: no transaction, " & retry, LOG_SECTION)
                End If

                'Throw the exception up the stack if we don't know what else to do.
                Throw
            Catch ex As Sybase.DataWindow.TransactionException
                If Not IsNothing(transaction) Then
                    If retry = 5 Then transaction.InUse = False
                    Me.AppObject.GetLogger().WriteLine("TransactionException Exception, sqldbcode =" & ex.SqlDbCode & " : " & transaction.Name & ", " & retry, LOG_SECTION)
                Else
                    Me.AppObject.GetLogger().WriteLine("TransactionException Exception, sqldbcode =" & ex.SqlDbCode & " : no transaction, " & retry, LOG_SECTION)
                End If
                ' These two codes swap in a new connection. Any other code retries on the same
                ' transaction and is rethrown on the fifth attempt.
                If ex.SqlDbCode = -308 Or ex.SqlDbCode = -1 Then
                    'If the sql error was -308 and the connection did not actually die 
                    'ie. de.connectiondied was not set to true, then the connection we got was
                    'a dud, and that we have picked up a 'dead' connection on the stack, if 
                    'so we need to get another connection and try again. If a connection
                    'has really died during the retrieve then we are screwed anyway and can only
                    'redo from start, but is fine because it won't have destroyed the previous
                    'datastore or task.
                    ValidateTransactionObject(ex, retry, transaction, connectionManager)
                Else
                    If retry = 5 Then
                        Throw
                    End If
                End If
            Catch ex As Sybase.DataWindow.DbErrorException
                If Not IsNothing(transaction) Then
                    If retry = 5 Then transaction.InUse = False
                    Me.AppObject.GetLogger().WriteLine("DbErrorException Exception, sqldbcode =" & ex.SqlDbCode & " : " & transaction.Name & ", " & retry, LOG_SECTION)
                Else
                    Me.AppObject.GetLogger().WriteLine("DbErrorException Exception, sqldbcode =" & ex.SqlDbCode & " : no transaction, " & retry, LOG_SECTION)
                End If

                If ex.SqlDbCode = -308 Or ex.SqlDbCode = -1 Then
                    'If the sql error was -308 and the connection did not actually die 
                    'ie. de.connectiondied was not set to true, then the connection we got was
                    'a dud, and that we have picked up a 'dead' connection on the stack, if 
                    'so we need to get another connection and try again. If a connection
                    'has really died during the retrieve then we are screwed anyway and can only
                    'redo from start, but is fine because it won't have destroyed the previous
                    'datastore or task.
                    ValidateTransactionObject(ex, retry, transaction, connectionManager)
                Else
                    If retry = 5 Then
                        Throw
                    End If
                End If
            Catch ex As AccessViolationException
                If Not IsNothing(transaction) Then
                    ' If an Access Violation Occurs , remove the datastore and try again
                    If retry = 5 Then transaction.InUse = False
                    Me.AppObject.GetLogger().WriteLine("AccessViolationException Exception: " & transaction.Name & ", " & retry, LOG_SECTION)
                Else
                    Me.AppObject.GetLogger().WriteLine("AccessViolationException Exception: no transaction, " & retry, LOG_SECTION)
                End If

                If retry = 5 Then
                    Throw
                End If
                ' Leaves the Try and moves on to the next attempt with the same transaction. Only
                ' the fifth attempt rethrows.
                Exit Try
            Catch ex As Exception
                If Not IsNothing(transaction) Then
                    transaction.InUse = False
                    Me.AppObject.GetLogger().WriteLine("Unknown Exception, " & ex.Message & ": " & transaction.Name & ", " & retry, LOG_SECTION)
                Else
                    Me.AppObject.GetLogger().WriteLine("Unknown Exception, " & ex.Message & ": no transaction, " & retry, LOG_SECTION)
                End If
                Throw
            End Try
        Next
        ' Not reached in practice; the fifth attempt either returns or throws.
        Return ""
    End Function

    ''' <summary>
    ''' Retires a failed transaction and swaps in a fresh one through the ByRef parameter, so the
    ''' caller's next attempt uses it. The old transaction is marked died and destroyed after use.
    ''' Only a connected replacement is taken. On the fifth attempt the original exception is
    ''' thrown again.
    ''' </summary>
    Private Sub ValidateTransactionObject(ex As System.Exception, currentCount As Integer, ByRef transaction As Database.Transaction, connectionManager As ConnectionManager)
        Me.AppObject.GetLogger().WriteLine("ValidateTransactionObject: " & (New ErrorObject(ex)).ToString(), LOG_SECTION)
        If Not transaction Is Nothing Then
            transaction.ConnectionDied = True
            transaction.DestroyAfterUse = True
            transaction.InUse = False
        End If
        If currentCount = 5 Then
            Throw ex
        End If
        Dim newTransaction = connectionManager.GetAvailableTransactionAndSetInUse
        If Not newTransaction Is Nothing AndAlso newTransaction.IsConnected Then
            transaction = newTransaction
        Else
            If Not newTransaction Is Nothing Then
                newTransaction.InUse = False
            End If
            If Not transaction Is Nothing Then
                transaction.ConnectionDied = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Column controls must be named table_column in lowercase. Defaults not already in single
    ''' quotes are wrapped. For example 0 becomes '0', while 'N' stays 'N'.
    ''' </summary>
    Public Sub SetDefaultValues(ByRef dataStore As DataStore, tableName As String)
        Using dataStoreLite As New DataStoreLite(Me.AppObject)
            dataStoreLite.Initialise("SQL_GET_COLUMNS_BY_TABLENAME", My.Resources.DataWindowResources.ResourceManager, Me.AppObject)
            Dim columnObjects As Dictionary(Of String, BaseDataWindowChild) = dataStore.GetControlObjects(ControlType.Column)
            Dim rowCount As Long
            rowCount = dataStoreLite.Retrieve(tableName)
            'get the default values for the columns
            Dim liColumn As Integer
            Dim ls_colnam As String
            Dim ls_value As String
            ' The loop uses RowCount from the DataStoreLite, not the value returned by Retrieve.
            Dim columnCount As Integer = dataStoreLite.RowCount
            For liColumn = 1 To columnCount
                ls_colnam = dataStoreLite.GetItem(liColumn, "column_name")
                ls_value = dataStoreLite.GetItem(liColumn, "default")
                ' VB string comparison treats Nothing as "", so a missing default is skipped too.
                If ls_value <> "" Then
                    If columnObjects.ContainsKey(tableName & "_" & ls_colnam.ToLower()) Then
                        If Not ls_value Like "'*'" Then
                            ls_value = "'" & ls_value & "'"
                        End If
                        dataStore.Modify(tableName & "_" & ls_colnam.ToLower() & ".Initial=" & ls_value)
                        ' NilIsNull is only set on columns whose visible attribute is not "0".
                        If dataStore.Describe(tableName & "_" & ls_colnam.ToLower() & ".visible") <> "0" Then
                            dataStore.Modify(tableName & "_" & ls_colnam.ToLower() & ".NilIsNull=yes", True)
                        End If
                    End If
                End If
            Next
        End Using
    End Sub

    Public Function GetRetrievalArgumentsDefinition(dataWindowBase As DataStore) As List(Of KeyValuePair(Of String, String))
        Dim retrievalArguments As New List(Of KeyValuePair(Of String, String)) 'name, type
        Dim syntax As String = dataWindowBase.Syntax

        If Not syntax.Contains("arguments=(") Then
            Return retrievalArguments
        End If

        'Get the argument string (anything from the first argument "(" to the end of the line
        Dim argString As String
        argString = syntax.Substring(syntax.IndexOf("arguments=("))
        ' Assumes the argument list is the last thing on its line and the line ends with CRLF.
        ' Minus 2 drops the closing "))". For example arguments=(("a", string),("b", number))
        ' becomes a,string),(b,number after the prefix, spaces and quotes are removed, and splits
        ' into a,string and b,number.
        argString = argString.Substring(0, argString.IndexOf(vbCrLf) - 2) 'remove eol and last ")"
        'remove stuff from the beginning of the string
        argString = argString.Substring("arguments=((".Length).Replace(" ", "").Replace("""", "")  'Remove any spaces and quotes

        'Build the to include settings
        Dim arguments() As String = Split(argString, "),(")
        Dim argument() As String
        For Each arg As String In arguments
            argument = Split(arg, ",")
            ' Each entry must hold at least a name and a type separated by a comma, or argument(1)
            ' is out of range.
            retrievalArguments.Add(New KeyValuePair(Of String, String)(argument(0), argument(1)))
        Next
        Return retrievalArguments
    End Function

    Public Function GetDataWindowSort(dataWindowBase As DataStore) As List(Of SortSetting)
        Dim sortColumns As New List(Of SortSetting)
        Dim syntax As String = dataWindowBase.Syntax

        If Not syntax.Contains("sort=") Then
            Return sortColumns
        End If

        'Get the sort string (anything from the first sort "=" to the end of the line
        Dim sortString As String
        sortString = syntax.Substring(syntax.IndexOf("sort="))
        ' Minus 1 drops the closing quote. For example sort="name A, id D" becomes nameA,idD and
        ' splits into nameA and idD. The last character of each part is the direction and the rest
        ' is the field name.
        sortString = sortString.Substring(0, sortString.IndexOf(vbCrLf) - 1) 'remove eol
        'remove stuff from the beginning of the string
        sortString = sortString.Substring("sort=""".Length).Replace(" ", "").Replace("""", "")  'Remove any spaces and quotes

        'Build the to include settings
        Dim sort() As String = Split(sortString, ",")
        Dim fieldName As String
        Dim fieldSortDirection As SortDirection
        For Each sort_column As String In sort
            ' Only a trailing d or D means descending. Any other final character is read as
            ' ascending and is still cut off the field name.
            If Right(sort_column, 1).ToLower() = "d" Then
                fieldSortDirection = SortDirection.Descending
            Else
                fieldSortDirection = SortDirection.Accending
            End If
            fieldName = sort_column.Substring(0, sort_column.Length - 1)
            sortColumns.Add(New SortSetting(fieldName, fieldSortDirection))
        Next
        Return sortColumns

    End Function

    Public Function ChangeOrderByInSqlStatement(ByVal as_sql As String, ByVal as_orderBy As String) As String
        ' Everything from the first "order by" in any case is replaced. For example select a from
        ' t order by b with c gives select a from t  ORDER BY c.
        Dim ll_orderByLocation As Integer = as_sql.ToLower().IndexOf("order by", 0)

        If ll_orderByLocation < 0 Then
            Return as_sql & " ORDER BY " & as_orderBy
        Else
            Return as_sql.Substring(0, ll_orderByLocation) & " ORDER BY " & as_orderBy
        End If
    End Function

    Public Function ConvertPowerBuilderSelectToSql(ByVal ao_dataWindowBase As DataStore) As String
        Using dataStoreObject As New DataStore(Me.AppObject)
            dataStoreObject.Create(ao_dataWindowBase.Syntax)
            dataStoreObject.UpdateData()
            Return dataStoreObject.GetSqlSelect()
        End Using
    End Function

    Public Function GetReportSyntaxFromDb(reportName As String) As String
        ' The report definition is stored across fifteen columns. string() joins them into one
        ' text in order.
        Dim sqlSelect As String = _
            "select " & _
                "string(" & _
                    "reportdef," & _
                    "reportdef2," & _
                    "reportdef3," & _
                    "reportdef4," & _
                    "reportdef5," & _
                    "reportdef6," & _
                    "reportdef7," & _
                    "reportdef8," & _
                    "reportdef9," & _
                    "reportdef10," & _
                    "reportdef11," & _
                    "reportdef12," & _
                    "reportdef13," & _
                    "reportdef14," & _
                    "reportdef15" & _
                ") " & _
            "from dba.system_reportdefs " & _
            "where reportid = ?"

        Dim result As Object = Me._connectionFactory.GetConnectionManager().ExecuteScalar(sqlSelect, reportName)
        ' A DBNull result is reported as a missing report.
        If TypeOf result Is DBNull Then
            Throw New ArgumentException("The report " & reportName & " is not in the reportdefs table or in the specified library list.", "reportName")
        Else
            Return CStr(result)
        End If
    End Function

#End Region


#Region "Private Methods"

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

#End Region


#Region "Special PB Report/Datastore Creator"
    ''' <summary>
    ''' Returns All Columns in a table, no or blank objects
    ''' </summary>
    ''' <param name="as_table">The table</param>
    ''' <returns>A Datastore</returns>
    ''' <remarks>No action required</remarks>
    Public Function GetUpdateableReport(ByVal as_table As String) As DataStore
        Return GetUpdateableReport(as_table, Me.GetUpdateableColumns(as_table, True))
    End Function

    Public Function GetUpdateableReport(ByVal as_table As String, ao_columnList As List(Of String)) As DataStore
        Return Me.GetUpdateableReport(as_table, ao_columnList, CType(Nothing, WhereClause))
    End Function

    Public Function GetUpdateableReport(ByVal as_table As String, ByVal ao_whereClause As WhereClause) As DataStore
        Return GetUpdateableReport(as_table, Me.GetUpdateableColumns(as_table, True), ao_whereClause, Nothing)
    End Function

    Public Function GetUpdateableReport(ByVal as_table As String, ao_columnList As List(Of String), ByVal ao_whereClause As WhereClause) As DataStore
        Return GetUpdateableReport(as_table, ao_columnList, ao_whereClause, Nothing)
    End Function

    Public Function GetUpdateableReport(ByVal as_table As String, ByVal ao_whereClause As WhereClause, ByVal ao_arguments As List(Of KeyValuePair(Of String, String))) As DataStore
        Return GetUpdateableReport(as_table, Me.GetUpdateableColumns(as_table, True), ao_whereClause, ao_arguments)
    End Function

    Public Function GetUpdateableReport(ByVal as_table As String, ao_columnList As List(Of String), ByVal ao_whereClause As WhereClause, ByVal ao_arguments As List(Of KeyValuePair(Of String, String))) As DataStore
        Return Me.GetUpdateableReport(New String() {as_table}, as_table, ao_columnList, ao_whereClause, ao_arguments)
    End Function

    Public Function GetUpdateableReport(ByVal as_table As String, ao_columnList As List(Of String), ByVal ao_whereClause As WhereClause, ByVal ao_arguments As List(Of KeyValuePair(Of String, String)), as_orderBy As String, ab_ignoreOpco As Boolean) As DataStore
        Return Me.GetUpdateableReport(New String() {as_table}, as_table, ao_columnList, ao_whereClause, ao_arguments, as_orderBy, ab_ignoreOpco)
    End Function

    Public Function GetUpdateableReport(ByVal as_table As String, ao_columnList As List(Of String), ByVal ao_whereClause As WhereClause, ByVal ao_arguments As List(Of KeyValuePair(Of String, String)), as_orderBy As String) As DataStore
        Return Me.GetUpdateableReport(New String() {as_table}, as_table, ao_columnList, ao_whereClause, ao_arguments, as_orderBy)
    End Function

    Public Function GetUpdateableReport(ByVal ao_tables() As String, ByVal as_table As String, ao_columnList As List(Of String), ByVal ao_whereClause As WhereClause, ByVal ao_arguments As List(Of KeyValuePair(Of String, String))) As DataStore
        Return Me.GetUpdateableReport(ao_tables, as_table, ao_columnList, ao_whereClause, ao_arguments, "")
    End Function

    Public Function GetUpdateableReport(ByVal ao_tables() As String, ByVal as_table As String, ao_columnList As List(Of String), ByVal ao_whereClause As WhereClause, ByVal ao_arguments As List(Of KeyValuePair(Of String, String)), as_orderBy As String) As DataStore
        Return Me.GetUpdateableReport(ao_tables, as_table, ao_columnList, ao_whereClause, ao_arguments, as_orderBy, False)
    End Function

    Public Function GetUpdateableReport(ByVal ao_tables() As String, ByVal as_table As String, ao_columnList As List(Of String), ByVal ao_whereClause As WhereClause, ByVal ao_arguments As List(Of KeyValuePair(Of String, String)), as_orderBy As String, ab_ignoreOpco As Boolean) As DataStore
        Dim ldw As DataStore
        Dim ldw_syntax As String
        Dim ls_columns As String = ""
        Dim lb_hasOpco As Boolean = False
        Dim ls_opcoColumn As String = ""

        Me.AppObject.GetLogger().WriteLine("GetUpdateableReport:" & as_table, LOG_SECTION)

        ' Get the owner and table.
        Dim ls_owner As String
        Dim ls_table As String
        ' Only the first two dot parts are used, lowercased. For example Sys.Tab gives owner sys
        ' and table tab. Without a dot the owner is dba.
        If as_table.Contains(".") Then
            Dim splitString() As String = Split(LCase(as_table), ".")
            ls_owner = splitString(0)
            ls_table = splitString(1)
        Else
            ls_owner = "dba"
            ls_table = LCase(as_table)
        End If

        'Check to see if there is no column list and make sure we get all values
        ldw = New DataStore(Me.AppObject)
        ' A Nothing list means every column of the table, including company-code columns.
        If ao_columnList Is Nothing Then
            ao_columnList = Me.GetUpdateableColumns(as_table, True)
        End If

        'Set the syntax
        ' Set all of the updateable columns.
        For Each ls_column As String In ao_columnList
            ' Company-code columns are selected unquoted and aliased as opco unless ab_ignoreOpco
            ' is set. If several are listed, only the last one is recorded for the filter.
            If ls_column = "opco" OrElse ls_column = "opcode" OrElse ls_column = "opcompany" OrElse ls_column = "op_code" OrElse ls_column = "opco_code" Then
                ls_columns = ls_columns & ", " & ls_table & "." & ls_column
                If Not ab_ignoreOpco Then
                    ls_columns = ls_columns & " as opco"
                    ls_opcoColumn = ls_column
                    lb_hasOpco = True
                End If
                Continue For
            End If
            ' Each entry must be non-blank, or Substring(0, 1) fails. Parenthesised or aliased
            ' entries are copied verbatim.
            If ls_column.Trim.Substring(0, 1) = "(" OrElse ls_column.ToLower.Contains(" as ") Then
                'treat these as string literals or calculated columns and exclude them from the company_enterprise and database table name prefix checks
                ls_columns = ls_columns & ", " & ls_column
            Else
                ls_columns = ls_columns & ", """ & ls_table & """.""" & ls_column & """"
            End If
        Next
        'remote the leading comma
        ls_columns = ls_columns.Substring(2)
        ' Every table is appended after sys.dummy in the FROM list. For example {"Cust"} gives
        ' SELECT ... FROM sys.dummy, dba.Cust. Names without an owner are not lowercased here.
        ls_columns = "SELECT " & ls_columns & " FROM sys.dummy"
        For Each s In ao_tables
            If s.Contains(".") Then
                Dim splitString() As String = Split(LCase(s), ".")
                ls_columns = ls_columns & ", " & splitString(0) & "." & splitString(1)
            Else
                ls_columns = ls_columns & ", dba." & s
            End If
        Next

        ' Add the order by to the statement.
        If as_orderBy.Trim <> "" Then
            ls_columns = ls_columns & " ORDER BY " & as_orderBy
        End If
        Me.AppObject.GetLogger().WriteLine("SQL:" & ls_columns, LOG_SECTION)

        ' Get the syntax for the sql statement and create the data store.
        ' This gives us all of the columns we need.
        ldw_syntax = Me.GenerateDataStoreSyntaxBySQL(ls_columns)

        ' Do we have an opco column?
        If lb_hasOpco Then
            If ao_arguments Is Nothing Then
                ao_arguments = New List(Of KeyValuePair(Of String, String))
            Else
                ao_arguments = New List(Of KeyValuePair(Of String, String))(ao_arguments)
            End If
            ' Add in the opco data store argument.
            ao_arguments.Insert(0, New KeyValuePair(Of String, String)("opco", "string"))
        End If

        ' Add in the data store arguments.
        If Not ao_arguments Is Nothing AndAlso ao_arguments.Count > 0 Then
            ldw_syntax = Me.SetRetrievalArguments(ldw_syntax, ao_arguments)
        End If

        ' Create the data store.
        ldw.Create(ldw_syntax)

        ' Add in the where clause and opco.
        If Not ao_whereClause Is Nothing Then
            ' Criteria are added to the created DataStore. The opco criterion binds to the :opco
            ' argument inserted above.
            ldw.AddSelectCriteria(ao_whereClause.GetWhereClause)
        End If
        ' Add in the opco criteria.
        If lb_hasOpco Then
            ldw.AddSelectCriteria(ls_table & "." & ls_opcoColumn & " = :opco")
        End If

        ldw_syntax = ldw.Syntax

        ' Need to create it a second time because the first time corrupts something 
        ' internally with the data store.
        ldw.Dispose()
        ldw = New DataStore(Me.AppObject)
        ldw.Create(ldw_syntax)

        ' Set to the DBName for opco.
        If lb_hasOpco Then
            ' The alias makes the control name table_opco. DBName is pointed back at the real
            ' company-code column so updates reach it.
            CType(ldw.GetControlObjects(ControlType.Column).Item(ls_table & "_opco"), DWColumn).DBName = ls_table & ".".ToLower & ls_opcoColumn
        End If

        ' Make the data window updateable.
        Me.AppObject.GetLogger().WriteLine("Before Make Updateable", LOG_SECTION)
        ' This must run on the second DataStore, because the first one is discarded.
        Me.MakeUpdateable(ldw, ls_owner, ls_table)

        ' Set the default values for the columns.
        Me.AppObject.GetLogger().WriteLine("Before Set Default Value", LOG_SECTION)
        SetDefaultValues(ldw, ls_table)

        Return ldw
    End Function
    ''' <summary>
    ''' Sets the retrieval arguments for a PowerBuilder DataWindow syntax.
    ''' </summary>
    ''' <param name="as_syntax">The syntax of the datawindow or datastore from which to modify the retrieval argument list.</param>
    ''' <param name="ao_args">A list containing the retrieval arguments to add to the datawindow.</param>
    ''' <returns>The datawindow syntax with the specified arguments.</returns>
    Public Function SetRetrievalArguments(ByVal as_syntax As String, ByVal ao_args As List(Of KeyValuePair(Of String, String))) As String

        Dim ls_syntax As String
        Dim ls_retrieveParts() As String
        Dim ls_retrieveLines() As String
        Dim ls_argumentParts() As String
        Dim ls_argList As String

        ' Get the retrieval arguments.
        ls_retrieveParts = Split(as_syntax, "retrieve=" & Chr(34))
        ' Keeps only the rest of the first line after retrieve=" so that line can be rewritten.
        ' The syntax must contain retrieve=" and that line must end with the table's closing ")".
        ls_retrieveLines = Split(ls_retrieveParts(1), vbCrLf, 2)
        If ls_retrieveLines(1).Contains("arguments=") Then
            ls_argumentParts = Split(ls_retrieveParts(1), "arguments=")
        End If

        ' Format and add the new retrieval arguments.
        ls_argList = "("
        For Each arg As KeyValuePair(Of String, String) In ao_args
            ' The key is quoted and the value is written as a bare type. For example ("opco",
            ' "string") becomes ("opco", string).
            ls_argList = ls_argList & "(""" & arg.Key & """, " & arg.Value & "),"
        Next
        ' ao_args must hold at least one entry. With none, the list collapses to a lone ")".
        ls_argList = ls_argList.Substring(0, ls_argList.Length - 1) & ")"
        ' Add the closing ")" to the end of the retrieval arguments.
        ls_syntax = as_syntax.Replace(ls_retrieveLines(0), ls_retrieveLines(0).Trim.Substring(0, ls_retrieveLines(0).Trim.Length - 1) & " arguments=" & ls_argList & ")")

        Return ls_syntax

    End Function

    Public Sub MakeUpdateable(ByRef ao_dataStore As DataStore, ByVal as_owner As String, ByVal as_tableName As String)


        Dim lis_keyColumnList As List(Of String) = GetKeyColumns(as_tableName)
        Dim lo_column As DWColumn
        Dim ldk_control As KeyValuePair(Of String, BaseDataWindowChild)

        Dim ls_tableName As String = as_tableName.ToLower()
        ' Get a list of updatables.
        Dim lis_updateable As List(Of String) = GetUpdateableColumns(as_tableName, True, True)
        ' Turn on all of the updateable columns for the table.
        For li_column = 1 To lis_keyColumnList.Count
            If lis_keyColumnList(li_column - 1) = "opco" OrElse _
                    lis_keyColumnList(li_column - 1) = "opcode" OrElse _
                    lis_keyColumnList(li_column - 1) = "opcompany" OrElse _
                    lis_keyColumnList(li_column - 1) = "op_code" OrElse _
                    lis_keyColumnList(li_column - 1) = "opco_code" Then
                lis_keyColumnList(li_column - 1) = ls_tableName & "_opco"
            Else
                lis_keyColumnList(li_column - 1) = ls_tableName & "_" & lis_keyColumnList(li_column - 1).ToLower
            End If
            Me.AppObject.GetLogger().WriteLine("Key Column: " & lis_keyColumnList(li_column - 1), LOG_SECTION)
        Next


        ' Set the key in place to false.
        ao_dataStore.Table.UpdateTable = as_owner & "." & ls_tableName
        ao_dataStore.Table.UpdateWhere = Sybase.DataWindow.UpdateType.KeyColumnsOnly
        ao_dataStore.Table.UpdateKeyInPlace = False

        For Each ldk_control In ao_dataStore.GetControlObjects(ControlType.Column)
            lo_column = ldk_control.Value
            ' The match is exact text against "table.column" in lowercase, with the table name as
            ' passed in.
            If lis_updateable.Contains(lo_column.DBName) Then
                lo_column.Updateable = True
            End If
            ' Set all of the keys.            
            If lis_keyColumnList.Contains(DirectCast(ldk_control.Value, DWColumn).DBName.Replace(".", "_").ToLower) OrElse _
                lis_keyColumnList.Contains(DirectCast(ldk_control.Value, DWColumn).Name.ToLower) Then
                lo_column.Key = True
            End If
            ' Log some data about the status of the column.
            Me.AppObject.GetLogger().WriteLine("Column " & lo_column.Name & ", DBName: " & lo_column.DBName & ", Key: " & IIf(lo_column.Key = True, "True", "False"), LOG_SECTION)
        Next

    End Sub

    Public Function GetUpdateableColumns(ByVal as_tableName As String, ByVal ab_includeOpco As Boolean) As List(Of String)
        Return GetUpdateableColumns(as_tableName, ab_includeOpco, False)
    End Function

    ''' <summary>
    ''' Names are lowercased. The prefix uses the table name as passed. For example ("Cust", True,
    ''' True) yields Cust.id. Company-code columns are added only when ab_includeOpco is set.
    ''' </summary>
    Public Function GetUpdateableColumns(ByVal as_tableName As String, ByVal ab_includeOpco As Boolean, ByVal ab_includeTablePrefix As Boolean) As List(Of String)
        Dim ls_result As New List(Of String)
        Using columnsStore As New DataStoreLite(Me.AppObject)
            columnsStore.Initialise("SQL_GET_COLUMNS_BY_TABLENAME", My.Resources.DataWindowResources.ResourceManager, Me.AppObject)
            Dim row_count As Long
            row_count = columnsStore.Retrieve(as_tableName)
            Dim ltx_colnam As String
            Dim li_row As Integer
            Dim li_rowCount As Integer = columnsStore.RowCount
            ' Loop through and fill the list.
            For li_row = 1 To li_rowCount
                ltx_colnam = columnsStore.GetItem(li_row, "column_name").ToLower
                If ltx_colnam = "opco" OrElse _
                    ltx_colnam = "opcode" OrElse _
                    ltx_colnam = "opcompany" OrElse _
                    ltx_colnam = "op_code" OrElse _
                    ltx_colnam = "opco_code" Then
                    If ab_includeOpco Then
                        If ab_includeTablePrefix Then
                            ltx_colnam = as_tableName & "." & ltx_colnam
                        End If
                        ls_result.Add(ltx_colnam)
                    End If
                    Continue For
                End If
                If ab_includeTablePrefix Then
                    ltx_colnam = as_tableName & "." & ltx_colnam
                End If
                ls_result.Add(ltx_colnam)
            Next
        End Using
        Return ls_result
    End Function

    Public Function GetKeyColumns(ByVal as_tableName As String) As List(Of String)

        Using dataStoreLite As New DataStoreLite(Me.AppObject)
            dataStoreLite.Initialise("SQL_GET_COLUMNS_BY_TABLENAME", My.Resources.DataWindowResources.ResourceManager, Me.AppObject)
            ' Pass the where clause.
            Dim ls_result As New List(Of String)
            Dim li_row_count As Long
            li_row_count = dataStoreLite.Retrieve(as_tableName)
            Dim ls_columnName As String
            Dim li_row As Integer
            Dim li_rowCount As Integer = dataStoreLite.RowCount
            ' Loop through and fill the list.
            For li_row = 1 To li_rowCount
                ls_columnName = dataStoreLite.GetItem(li_row, "column_name").ToLower

                Me.AppObject.GetLogger().WriteLine("Key Column: " & ls_columnName, LOG_SECTION)

                ' Only an exact "Y" in pkey marks a key column.
                If dataStoreLite.GetItem(li_row, "pkey") = "Y" Then
                    ls_result.Add(ls_columnName)
                End If
            Next
            Return ls_result
        End Using

    End Function

    Public Function DoesTableHaveOpco(ByVal as_tableName As String) As Boolean
        Return Me.DoesTableHaveOpco(Me.GetUpdateableColumns(as_tableName, True))
    End Function

    ''' <summary>
    ''' The match is exact and case-sensitive. Lists from GetUpdateableColumns are already
    ''' lowercase.
    ''' </summary>
    Public Function DoesTableHaveOpco(ByVal ao_columnList As List(Of String)) As Boolean
        For Each as_column In ao_columnList
            If as_column = "opco" OrElse _
                as_column = "opcode" OrElse _
                as_column = "opcompany" OrElse _
                as_column = "op_code" OrElse _
                as_column = "opco_code" Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region


End Class
End Namespace
