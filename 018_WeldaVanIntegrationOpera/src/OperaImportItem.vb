' Base class for the source-system imports. It sets the shared import flags, FoxPro dates and
' dynamic-report retrieval, and it supplies LoadSource. A subclass can pass a SELECT to
' GenerateOperaReport to get an empty DataStore whose columns mirror that query. That call saves
' the SQL and turns UseDataTable on, so LoadSource later reruns the same SQL over OleDb and copies
' the rows into SourceReport. Otherwise LoadSource binds SourceReport to a pooled transaction,
' rewrites its select for the operating company and retrieves it with GetSourceArgs. Both paths
' replace {Name} markers with DataTableArgs values.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import


Public MustInherit Class OperaImportItem
    Inherits ImportItem

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
        ' OperaOrders replaces this flag set with its own.
        MyBase.ImportProperties = ImportProperties.UseRollback + ImportProperties.PrintReportsRecon + ImportProperties.PrintReport + ImportProperties.AllowRenumber
        MyBase.SetUseFoxProDates(True)


    End Sub

#Region "Properties"


    Protected Overrides ReadOnly Property SourceRetrievalMethod() As RetrievalMethod
        Get
            Return RetrievalMethod.DynamicReport
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetRetrievalMethod() As RetrievalMethod
        Get
            Return RetrievalMethod.DynamicReport
        End Get
    End Property

    ''' <summary>
    ''' The select saved by GenerateOperaReport and rerun by LoadSource when UseDataTable is set.
    ''' </summary>
    Private _dynamicReportSelectSql As String
    ''' <summary>
    ''' Column-only SELECT derived from the probe query. LoadSource builds its row-holding DataStore
    ''' from it so that names and types line up.
    ''' </summary>
    Private _dynamicReportColumnsSql As String
    Protected Property UseDataTable As Boolean
    ''' <summary>
    ''' Nothing by default. Subclasses return arguments whose SqlValue replaces the matching {Name}
    ''' marker in the SQL.
    ''' </summary>
    Protected Overridable ReadOnly Property DataTableArgs As List(Of SqlArgument)
        Get
            Return Nothing
        End Get
    End Property

    Protected Overridable Function GenerateOperaReport(as_sql As String, ab_hasWhereClause As Boolean) As DataStore
        UseDataTable = True
        _dynamicReportSelectSql = as_sql

        'look for returned columns by running query
        Using connectionManager As ConnectionManager = AppObject.GetConnectionFactory().GetNewConnectionManager(OperatingCompany, ConnectionModule.Opera)
            If ab_hasWhereClause Then
                ' The always-false condition makes the probe return the full column list with no
                ' rows. ab_hasWhereClause chooses AND or WHERE, so as_sql must end where a
                ' condition can follow.
                as_sql &= " AND 1 = 2"
            Else
                as_sql &= " WHERE 1 = 2"
            End If
            If DataTableArgs IsNot Nothing Then
                For Each arg In DataTableArgs
                    as_sql = as_sql.Replace("{" & arg.Name & "}", arg.SqlValue)
                Next
            End If
            Using conn As New OleDb.OleDbConnection(connectionManager.GetConnectionString())
                conn.Open()
                Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(as_sql, conn)
                    Using dt As New DataTable
                        dt.Load(cmd.ExecuteReader())

                        _dynamicReportColumnsSql = "SELECT"
                        For Each col As DataColumn In dt.Columns
                            ' Each column becomes a typed NULL aliased to its own name. Example:
                            ' columns a and b give SELECT cast(null as T1) as a, cast(null as T2)
                            ' as b FROM sys.dummy once the trailing comma is trimmed.
                            _dynamicReportColumnsSql &= " cast(null as " & TypeHelper.DotNetTypeToDatabaseType(col.DataType, col.MaxLength) & ") as " & col.ColumnName & ","
                        Next
                        _dynamicReportColumnsSql = _dynamicReportColumnsSql.TrimEnd(","c) & " FROM sys.dummy"

                        ' The DataStore comes from the column-only SQL, so it carries the query's
                        ' shape but none of its rows.
                        Return GetDataStoreFactory.GenerateDataStoreBySql(_dynamicReportColumnsSql)
                    End Using
                End Using
            End Using
        End Using
    End Function

    Public Overrides Function LoadSource() As Long

        Dim ls_newSql As String
        Dim OperaConnManager As OperaDBConnection
        Dim tx As Transaction
        Dim strConnName As String
        Dim instance As App = GetSourceAppObject()

        Using systemInstance As New PsSystem()
            ' The connection name depends on the operating company and the ConnectionModule
            ' property. The manager is then taken from the source app's factory, and the CType
            ' throws unless that manager is an OperaDBConnection.
            strConnName = systemInstance.GetConnectionName(OperatingCompany, ConnectionModule)
        End Using

        OperaConnManager = CType(instance.GetConnectionFactory().GetConnectionManager(strConnName), OperaDBConnection)
        Try
            If UseDataTable Then
                Using conn As New OleDb.OleDbConnection(OperaConnManager.GetConnectionString())
                    conn.Open()
                    Using cmd As OleDb.OleDbCommand = conn.CreateCommand
                        Dim sql = _dynamicReportSelectSql
                        If DataTableArgs IsNot Nothing Then
                            For Each arg In DataTableArgs
                                sql = sql.Replace("{" & arg.Name & "}", arg.SqlValue)
                            Next
                        End If
                        cmd.CommandText = sql

                        Using dt As New DataTable("data")
                            dt.Load(cmd.ExecuteReader())
                            If dt.Rows.Count > 0 Then
                                Using ds As DataStore = GetDataStoreFactory.GenerateDataStoreBySql(_dynamicReportColumnsSql)
                                    ' Rows go into a DataStore that shares the column-only shape
                                    ' and are then copied into SourceReport ahead of row 1. The
                                    ' result is SourceReport's total row count, so it includes any
                                    ' rows that were already present.
                                    ds.RetrieveByDataTable(dt)
                                    ds.CopyRow(1, ds.RowCount, Sybase.DataWindow.DataBuffer.Primary, SourceReport, 1, Sybase.DataWindow.DataBuffer.Primary)
                                    LoadSource = SourceReport.RowCount
                                End Using
                            Else
                                ' An empty result skips the copy and returns 0.
                                LoadSource = 0
                            End If
                        End Using
                    End Using
                End Using

            Else
                OperaConnManager.OperatingCompany = OperatingCompany
                SetSourceConnection(OperaConnManager)

                SourceReport.FixedTransaction = True

                OperaConnManager.OperatingCompany = OperatingCompany
                tx = OperaConnManager.GetAvailableTransactionAndSetInUse()
                Try
                    tx.SetOperatingCompany(OperatingCompany)
                    SourceReport.SetTransaction(tx)

                Finally
                    ' The transaction is marked free as soon as it is attached, before the
                    ' retrieve runs.
                    tx.InUse = False
                End Try

                If SourceReport.Transaction IsNot Nothing Then
                    ' For an OperaTransaction, this rewrites o_ prefixes for the operating
                    ' company. The report is modified only when the text actually changed.
                    ls_newSql = SourceReport.Transaction.AdjustSqlSyntaxForOperatingCompany(SourceReport.Describe("DataWindow.Table.Select"))
                    If ls_newSql <> SourceReport.Describe("DataWindow.Table.Select") Then
                        SourceReport.Modify("DataWindow.Table.Select=""" & ls_newSql & """")
                    End If
                End If

                LoadSource = SourceReport.RetrieveArgsByArray(GetSourceArgs())


            End If
        Finally
            ' Runs on every path, including after an exception, so the manager is always disposed
            ' at the end of LoadSource.
            If OperaConnManager IsNot Nothing Then
                OperaConnManager.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Module that LoadSource passes when it looks up the connection name.
    ''' </summary>
    Public Property ConnectionModule() As ConnectionModule
        Get
            Return io_modules
        End Get
        Set(ByVal value As ConnectionModule)
            io_modules = value
        End Set
    End Property

    Private io_modules As ConnectionModule

#End Region

    ''' <summary>
    ''' Shared, so callers need no instance. It returns whatever OperaIntegrationExtension reports.
    ''' </summary>
    Public Shared Function GetLibraryLocation() As String
        Return OperaIntegrationExtension.GetLibraryLocation()
    End Function
End Class
