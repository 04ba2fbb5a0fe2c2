' Keeps one ConnectionManager per connection name for an App, in a concurrent dictionary keyed by
' the upper-cased name that lookups, replacements and closes all share. Lookups go through
' GetConnectionManager, which calls GetNewConnectionManager only on a miss. That method always
' builds a manager for the SYSTEM name. Other names get one only while external connections are
' allowed, either from an integration extension found through the PsSystem extension ID or as a
' plain ConnectionManager. Turning external connections off closes every cached manager except
' SYSTEM, and managers removed, replaced or still cached at Dispose are disposed here.
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports WeldaVan.Configuration
Imports WeldaVan.Integration

Namespace Database
<LogSection>
Public Class ConnectionFactory
    Inherits BaseObject

    ''' <summary>
    ''' Name of the CRM connection itself. It is already upper case, so it matches dictionary keys
    ''' directly, which SetAllowExternalConnection relies on when it passes it as the exclusion to
    ''' CloseAllConnections.
    ''' </summary>
    Public Const CRM_CONNECTION_NAME As String = "SYSTEM"

    Protected Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass

    ''' <summary>
    ''' Keys are upper-cased connection names. A value may be Nothing when SetConnectionManager
    ''' stores one.
    ''' </summary>
    Private _connections As ConcurrentDictionary(Of String, ConnectionManager)
    ''' <summary>
    ''' Starts True in the constructor; while False, GetNewConnectionManager returns Nothing for
    ''' every name but SYSTEM.
    ''' </summary>
    Private _allowExternalConnections As Boolean
    Private _extensionManager As Extensibility.ExtensionFactory
    Private _disableNewConnections As Boolean

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject, False)
        Me._connections = New ConcurrentDictionary(Of String, ConnectionManager)
        Me._allowExternalConnections = True
    End Sub

    Public Function GetExtensionFactory() As Extensibility.ExtensionFactory
        If _extensionManager Is Nothing Then
            Me._extensionManager = New Extensibility.ExtensionFactory("Integration:IntegrationExtension", Me._appObject)
        End If
        Return _extensionManager
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        ' We don't really need this in a TransactionFactory
        Return Nothing
    End Function

    Public Function GetAllowExternalConnections() As Boolean
        Return Me._allowExternalConnections
    End Function

    ''' <summary>
    ''' Disabling closes and disposes every cached manager except SYSTEM, so later lookups of other
    ''' names reach GetNewConnectionManager and get Nothing. Enabling closes nothing; new managers
    ''' are built on the next miss.
    ''' </summary>
    Public Sub SetAllowExternalConnection(ab_allow As Boolean)
        AppObject.GetLogger.WriteLine("SetAllowExternalConnection: " & ab_allow, LOG_SECTION)
        Me._allowExternalConnections = ab_allow
        If ab_allow = False Then
            Me.CloseAllConnections(New String() {CRM_CONNECTION_NAME})
        End If
    End Sub

    <ComVisible(False)>
    Public Function GetConnectionManager() As ConnectionManager
        Return Me.GetConnectionManager(CRM_CONNECTION_NAME)
    End Function

    <ComVisible(False)>
    Public Function GetConnectionManager(ByVal as_connectionName As String) As ConnectionManager
        Dim connectionManager As ConnectionManager = Nothing
        Dim connectionNameUppercase As String = UCase(as_connectionName)
        
        ' Try to get the connection without a lock, it will probably be there most of the time
        If Not Me._connections.TryGetValue(connectionNameUppercase, connectionManager) Then

            'Ok so it did not exist before, we need to lock before going forward
            SyncLock Me._connections


                ' Someone could have locked/obtained the lock since I failed the first attempt above and added it already
                ' I need to try and access the Value using data already checked before I attempted the get
                connectionManager = Me._connections.GetOrAdd(connectionNameUppercase, Function(v) Me.GetNewConnectionManager(as_connectionName))
                ' GetOrAdd has already stored the Nothing the factory returned. Removing by key
                ' and value together drops only that entry and leaves a real manager under the
                ' same key untouched.
                If connectionManager Is Nothing Then
                    DirectCast(Me._connections, ICollection(Of KeyValuePair(Of String, ConnectionManager))).Remove(New KeyValuePair(Of String, ConnectionManager)(connectionNameUppercase, Nothing))
                End If
            End SyncLock

        End If

        ' Existing entries are read without locking. Misses are created under the lock, so
        ' concurrent callers share one manager per name. A Nothing result is returned but not kept
        ' in the cache.
        Return connectionManager
    End Function

    ''' <summary>
    ''' Resolves the name for an operating company and module through PsSystem, then uses the cached
    ''' lookup above.
    ''' </summary>
    Public Function GetConnectionManager(operatingCompany As String, connectionModule As ConnectionModule) As ConnectionManager
        Return GetConnectionManager(_appObject.GetPsSystem.GetConnectionName(operatingCompany, connectionModule))
    End Function

    ''' <summary>
    ''' Builds a new manager and never touches the cache. A manager got by calling this directly is
    ''' not tracked, so this factory will not dispose it.
    ''' </summary>
    Public Function GetNewConnectionManager(connectionName As String) As ConnectionManager
        AppObject.GetLogger.WriteLine("GetNewConnectionManager: " & connectionName, LOG_SECTION)
        ' SYSTEM matches in any case, is created under the constant's spelling, and does not
        ' depend on the external-connection flag.
        Select Case UCase(connectionName)
            Case CRM_CONNECTION_NAME
                AppObject.GetLogger.WriteLine("GetNewConnectionManager: SYSTEM", LOG_SECTION)
                Return New ConnectionManager(CRM_CONNECTION_NAME, Me._appObject, Me)
            Case Else
                AppObject.GetLogger.WriteLine("GetNewConnectionManager: Other", LOG_SECTION)
                If Me.GetAllowExternalConnections() Then
                    AppObject.GetLogger.WriteLine("GetNewConnectionManager: External Connection Allowed", LOG_SECTION)
                    ' non-CRM connection
                    Dim extension As BaseIntegrationExtension = DirectCast(Me.GetExtensionFactory.GetExtension(AppObject.GetPsSystem.GetExtensionID(connectionName)), BaseIntegrationExtension)
                    ' With no extension for the name's extension ID, a plain ConnectionManager is
                    ' used; otherwise the extension builds its own manager and is given this
                    ' factory.
                    If extension Is Nothing Then
                        AppObject.GetLogger.WriteLine("GetNewConnectionManager: Extension is nothing", LOG_SECTION)
                        Return New ConnectionManager(connectionName, Me._appObject, Me)
                    Else
                        AppObject.GetLogger.WriteLine("GetNewConnectionManager: Extension Loaded", LOG_SECTION)
                        Return extension.GetNewConnectionManager(connectionName, Me)
                    End If
                Else
                    ' External connections are off. This Nothing is not cached by
                    ' GetConnectionManager and makes GetConnectionManagerNonSafe throw.
                    Return Nothing
                End If

        End Select

    End Function

    Public Function GetNewConnectionManager(operatingCompany As String, connectionModule As ConnectionModule) As ConnectionManager
        Return GetNewConnectionManager(_appObject.GetPsSystem.GetConnectionName(operatingCompany, connectionModule))
    End Function

    ''' <summary>
    ''' Turns a missing manager into an InvalidOperationException naming the connection, so callers
    ''' below never call a method on Nothing.
    ''' </summary>
    Private Function GetConnectionManagerNonSafe(ByVal as_connectionName As String) As ConnectionManager
        Dim connectionManager As ConnectionManager = Me.GetConnectionManager(as_connectionName)

        If connectionManager IsNot Nothing Then
            Return connectionManager
        Else
            Throw New InvalidOperationException("Unable to get an available transaction because the connection manager for '" & as_connectionName & "' cannot be loaded.")
        End If
    End Function

    Public Function GetAvailableTransactionAndSetInUse(ByVal as_connectionName As String) As Transaction
        Return GetConnectionManagerNonSafe(as_connectionName).GetAvailableTransactionAndSetInUse()
    End Function

    ''' <summary>
    ''' Works under the same lock GetConnectionManager uses for creation and disposes the previous
    ''' manager before adding. Nothing may be stored, and CloseAllConnections and Dispose both skip
    ''' such entries.
    ''' </summary>
    Public Sub SetConnectionManager(ByVal as_connectionName As String, ByVal ao_connectionManager As ConnectionManager)
        Dim connectionNameUpperCase As String = UCase(as_connectionName)
        Dim connectionManager As ConnectionManager = Nothing

        SyncLock Me._connections
            If Me._connections.TryRemove(connectionNameUpperCase, connectionManager) Then
                If connectionManager IsNot Nothing Then connectionManager.Dispose()
                connectionManager = Nothing
            End If

            Me._connections.TryAdd(connectionNameUpperCase, ao_connectionManager)
        End SyncLock
    End Sub

    Private disposedValue As Boolean

    ''' <summary>
    ''' Disposes each cached manager and the extension factory and drops both references. The base
    ''' Dispose runs on every call.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Me._connections IsNot Nothing Then
                    For Each connectionManager In Me._connections.ToList()
                        If connectionManager.Value IsNot Nothing Then connectionManager.Value.Dispose()
                        ' Don't need to remove it since we are going to release the collection when we release the conn factory
                    Next
                    Me._connections = Nothing
                End If

                If Me._extensionManager IsNot Nothing Then
                    Me._extensionManager.Dispose()
                    Me._extensionManager = Nothing
                End If
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Sub EnableNewConnections()
        Me._disableNewConnections = False
    End Sub

    Public Sub DisableNewConnections()
        Me._disableNewConnections = True
    End Sub

    Public Sub CloseAllConnections()
        Me.CloseAllConnections(New String() {})
    End Sub

    ''' <summary>
    ''' Exclusions are compared exactly with the upper-cased keys, so a name must be given in upper
    ''' case to be kept. Nothing means no exclusions.
    ''' </summary>
    Public Sub CloseAllConnections(exclusionList As IEnumerable(Of String))
        AppObject.GetLogger.WriteLine("CloseAllConnections called, current count= " & Me._connections.Count, LOG_SECTION)
        If exclusionList Is Nothing Then
            AppObject.GetLogger.WriteLine("Exclusion List is null", LOG_SECTION)
            exclusionList = New String() {}
        End If

        Dim removeList As New List(Of String)
        ' Keys are collected first and removed afterwards. If another caller removes a key in
        ' between, TryRemove fails and that key is skipped.
        For Each conn In From item In Me._connections Where Not exclusionList.Contains(item.Key)
            removeList.Add(conn.Key)
        Next
        Dim out As ConnectionManager = Nothing
        For Each connectionManagerName In removeList
            AppObject.GetLogger.WriteLine("Attempting to remove: " & connectionManagerName, LOG_SECTION)
            If Me._connections.TryRemove(connectionManagerName, out) Then
                ' Entries can be Nothing when SetConnectionManager stored Nothing.
                If out IsNot Nothing Then
                    out.Dispose()
                    out = Nothing
                End If
            End If
        Next
        AppObject.GetLogger.WriteLine("Outstanding Connection Manager Count: " & Me._connections.Count, LOG_SECTION)
    End Sub
End Class
End Namespace
