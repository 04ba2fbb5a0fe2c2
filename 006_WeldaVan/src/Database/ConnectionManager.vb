' Manages database access for one named connection along two separate paths: a pool of DataWindow
' Transaction objects guarded by _transactionLock, and a pool of ADO.NET ODBC or OLE DB
' connections kept as a concurrent stack of idle connections plus a concurrent dictionary of
' lent-out ones. Transaction callers go through the Transaction property, which reuses an idle
' live transaction or creates and connects a new one. ExecuteScalar, ExecuteReader and
' ExecuteNonQuery borrow a pooled connection, bind positional parameters, run the command and give
' the connection back. Both paths retry up to five times when a failure is classified as a lost
' connection, discarding the dead transaction or connection first. The connection string comes
' from the app for the name SYSTEM and otherwise from a query through the factory's connection
' manager, cached per instance.
Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Reflection
Imports System.ComponentModel
Imports System.Threading
Imports System.Data.OleDb
Imports System.Collections.Concurrent

Namespace Database
<WeldaVan.Configuration.LogSection()>
Partial Public Class ConnectionManager
    Implements IDisposable

    Private Shared ReadOnly LOG_SECTION As String = Configuration.FileLogger.GetLogSectionClass()
    ''' <summary>
    ''' Native ODBC error codes that count as a lost connection, consulted only for errors whose
    ''' source is the driver named in HandleDbException(OdbcException).
    ''' </summary>
    Private SQL_DISCONNECT_ERROR_CODES As Integer() = {11}

    ''' <summary>
    ''' Serializes choosing, creating and marking transactions; both constructors take it from the
    ''' app. Monitor locks are re-entrant, so a method already holding it may read the Transaction
    ''' property, which locks it again.
    ''' </summary>
    Protected _transactionLock As Object

    ''' <summary>
    ''' Pooled DataWindow transactions. The Transaction property adds to it, and
    ''' GetAvailableTransaction removes dead or destroy-after-use entries.
    ''' </summary>
    Private _transactions As New List(Of Transaction)

    Dim _operatingCompany As String
    Dim _isConnected As Boolean = False
    ''' <summary>
    ''' Pool size that the Transaction property compares the transaction count against before it
    ''' creates a transaction.
    ''' </summary>
    Dim _maxPoolSize As Integer = 200
    Dim _waits As Integer = 0
    Dim _connectionName As String
    Dim _hasBeenConnected As Boolean = False
    Dim _cleanUpThread As Thread
    Dim _app As App
    ''' <summary>
    ''' Cache for non-SYSTEM connection strings; while it compares equal to an empty string,
    ''' GetConnectionString runs its lookup query again.
    ''' </summary>
    Dim _connectionString As String = ""
    Dim _connectionFactory As ConnectionFactory
    Dim _system As PsSystem
    ''' <summary>
    ''' Defaults to ODBC; a subclass switches to OLE DB through SetConnectionMethod, and
    ''' GetNewConnection consults it for every new connection.
    ''' </summary>
    Dim _connectionMethod As ConnectionMethod = ConnectionMethod.Odbc
    ''' <summary>
    ''' Idle ADO.NET connections. Because this is a stack, the most recently released connection is
    ''' handed out first.
    ''' </summary>
    Dim _availableConnections As New ConcurrentStack(Of IDbConnection)
    ''' <summary>
    ''' Connections currently lent out, keyed and valued by the same object so the dictionary serves
    ''' as a thread-safe set. Only connections found here are pushed back or disposed by
    ''' ReleaseConnection and DestroyConnection.
    ''' </summary>
    Dim _inUseConnections As New ConcurrentDictionary(Of IDbConnection, IDbConnection)

    ' ********************************************************************************
    '   Constructor
    ' ********************************************************************************
    Public Sub New(ByVal connectionName As String, ByVal app As App, connectionFactory As ConnectionFactory)
        _connectionName = connectionName
        _connectionFactory = connectionFactory
        _app = app
        _app.GetLogger.WriteLine("Creating new Connection Manager: name=" & _connectionName, LOG_SECTION)

        ' Trim turns Nothing into an empty string in Visual Basic, so a missing and a blank name
        ' both throw; the check runs after the log line, so the attempt is still logged.
        If Trim(_connectionName) = "" Then Throw New ArgumentNullException("connectionName")
        _transactionLock = AppObject.GetSyncLockObject()
    End Sub

    ''' <summary>
    ''' Creates the PsSystem helper on first use and keeps it until Dispose. It is built from _app,
    ''' so _app must be set before the first call.
    ''' </summary>
    Protected Function GetSystem() As PsSystem
        If _system Is Nothing Then
            _system = New PsSystem(_app)
        End If
        Return _system
    End Function

    ' ********************************************************************************
    '   Constructor
    ' ********************************************************************************
    Public Sub New(ByVal as_opco As String, ByVal ao_connectionModule As ConnectionModule, ByVal ao_app As App, ao_connectionFactory As ConnectionFactory)
        _app = ao_app
        _connectionFactory = ao_connectionFactory
        ' _app and the factory are assigned first because GetSystem builds PsSystem from _app; the
        ' connection name is then looked up from the operating company and module rather than
        ' passed in. This path has no blank-name check.
        _connectionName = GetSystem().GetConnectionName(as_opco, ao_connectionModule)

        _app.GetLogger.WriteLine("Creating new Connection Manager: opco=" & as_opco & ", module= " & ao_connectionModule & ", name=" & _connectionName, LOG_SECTION)
        _operatingCompany = as_opco
        _transactionLock = AppObject.GetSyncLockObject()
    End Sub

    ''' <summary>
    ''' The name of connection manager
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConnectionName As String
        Get
            Return _connectionName
        End Get
    End Property

    Public ReadOnly Property AppObject As WeldaVan.App
        Get
            Return _app
        End Get
    End Property

    Public Function GetConnectionMethod() As ConnectionMethod
        Return _connectionMethod
    End Function

    Protected Sub SetConnectionMethod(method As ConnectionMethod)
        _connectionMethod = method
    End Sub

    ''' <summary>
    ''' The list of currently initialized transactions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property TransactionList As List(Of Transaction)
        Get
            ' Returns the pool's own list object, so changes made through it act on the pool
            ' directly.
            Return _transactions
        End Get
    End Property

    ''' <summary>
    ''' Returns a connected transaction from the pool, either reusing an idle live one or creating,
    ''' connecting and adding a new one. It does not set InUse itself. Callers that need exclusive
    ''' use, such as GetFixedTransaction and GetAvailableTransactionAndSetInUse, set it while still
    ''' holding _transactionLock, so two threads cannot pick the same idle transaction.
    ''' </summary>
    Protected Overridable ReadOnly Property Transaction As Transaction
        Get
            SyncLock _transactionLock
                Dim lo_trans As Transaction = Nothing

                _app.GetLogger.WriteLine("Transaction - Entered", "transaction")

                ' Every branch returns, so the loop body runs only once.
                While True

                    lo_trans = GetAvailableTransaction()

                    If lo_trans Is Nothing Then
                        _app.GetLogger.WriteLine("Transaction count: " & _transactions.Count & ", max count: " & _maxPoolSize, "transaction")
                        ' Example: with 3 transactions all in use and _maxPoolSize at 200, a
                        ' fourth is created, connected and added before it is returned.
                        If _transactions.Count < _maxPoolSize Then
                            lo_trans = GetNewTransactionObject(AppObject())
                            _app.GetLogger.WriteLine("Received new transaction object", "transaction")
                            ' Connect runs before Add, so if it throws, the new transaction never
                            ' enters the pool.
                            Connect(lo_trans)
                            _transactions.Add(lo_trans)
                            _app.GetLogger.WriteLine("Transaction - About to return tranaction 0.5", "transaction")
                            Return lo_trans
                        Else
                            ' At or above _maxPoolSize a new transaction is still created,
                            ' connected and added, and _waits is reset to zero.
                            lo_trans = GetNewTransactionObject(AppObject())
                            Connect(lo_trans)
                            _transactions.Add(lo_trans)
                            _waits = 0
                            _app.GetLogger.WriteLine("Transaction - About to return tranaction 1", "transaction")
                            Return lo_trans
                        End If
                    Else
                        _app.GetLogger.WriteLine("Transaction - About to return tranaction 2", "transaction")
                        Return lo_trans
                    End If

                End While

            End SyncLock

        End Get
    End Property

    ''' <summary>
    ''' Scans from the last index down so RemoveAt never shifts an entry that has not been visited
    ''' yet. Entries flagged DestroyAfterUse are disconnected and dropped even if in use. Idle
    ''' entries flagged ConnectionDied are dropped without a Disconnect call. The first idle live
    ''' entry found, the most recently added one, is returned. Callers hold _transactionLock because
    ''' List is not thread-safe.
    ''' </summary>
    Private Function GetAvailableTransaction() As Transaction
        _app.GetLogger.WriteLine("GetAvailableTransaction, There are " & TransactionList.Count & " transactions.", "transaction")
        For i As Integer = _transactions.Count - 1 To 0 Step -1
            If _transactions(i).DestroyAfterUse Then
                _transactions(i).Disconnect()
                _app.GetLogger.WriteLine("Transaction disconnected and about to destroy: " & _transactions(i).Name)
                _transactions.RemoveAt(i)
            ElseIf Not _transactions(i).InUse Then
                If _transactions(i).ConnectionDied Then
                    _app.GetLogger.WriteLine("Transaction died and about to destroy: " & _transactions(i).Name)
                    _transactions.RemoveAt(i)
                Else
                    _app.GetLogger.WriteLine("GetAvailableTransaction, use transaction: " & _transactions(i).Name, "transaction")
                    ' A stack trace goes to the separate transaction_stacktrace section only when
                    ' more than one transaction exists.
                    If TransactionList.Count > 1 Then
                        _app.GetLogger.WriteLine(My.Application.Info.StackTrace, "transaction_stacktrace")
                    End If
                    Return _transactions(i)
                End If
            End If
        Next
        _app.GetLogger.WriteLine("GetAvailableTransaction, no transactions available", "transaction")
        Return Nothing
    End Function

    Public Function GetAvailableTransactionAndSetInUse() As Transaction
        Return GetAvailableTransactionAndSetInUse(False)
    End Function

    ''' <summary>
    ''' Makes up to five attempts, each taking a transaction and marking it InUse under the lock.
    ''' With ensureConnected it runs the liveness query on that transaction. A -308 DbErrorException
    ''' or TransactionException hands the transaction to ValidateTransactionObject, which flags it
    ''' for destruction, so the next attempt picks another. After five failed checks the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetAvailableTransactionAndSetInUse(ByVal ensureConnected As Boolean) As Transaction
        For i As Integer = 1 To 5
            _app.GetLogger.WriteLine("GetAvailableTransactionAndSetInUse - waiting on io_transactionLock", "transaction")

            Dim ao_trans As Transaction
            SyncLock _transactionLock
                _app.GetLogger.WriteLine("GetAvailableTransactionAndSetInUse - Aquired lock", "transaction")
                ao_trans = Transaction
                ao_trans.InUse = True
            End SyncLock

            If ensureConnected Then
                Try
                    _app.GetLogger.WriteLine("GetAvailableTransactionAndSetInUse - About to check if connected", "transaction")

                    Using ds As WeldaVan.DataWindow.DataStore = GetPerformIsLiveQueryDataStore()
                        ' FixedTransaction keeps the DataStore on the given transaction, so the
                        ' query tests exactly that connection.
                        ds.FixedTransaction = True
                        ds.Transaction = ao_trans
                        ds.Retrieve()
                    End Using
                Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -308
                    ' The check goes through the connection manager returned by the shared app's
                    ' factory, which need not be this instance. The attempt number lets it give up
                    ' on the fifth try, and its Boolean result is ignored here.
                    App.SharedInstance.GetConnectionFactory().GetConnectionManager().ValidateTransactionObject(ao_trans, ex, i)
                    Continue For
                Catch ex As Sybase.DataWindow.TransactionException When ex.SqlDbCode = -308
                    App.SharedInstance.GetConnectionFactory().GetConnectionManager().ValidateTransactionObject(ao_trans, ex, i)
                    Continue For
                End Try

                _app.GetLogger.WriteLine("GetAvailableTransactionAndSetInUse - About to return (was valid)", "transaction")
                Return ao_trans
            Else
                _app.GetLogger.WriteLine("GetAvailableTransactionAndSetInUse - About to return (did not check if valid)", "transaction")
                Return ao_trans
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Overridable so a subclass can supply a different liveness query; the DataStore is bound to
    ''' this manager's connection name.
    ''' </summary>
    Public Overridable Function GetPerformIsLiveQueryDataStore() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_system_performislivequery", AppObject, ConnectionName)
    End Function

    ''' <summary>
    ''' The new transaction is connected but never added to _transactions. The pool therefore never
    ''' reuses it, Disconnect() never closes it, and the caller owns it.
    ''' </summary>
    Public Overridable Function GetOneOffTransaction(ByVal appObject As App) As Transaction
        _app.GetLogger.WriteLine("GetOneOffTransaction", "transaction")
        Dim ao_trans As Transaction
        SyncLock _transactionLock
            ao_trans = GetNewTransactionObject(appObject)
            Reconnect(ao_trans)
            Return ao_trans
        End SyncLock
    End Function

    Public Overridable ReadOnly Property IsConnected As Boolean
        Get
            ' Stays False until SetIsConnected(True) has run at least once, whatever _isConnected
            ' holds.
            If Not _hasBeenConnected Then
                Return False
            End If
            Return _isConnected
        End Get
    End Property
    Public Overridable Property HasBeenConnected As Boolean
        Get
            Return _hasBeenConnected
        End Get
        Set(value As Boolean)
            _hasBeenConnected = value
        End Set
    End Property
    ''' <summary>
    ''' Setting True also records that a connection was made. Setting False leaves HasBeenConnected
    ''' alone, so it still reports True after Disconnect.
    ''' </summary>
    Protected Sub SetIsConnected(ab_isConnected As Boolean)
        If (ab_isConnected) Then
            _hasBeenConnected = True
        End If
        _isConnected = ab_isConnected
    End Sub

    ''' <summary>
    ''' Makes up to five attempts, fetching the connection string anew on each; a blank string is
    ''' rethrown at once through the InvalidOperationException catch. Transaction errors and
    ''' DbErrorException -103 ask the app through AttempReconnect whether to retry, and are
    ''' otherwise rethrown. Returns 1 and marks the manager connected when the transaction reports
    ''' connected, otherwise -200. For example, -200 results after five attempts that each failed
    ''' with a retry granted.
    ''' </summary>
    Public Overridable Function Connect(ao_transaction As Transaction) As Long
        For i As Integer = 1 To 5
            Try
                _app.GetLogger.WriteLine("Connect, Connection :" & _connectionName, "transaction")
                Dim as_conn = GetConnectionString()
                If Trim(as_conn) = "" Then
                    Throw New InvalidOperationException("GetConnectionString for connection '" & _connectionName & "' returned nothing.")
                End If

                ao_transaction.DbParameter = as_conn
                ' The prefix test ignores case: a string starting with provider= gets the first
                ' DbmsType value, and any other string gets the second.
                If Left(UCase(ao_transaction.DbParameter), "PROVIDER=".Length) = "PROVIDER=" Then
                    ao_transaction.Dbms = CType(6, Sybase.DataWindow.DbmsType)
                Else
                    ao_transaction.Dbms = CType(5, Sybase.DataWindow.DbmsType)
                End If

                _app.GetLogger.WriteLine("Connect, about to connect.", "transaction")
                ao_transaction.Connect()
                _app.GetLogger.WriteLine("Connect, Transaction :" & ao_transaction.Name & " is connected without error", "transaction")
            Catch ex As InvalidOperationException
                _app.GetLogger.WriteLine("Connect, Invalid Operation Exception: " & vbCrLf & ex.ToString(), "transaction")
                ' An already-connected transaction ends the loop instead of failing, and the
                ' IsConnected check below then reports success.
                If ex.Message = "Transaction is already connected." Then
                    Exit For
                End If
                Throw
            Catch ex As Sybase.DataWindow.TransactionException
                If AttempReconnect() Then
                    Continue For
                End If
                Throw
            Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -103
                If AttempReconnect() Then
                    Continue For
                End If
                Throw
            Catch ex As Exception
                Throw
            End Try

            ' Reached only after a successful Connect; retries happen only through Continue For.
            Exit For
        Next

        If ao_transaction.IsConnected Then
            SetIsConnected(True)
            Return 1
        End If

        Return -200
    End Function

    ''' <summary>
    ''' Raises OnDisconnected first. Only if no handler set Retry is OnConnectionToDatabaseLost
    ''' raised, with fresh event args so an earlier flag cannot carry over. True tells Connect to
    ''' try again.
    ''' </summary>
    Private Function AttempReconnect() As Boolean
        Dim dce As New DisconnectedEventArgs()
        _app.OnDisconnected(dce)

        If dce.Retry Then
            Return True
        End If

        dce = New DisconnectedEventArgs()
        _app.OnConnectionToDatabaseLost(dce)

        If dce.Retry Then
            Return True
        End If

        Return False
    End Function

    Public Overridable Function Reconnect(ao_transaction As Transaction) As Long
        Return Connect(ao_transaction)
    End Function

    ''' <summary>
    ''' SYSTEM, in any letter case, always uses the app's own connection string. Any other name is
    ''' read once from dba.system_dbconnections through the factory's connection manager and cached
    ''' in _connectionString. A result that compares equal to an empty string leaves the cache
    ''' looking unfetched, so the query runs again on the next call.
    ''' </summary>
    Public Overridable Function GetConnectionString() As String
        Dim ls_connectionString As String
        Select Case UCase(_connectionName)
            Case "SYSTEM"
                ls_connectionString = _app.GetConnectionString("powerbuilder")
            Case Else
                _app.GetLogger.WriteLine("GetConnectionString Connection name: " & _connectionName, LOG_SECTION)
                If _connectionString = "" Then
                    ls_connectionString = CStr(_connectionFactory.GetConnectionManager.ExecuteScalar("Select parameters from dba.system_dbconnections where connection_name = ?", _connectionName))
                    _app.GetLogger.WriteLine("GetConnectionString Retrieved connection string.", LOG_SECTION)
                    _connectionString = ls_connectionString
                Else
                    ls_connectionString = _connectionString
                End If
        End Select
        _app.GetLogger.WriteLine("GetConnectionString: " & _connectionName, LOG_SECTION)
        Return ls_connectionString
    End Function

    ''' <summary>
    ''' Returns a pooled transaction without marking it InUse.
    ''' </summary>
    Public Overridable Function GetTransactionObject() As Transaction
        Return Transaction
    End Function

    ''' <summary>
    ''' Marks the transaction InUse under the same lock that chose it, so other callers of the
    ''' Transaction property skip it until InUse is cleared.
    ''' </summary>
    Public Overridable Function GetFixedTransaction() As Transaction
        _app.GetLogger.WriteLine("GetFixedTransaction", "transaction")

        SyncLock _transactionLock
            Dim ao_trans As Transaction = Transaction
            ao_trans.InUse = True
            Return ao_trans
        End SyncLock
    End Function

    ''' <summary>
    ''' Disconnects and disposes every pooled transaction, every idle connection and every lent-out
    ''' connection, including ones callers are still using. It then empties all three collections
    ''' and marks the manager disconnected. One-off transactions and connections are untouched.
    ''' Always returns 1.
    ''' </summary>
    Public Overridable Function Disconnect() As Long
        For Each ao_trans As Transaction In _transactions
            Disconnect(ao_trans)
            ao_trans.Dispose()
        Next

        _transactions.Clear()

        For Each ao_connection As IDbConnection In _availableConnections
            Disconnect(ao_connection)
            ao_connection.Dispose()
        Next
        _availableConnections.Clear()

        For Each c As KeyValuePair(Of IDbConnection, IDbConnection) In _inUseConnections
            Disconnect(c.Value)
            c.Value.Dispose()
        Next
        _inUseConnections.Clear()

        SetIsConnected(False)
        Return 1
    End Function

    Public Overridable Function Disconnect(ao_transaction As Transaction) As Long
        ' Disconnects only a connected transaction, so repeated calls do nothing further; always
        ' returns 1.
        If ao_transaction.IsConnected Then
            ao_transaction.Disconnect()
        End If
        Return 1
    End Function

    Public Overridable Function Disconnect(ao_connection As IDbConnection) As Long
        ' Closes only a connection that is not already closed; always returns 1.
        If ao_connection.State <> ConnectionState.Closed Then
            ao_connection.Close()
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Gets a new transaction object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetNewTransactionObject(ByVal appObject As WeldaVan.App) As Transaction
        _app.GetLogger.WriteLine("GetNewTransactionObject", "transaction")
        Dim ao_trans As New Transaction(appObject)
        Return ao_trans
    End Function

    ''' <summary>
    ''' Marks the failed transaction dead, destroy-after-use and free, so the next
    ''' GetAvailableTransaction disconnects and removes it. On the fifth attempt (ai_currentCount 5)
    ''' it returns False. Otherwise it borrows another transaction without a liveness check, so this
    ''' call does not lead into a further validation, and releases that transaction's lock if it is
    ''' connected. All other paths return True.
    ''' </summary>
    Public Function ValidateTransactionObject(ByVal transaction As Transaction, ex As Exception, ai_currentCount As Integer) As Boolean
        AppObject.GetLogger.WriteLine("ValidateTransactionObject: " & ex.ToString(), "transaction")

        If transaction IsNot Nothing Then
            transaction.ConnectionDied = True
            transaction.DestroyAfterUse = True
            transaction.InUse = False
        End If

        If ai_currentCount >= 5 Then
            Return False
        End If

        ' Check if server still running, try to get another transaction object.
        Dim lo_trans As Transaction = GetAvailableTransactionAndSetInUse()

        If lo_trans IsNot Nothing AndAlso lo_trans.IsConnected Then
            lo_trans.ReleaseLock()
            Return True
        End If

        If transaction IsNot Nothing Then
            transaction.ConnectionDied = True
        End If

        Return True
    End Function

    ''' <summary>
    ''' The operating company.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property OperatingCompany As String
        Get
            Return _operatingCompany
        End Get
        Set(value As String)
            _operatingCompany = value
        End Set
    End Property

    Public Overridable Function GetOdbcConnectionString() As String
        ' SYSTEM reads the app's odbc-keyed string, and other names reuse GetConnectionString;
        ' either way the connectstring wrapper is removed.
        Select Case UCase(_connectionName)
            Case "SYSTEM"
                Return StripConnectstringWrapper(_app.GetConnectionString("odbc"))
            Case Else
                Return StripConnectstringWrapper(GetConnectionString())
        End Select
    End Function

    Public Overridable Function GetOleDbConnectionString() As String
        ' Same as the ODBC variant but reads the app's oledb-keyed string for SYSTEM.
        Select Case UCase(_connectionName)
            Case "SYSTEM"
                Return StripConnectstringWrapper(_app.GetConnectionString("oledb"))
            Case Else
                Return StripConnectstringWrapper(GetConnectionString())
        End Select
    End Function

    ''' <summary>
    ''' The prefix test ignores case. Example: ConnectString='Key=1;Other=2' becomes Key=1;Other=2.
    ''' Without a closing quote only the prefix is cut, and a string without the prefix comes back
    ''' unchanged.
    ''' </summary>
    Private Function StripConnectstringWrapper(as_connstr As String) As String
        If Not as_connstr.ToLower().StartsWith("connectstring='") Then
            Return as_connstr
        End If
        Dim ls_connstr As String = Nothing
        ls_connstr = as_connstr.Substring("connectstring='".Length)
        If ls_connstr.EndsWith("'") Then
            ls_connstr = ls_connstr.Substring(0, ls_connstr.Length - 1)
        End If
        Return ls_connstr
    End Function

    ''' <summary>
    ''' Returns an already-open connection; any Open failure reaches the caller.
    ''' </summary>
    Protected Overridable Function GetOdbcConnection() As OdbcConnection
        Dim ao_connection As New OdbcConnection()
        ao_connection = New OdbcConnection(GetOdbcConnectionString())
        ao_connection.Open()
        Return ao_connection
    End Function

    Protected Overridable Function GetOleDbConnection() As OleDbConnection
        Dim ao_connection As New OleDbConnection(GetOleDbConnectionString())
        ao_connection.Open()
        Return ao_connection
    End Function

    ''' <summary>
    ''' Opens a new connection of this manager's connection method.
    ''' </summary>
    Protected Overridable Function GetNewConnection() As IDbConnection
        ' Every pooled connection is created here, so the connection method decides the type of
        ' all later commands.
        If GetConnectionMethod() = ConnectionMethod.OleDb Then Return GetOleDbConnection()
        Return GetOdbcConnection()
    End Function

    ''' <summary>
    ''' All pooled-connection commands pass through here; overridable so a subclass can change the
    ''' translation.
    ''' </summary>
    Public Overridable Function TranslateSql(ByVal sql As String) As String
        Return WeldaVan.SqlTranslation.SqlAnywhereTranslator.Translate(sql)
    End Function

    Public Overridable Function GetConnectionAndTranslateSql(ByRef sql As String, Optional ByVal forceNewConnection As Boolean = False) As IDbConnection
        ' sql is ByRef so the caller's command text becomes the translated form. The base
        ' TranslateSql hands it to the shared SQL Anywhere translator.
        sql = TranslateSql(sql)
        Return GetConnectionAndSetInUse(forceNewConnection)
    End Function

    ''' <summary>
    ''' Retries up to five times, and attempts after the first force a new connection so the same
    ''' stale pooled one is not picked again. When HandleDbException classifies the failure as a
    ''' lost connection, the connection is disposed and dropped from the in-use set, so
    ''' ReleaseConnection in Finally finds nothing to return; the fifth such failure is rethrown.
    ''' Other exceptions propagate at once, and Finally still returns their connection to the pool.
    ''' </summary>
    Public Overridable Function ExecuteScalar(ByVal sql As String, ByVal ParamArray args() As Object) As Object
        Dim ao_connection As IDbConnection = Nothing

        For i As Integer = 1 To 5
            Try
                Using command As IDbCommand = PrepareConnection(sql, args, i > 1)
                    ao_connection = command.Connection
                    ' Returning from inside Using disposes the command, and Finally then pushes
                    ' the connection back as idle.
                    Return command.ExecuteScalar()
                End Using
            Catch ex As InvalidOperationException When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Catch ex As Exception When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Finally
                ReleaseConnection(ao_connection)
            End Try
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Runs on the caller's transaction and its connection, with no retry, no pooling and no SQL
    ''' translation.
    ''' </summary>
    Public Overridable Function ExecuteScalar(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As Object
        Dim ao_connection As IDbConnection = Nothing
        Using command As IDbCommand = PrepareConnection(sql, trans, args)
            ao_connection = command.Connection
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Same retry and pooling as ExecuteScalar, but a DBNull result comes back as Nothing.
    ''' </summary>
    Public Overridable Function ExecuteScalarOrDefault(ByVal sql As String, ByVal ParamArray args() As Object) As Object
        Dim ao_connection As IDbConnection = Nothing

        For i As Integer = 1 To 5
            Try
                Using command As IDbCommand = PrepareConnection(sql, args, i > 1)
                    ao_connection = command.Connection
                    Dim ao_result As Object = command.ExecuteScalar()

                    If TypeOf ao_result Is DBNull Then
                        Return Nothing
                    End If

                    Return ao_result
                End Using
            Catch ex As InvalidOperationException When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Catch ex As Exception When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Finally
                ReleaseConnection(ao_connection)
            End Try
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Example: a boxed 42 casts to Integer. A value whose type cannot be cast to T raises
    ''' InvalidCastException and yields Nothing, which is the default of T, such as 0 for Integer.
    ''' </summary>
    Public Overridable Function ExecuteScalarOrDefault(Of T)(ByVal sql As String, ByVal ParamArray args() As Object) As T
        Dim result As Object = ExecuteScalarOrDefault(sql, args)
        Try
            result = CType(result, T)
            Return CType(result, T)
        Catch ex As InvalidCastException
            Return Nothing
        End Try
    End Function

    Public Overridable Function ExecuteScalarOrDefault(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As Object
        Dim ao_connection As IDbConnection = Nothing
        Using command As IDbCommand = PrepareConnection(sql, trans, args)
            ao_connection = command.Connection
            Dim ao_result As Object = command.ExecuteScalar()

            If TypeOf ao_result Is DBNull Then
                Return Nothing
            End If

            Return ao_result
        End Using
    End Function

    Public Overridable Function ExecuteScalarOrDefault(Of T)(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As T
        ' Unlike the pooled generic overload, an invalid cast is not caught here and reaches the
        ' caller.
        Return CType(ExecuteScalarOrDefault(sql, trans, args), T)
    End Function

    ''' <summary>
    ''' With no inner exception, only the closed-connection message raised by System.Data counts as
    ''' a lost connection. Otherwise an inner ODBC or OLE DB exception is classified by its own
    ''' overload, and anything else is not retried.
    ''' </summary>
    Private Function HandleDbException(ex As InvalidOperationException) As Boolean
        If ex.InnerException Is Nothing Then
            If ex.Source = "System.Data" AndAlso ex.Message = "ExecuteScalar requires an open and available Connection. The connection's current state is closed." Then
                Return True
            End If
            Return False
        End If
        Dim ao_odbcException As OdbcException = TryCast(ex.InnerException, OdbcException)
        If ao_odbcException IsNot Nothing Then
            Return HandleDbException(ao_odbcException)
        End If

        Dim ao_oleDbException As OleDbException = TryCast(ex.InnerException, OleDbException)
        If ao_oleDbException IsNot Nothing Then
            Return HandleDbException(ao_oleDbException)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Any error whose message contains timeout, in any case, is retryable. Beyond that, errors
    ''' from the driver named in the Source check are matched against SQL_DISCONNECT_ERROR_CODES
    ''' across all errors. Other sources look only at the first error's native code, -308.
    ''' </summary>
    Private Function HandleDbException(ex As OdbcException) As Boolean
        Dim ao_error As OdbcError
        For Each ao_error In ex.Errors
            If ao_error.Message.IndexOf("timeout", StringComparison.InvariantCultureIgnoreCase) > -1 Then
                Return True
            End If
        Next

        If ex.Source.ToUpper() = "SQLSRV32.DLL" Then
            Return (From odbcError In ex.Errors
                    Where SQL_DISCONNECT_ERROR_CODES.Contains(CInt(odbcError.NativeError))
                    Select odbcError).Count() > 0
        Else
            Return ex.Errors.Count > 0 AndAlso ex.Errors(0).NativeError = -308
        End If
    End Function

    Private Function HandleDbException(ex As OleDbException) As Boolean
        ' Only the first error's native code is checked.
        Return ex.Errors.Count > 0 AndAlso ex.Errors(0).NativeError = -308
    End Function

    ''' <summary>
    ''' Used by the retry filters. It dispatches on the runtime type and returns False for any other
    ''' type, so such exceptions skip the Catch and propagate without retry.
    ''' </summary>
    Public Function HandleDbException(ex As Exception) As Boolean

        Dim ao_invalidOperationException As InvalidOperationException = TryCast(ex, InvalidOperationException)
        If ao_invalidOperationException IsNot Nothing Then
            Return HandleDbException(ao_invalidOperationException)
        End If

        Dim ao_odbcException As OdbcException = TryCast(ex, OdbcException)
        If ao_odbcException IsNot Nothing Then
            Return HandleDbException(ao_odbcException)
        End If

        Dim ao_oleDbException As OleDbException = TryCast(ex, OleDbException)
        If ao_oleDbException IsNot Nothing Then
            Return HandleDbException(ao_oleDbException)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Retries like ExecuteScalar but always takes a pooled connection first, on every attempt.
    ''' </summary>
    Public Overridable Function ExecuteReader(ByVal sql As String, ByVal ParamArray args() As Object) As IDataReader
        Dim ao_connection As IDbConnection = Nothing

        For i As Integer = 1 To 5
            Try
                Using command As IDbCommand = PrepareConnection(sql, args)
                    ao_connection = command.Connection
                    ' The reader closes the connection when it is closed. Taken out of
                    ' _inUseConnections here, the connection is not pushed back into the pool by
                    ' the ReleaseConnection in Finally while the returned reader still uses it.
                    Dim ao_reader As IDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
                    _inUseConnections.TryRemove(ao_connection, ao_connection)
                    Return ao_reader
                End Using
            Catch ex As InvalidOperationException When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Catch ex As Exception When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Finally
                ReleaseConnection(ao_connection)
            End Try
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' The reader uses the caller's transaction connection, and closing the reader leaves that
    ''' connection open because CloseConnection is not requested.
    ''' </summary>
    Public Overridable Function ExecuteReader(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As IDataReader
        Dim ao_connection As IDbConnection = Nothing
        Using command As IDbCommand = PrepareConnection(sql, trans, args)
            ao_connection = command.Connection
            Return command.ExecuteReader()
        End Using
    End Function

    ''' <summary>
    ''' Same retry and pooling as ExecuteReader, returning the count from ExecuteNonQuery.
    ''' </summary>
    Public Overridable Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray args() As Object) As Integer
        Dim ao_connection As IDbConnection = Nothing

        For i As Integer = 1 To 5
            Try
                Using command As IDbCommand = PrepareConnection(sql, args)
                    ao_connection = command.Connection
                    Return command.ExecuteNonQuery()
                End Using
            Catch ex As InvalidOperationException When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Catch ex As Exception When HandleDbException(ex)
                DestroyConnection(ao_connection)
                If i = 5 Then
                    Throw
                End If
            Finally
                ReleaseConnection(ao_connection)
            End Try
        Next

        Return Nothing
    End Function

    Public Overridable Function ExecuteNonQuery(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As Integer
        Dim ao_connection As IDbConnection = Nothing
        Using command As IDbCommand = PrepareConnection(sql, trans, args)
            ao_connection = command.Connection
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Borrows a connection already marked in use, translates sql and binds args as positional
    ''' parameters. The caller must release or destroy command.Connection afterwards, as the Execute
    ''' methods do in Finally. A Nothing args array binds no parameters.
    ''' </summary>
    Protected Overridable Function PrepareConnection(ByVal sql As String, ByVal args() As Object, Optional ByVal forceNewConnection As Boolean = False) As IDbCommand
        Dim ao_connection As IDbConnection = GetConnectionAndTranslateSql(sql, forceNewConnection)

        Dim command As IDbCommand = ao_connection.CreateCommand()
        command.CommandText = sql

        If args IsNot Nothing Then
            For i = 0 To UBound(args)
                If TypeOf command Is OdbcCommand Then
                    ' ODBC and OLE DB bind parameters by position to "?" markers, not by name, so
                    ' args must be in the same order as the "?" placeholders in sql. The "@argN"
                    ' names only label them. Nothing is sent as DBNull.Value.
                    DirectCast(command, OdbcCommand).Parameters.AddWithValue("@arg" & i, If(args(i) Is Nothing, DBNull.Value, args(i)))
                ElseIf TypeOf command Is OleDbCommand Then
                    DirectCast(command, OleDbCommand).Parameters.AddWithValue("@arg" & i, If(args(i) Is Nothing, DBNull.Value, args(i)))
                Else
                    Throw New InvalidOperationException("Unsupported connection type. Only ODBC and OLEDB are currently supported.")
                End If
            Next
        End If

        Return command
    End Function

    Protected Overridable Function PrepareConnection(ByVal sql As String, ByVal transaction As IDbTransaction, ByVal args() As Object, Optional ByVal forceNewConnection As Boolean = False) As IDbCommand
        ' The connection comes from the transaction, so it is never added to _inUseConnections and
        ' needs no release; forceNewConnection has no effect here.
        Dim ao_connection As IDbConnection = transaction.Connection
        Dim command As IDbCommand = ao_connection.CreateCommand()
        command.CommandText = sql
        command.Transaction = transaction

        If args IsNot Nothing Then
            For i = 0 To UBound(args)
                If TypeOf command Is OdbcCommand Then
                    ' Nothing is sent as DBNull.Value, as in the pooled-connection overload.
                    DirectCast(command, OdbcCommand).Parameters.AddWithValue("@arg" & i, If(args(i) Is Nothing, DBNull.Value, args(i)))
                ElseIf TypeOf command Is OleDbCommand Then
                    DirectCast(command, OleDbCommand).Parameters.AddWithValue("@arg" & i, If(args(i) Is Nothing, DBNull.Value, args(i)))
                Else
                    Throw New InvalidOperationException("Unsupported connection type. Only ODBC and OLEDB are currently supported.")
                End If
            Next
        End If

        Return command
    End Function

    ''' <summary>
    ''' Opens a connection outside the pool's tracking, so the caller must close it, because
    ''' Disconnect() never sees it.
    ''' </summary>
    Public Function GetOneOffConnection() As IDbConnection
        Return GetNewConnection()
    End Function

    ''' <summary>
    ''' Reuses the most recently released idle connection unless forceNewConnection is set or the
    ''' stack is empty. Either way, the connection is recorded in _inUseConnections before it is
    ''' returned. A reused connection is not tested, so a dropped one shows up as an error during
    ''' execution, which the retry loops handle.
    ''' </summary>
    Public Function GetConnectionAndSetInUse(Optional ByVal forceNewConnection As Boolean = False) As IDbConnection
        Dim ao_connection As IDbConnection = Nothing
        If Not forceNewConnection AndAlso _availableConnections.TryPop(ao_connection) Then
            _inUseConnections.TryAdd(ao_connection, ao_connection)
        Else
            ao_connection = GetNewConnection()
            _inUseConnections.TryAdd(ao_connection, ao_connection)
        End If

        Return ao_connection
    End Function

    ''' <summary>
    ''' Only a connection recorded as in use goes back on the idle stack. One already destroyed, or
    ''' removed as ExecuteReader does, returns False and stays out of the pool. Nothing returns
    ''' True, so Finally blocks can call this before any connection was obtained.
    ''' </summary>
    Public Function ReleaseConnection(ByVal connection As IDbConnection) As Boolean
        If connection IsNot Nothing Then
            If _inUseConnections.TryRemove(connection, connection) Then

                _availableConnections.Push(connection)
                Return True
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Disposes the connection only if it is still recorded as in use. A second call, or a later
    ''' ReleaseConnection for the same object, therefore does nothing.
    ''' </summary>
    Public Function DestroyConnection(ByVal connection As IDbConnection) As Boolean
        If connection IsNot Nothing Then
            If _inUseConnections.TryRemove(connection, connection) Then
                connection.Dispose()
                connection = Nothing
                Return True
            End If
            Return False
        End If
        Return True
    End Function

#Region " IDisposable Support "
    ' To detect redundant calls to IDisposable
    Private disposedValue As Boolean

    ''' <summary>
    ''' Cleans up only once. Errors from Disconnect are swallowed so the PsSystem helper is still
    ''' disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    Disconnect()
                Catch ex As Exception
                End Try

                If _system IsNot Nothing Then
                    _system.Dispose()
                    _system = Nothing
                End If
            End If
        End If

        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function Clone() As ConnectionManager
        Throw New NotImplementedException("The close feature has not been implemented")

    End Function

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
