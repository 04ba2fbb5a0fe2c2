' Runs a list-driven batch job. A subclass supplies the source DataStore and the per-row work, and
' this base class drives them. Start calls InitSource, which opens a source connection, retrieves
' the report and then drops the connection. ProcessList then hands each retrieved row to
' ProcessRow, raising events so listeners can follow progress. The report, connection factory and
' connection are shared fields. InitSource must run first because it creates the factory that
' GetSourceConnection uses. CleanupIntegrationItem releases these fields either at the end of
' ProcessList or after an error.
Imports System.ComponentModel
Imports WeldaVan.Core
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Integration
Imports WeldaVan.UI

Public MustInherit Class ProcessListItem
    Inherits BatchIntegrationItem
    'allows logging and prevents breaking debugging statements if renamed Class
    Const LOG_SECTION As String = "processlistitem"

    Public Event SourceRowAdding As EventHandler(Of EventArgs)
    Public Event SourceRowAdded As EventHandler(Of RowFocusChangedEventArgs)
    Public Event SourceRowFocusChanged As EventHandler(Of RowFocusChangedEventArgs)

    Public Event SourceRetrieved As EventHandler(Of StatusChangedEventArgs)

    Public Event ProcessingListStarting As CancelEventHandler
    Public Event ProcessingListFinished As EventHandler

    Public Event SourceReportInitialised As EventHandler
    Public Event StatusUpdate As EventHandler(Of StatusChangedEventArgs)
    Public Event CleanupStarting As EventHandler

    'Source DataStore
    Private io_sourceReport As WeldaVan.DataWindow.DataStore
    'Source Connection Manager
    Private io_sourceConnection As WeldaVan.Database.ConnectionManager
    'Source Connection Factory
    Private io_connectionFactory As ConnectionFactory
    'Soure connection Module
    Private io_sourceConnectionModule As WeldaVan.Database.ConnectionModule = Nothing

    ''' <summary>
    ''' Counts rows handed to ProcessRow, including one that returned -1. Reset to zero at the start
    ''' of each ProcessList.
    ''' </summary>
    Protected ii_processedCount As Integer
    Private io_dataStoreFactory As DataStoreFactory
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Sub Finish()

    End Sub

    ''' <summary>
    ''' Creates the factory lazily on first use and reuses it afterwards. It is released in Dispose,
    ''' not in CleanupIntegrationItem.
    ''' </summary>
    Protected Function GetDataStoreFactory() As DataStoreFactory
        If io_dataStoreFactory Is Nothing Then
            io_dataStoreFactory = New DataStoreFactory(AppObject)
        End If
        Return io_dataStoreFactory
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ProcessListItemSettings(AppObject)
    End Function

    Public Overridable Function GetProcessListItemSettings() As ProcessListItemSettings
        Return CType(GetIntegrationItemSettings(), ProcessListItemSettings)
    End Function

    Public MustOverride Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
    Public MustOverride Function ProcessRow(ByVal ai_row As Integer) As Long

    Protected Overrides Function GetNewVisualComponent() As IntegrationItemControl
        Return New ProcessListItemControl
    End Function

    ''' <summary>
    ''' On success ProcessList cleans up itself. If either step throws, the error is reported and
    ''' cleanup runs here instead.
    ''' </summary>
    Public Overrides Sub Start()
        Try
            Me.InitSource()
            Me.ProcessList()
        Catch ex As Exception
            Me.OnError(ex)
            Me.CleanupIntegrationItem()
        End Try
    End Sub

    'Setup connection and Load Source / Retrieve source
    Protected Sub InitSource()

        ' The factory must exist before GetSourceConnection(True), which uses it to build the
        ' connection manager that LoadSource later reads.
        io_connectionFactory = New ConnectionFactory

        ' Put transaction in source connection
        GetSourceConnection(True)

        io_sourceReport = GetNewSourceReport()

        Me.OnSourceReportInitialised()

        ' Attached before LoadSource so each row fetched during retrieval raises SourceRowAdded.
        AddHandler io_sourceReport.RowRetrieved, AddressOf Me.SourceRowRetrieved

        ' Load and time source datawindow
        Dim ll_retrieve As Long
        ll_retrieve = LoadSource()
        AppObject.GetLogger.WriteLine("Loaded Source: " & ll_retrieve, LOG_SECTION)

        'Disconnect off source connectionmanager just in case
        If io_sourceConnection IsNot Nothing Then
            ' The retrieved rows stay in the report, so the connection is released here. After
            ' this, GetSourceConnection(False) returns Nothing until it is called again with True.
            io_sourceConnection.Disconnect()
            io_sourceConnection.Dispose()
            io_sourceConnection = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Process Items
    ''' </summary>
    Protected Sub ProcessList()
        Dim li_count As Integer

        ii_processedCount = 0
        ' The upper bound is read once when the loop starts. Each finished row is deleted, so
        ' ProcessRow is always given row 1, while li_count gives the row's original position for
        ' events and messages. For example, with 3 rows, every pass processes row 1 and the report
        ' ends empty.
        For li_count = 1 To SourceReport.RowCount
            OnSourceRowFocusChanged(New RowFocusChangedEventArgs(li_count))

            ' The stop check comes after the focus event but before counting, so a row skipped by
            ' a stop request is not counted.
            If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                Exit For
            End If
            ii_processedCount += 1

            Dim returnValue As Long = ProcessRow(1)

            ' If the ProcessRow returned -1 stop processing
            If returnValue = -1 Then
                ' The failing row has already been counted and is not deleted. OnImportFinished
                ' and cleanup still run after the loop.
                OnMessage("Processing row " & li_count & " returned -1 and has therefore stopped processing")
                Exit For
            Else
                ' Delete row from source report and reset status
                SourceReport.DeleteRow(1)
                ' Resets the update flags after the delete, so the removed row is not left pending
                ' as a change to the report.
                SourceReport.ResetUpdateStatus()
            End If
        Next li_count

        OnImportFinished()
        CleanupIntegrationItem()
    End Sub
    ''' <summary>
    ''' Retrieve Source
    ''' </summary>
    Public Overridable Function LoadSource() As Long
        ' Passes False, so this relies on InitSource having already created the connection. It
        ' returns the existing connection without opening a new one.
        SourceReport.SetTransaction(GetSourceConnection(False).GetTransactionObject)
        SourceReport.FixedTransaction = True

        ' A where clause is applied only when the settings supply one. The original criteria are
        ' restored first, so repeated loads do not stack clauses.
        If GetProcessListItemSettings.GetSourceWhereClause IsNot Nothing Then
            SourceReport.ResetOriginalSqlSelectCriteria()
            SourceReport.AddSelectCriteria(GetProcessListItemSettings.GetSourceWhereClause)
        End If

        ' The retrieve result is what InitSource writes to the log.
        Return SourceReport.RetrieveArgsByArray(GetSourceArgs)
    End Function

    ''' <summary>
    ''' GetSourceArgs should set up and return array 
    ''' of arguments to be passed into the retrive of the 
    ''' source report
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function GetSourceArgs() As Object()
        Return GetProcessListItemSettings.GetSourceRetrievalArguments
    End Function

    'Read only property allows derived classes to set report
    'in initimport
    'export does not need this as source is from DB
    Public ReadOnly Property SourceReport() As WeldaVan.DataWindow.DataStore
        Get
            Return io_sourceReport
        End Get
    End Property

    ''' <summary>
    ''' Releases the report, factory and connection in that order and sets each field to Nothing, so
    ''' a repeated call does nothing further. CleanupStarting is raised only afterwards, so handlers
    ''' already see SourceReport as Nothing.
    ''' </summary>
    Protected Overridable Sub CleanupIntegrationItem()
        If io_sourceReport IsNot Nothing Then
            io_sourceReport.ShareDataOff()
            io_sourceReport.Dispose()
            io_sourceReport = Nothing
        End If

        If io_connectionFactory IsNot Nothing Then
            io_connectionFactory.Dispose()
            io_connectionFactory = Nothing
        End If

        If io_sourceConnection IsNot Nothing Then
            io_sourceConnection.Dispose()
            io_sourceConnection = Nothing
        End If

        Me.OnCleanupStarting()

        GC.Collect()
    End Sub

    ''' <summary>
    ''' With True, builds and connects a manager only when none exists. With False, returns the
    ''' current field, which may be Nothing. Without a module the "SYSTEM" manager is used;
    ''' otherwise one is chosen by OperatingCompany and the module. The new transaction is connected
    ''' and then recorded in the manager's TransactionList.
    ''' </summary>
    Public Overridable Function GetSourceConnection(ab_initialise As Boolean) As ConnectionManager
        Dim lo_transaction As WeldaVan.Database.Transaction

        If ab_initialise AndAlso io_sourceConnection Is Nothing Then
            If SourceConnectionModule = Nothing Then
                io_sourceConnection = io_connectionFactory.GetNewConnectionManager("SYSTEM")
            Else
                io_sourceConnection = io_connectionFactory.GetConnectionManager(OperatingCompany, SourceConnectionModule)
            End If
            lo_transaction = New WeldaVan.Database.Transaction(AppObject)
            io_sourceConnection.Connect(lo_transaction)
            io_sourceConnection.TransactionList.Add(lo_transaction)
        End If

        Return io_sourceConnection
    End Function

    'Sets the source connection Module
    Public Property SourceConnectionModule() As ConnectionModule
        Get
            Return io_sourceConnectionModule
        End Get
        Set(ByVal ae_value As ConnectionModule)
            io_sourceConnectionModule = ae_value
        End Set
    End Property

    ''' <summary>
    ''' Relays each row number from the report's retrieval as a SourceRowAdded event.
    ''' </summary>
    Private Sub SourceRowRetrieved(ByVal o As Object, ByVal e As Sybase.DataWindow.RowRetrievedEventArgs)
        Me.OnSourceRowAdded(New RowFocusChangedEventArgs(e.RowNumber))
    End Sub

    Protected Sub OnCleanupStarting()
        RaiseEvent CleanupStarting(Me, New EventArgs)
    End Sub

    Protected Sub OnSourceReportInitialised()
        RaiseEvent SourceReportInitialised(Me, New EventArgs)
    End Sub

    Protected Sub OnStatusChanged(ByVal e As StatusChangedEventArgs)
        RaiseEvent StatusUpdate(Me, e)
    End Sub

    Protected Sub OnSourceRowFocusChanged(ByVal e As RowFocusChangedEventArgs)
        RaiseEvent SourceRowFocusChanged(Me, e)
    End Sub

    Protected Sub OnImportStarting(ByVal e As CancelEventArgs)
        RaiseEvent ProcessingListStarting(Me, e)
    End Sub

    ''' <summary>
    ''' Logs and messages the final ii_processedCount before listeners receive
    ''' ProcessingListFinished.
    ''' </summary>
    Protected Sub OnImportFinished()
        AppObject.GetLogger().WriteLine("Processed Items: " & ii_processedCount, LOG_SECTION)
        OnMessage(GetTitle() & " finished after processing " & ii_processedCount & " items.")
        RaiseEvent ProcessingListFinished(Me, New EventArgs)
    End Sub

    Protected Sub OnSourceRetrieved(ByVal e As StatusChangedEventArgs)
        RaiseEvent SourceRetrieved(Me, e)
    End Sub

    Protected Sub OnSourceRetrieved(as_message As String)
        OnSourceRetrieved(new StatusChangedEventArgs(as_message))
    End Sub

    Protected Sub OnSourceRowAdding()
        RaiseEvent SourceRowAdding(Me, New EventArgs)
    End Sub

    Protected Sub OnSourceRowAdded(e As RowFocusChangedEventArgs)
        RaiseEvent SourceRowAdded(Me, e)
    End Sub

    ''' <summary>
    ''' Only the DataStore factory is released here, and only on explicit disposal. The report and
    ''' connection fields are released by CleanupIntegrationItem.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        If disposing Then
            If io_dataStoreFactory IsNot Nothing Then
                io_dataStoreFactory.Dispose()
                io_dataStoreFactory = Nothing
            End If
        End If
    End Sub
End Class
