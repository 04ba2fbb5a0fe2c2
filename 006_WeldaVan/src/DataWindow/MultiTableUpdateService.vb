' Writes one DataStore's rows to several database tables in turn, inside a single transaction.
' AddToUpdate records settings for each table, keyed by lower-cased table name. UpdateData
' snapshots the DataStore's full state and the item status of each table's first key column. For
' each table it calls ApplyUpdate, which points the DataStore's update table, where option and
' column flags at that table and rebuilds row statuses from the snapshot, then runs the
' DataStore's own update. Afterwards it optionally resets update flags and commits; any exception
' restores the snapshot and rolls back.
Imports System.ComponentModel
Imports WeldaVan.Configuration
Imports WeldaVan.Database
Imports Sybase.DataWindow

Namespace DataWindow
  ''' <summary>
  ''' Provides a service to perform multi-table updates on a Data Window.  Multi-table
  ''' updates allow for different tables within a data window to be updated.
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable()>
  <LogSection>
  Public Class MultiTableUpdateService
    Inherits BaseObject

    ''' <summary>
    ''' Section name passed with every log line this class writes.
    ''' </summary>
    Private Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass
    ''' <summary>
    ''' Holds a reference to the datawindow object be that DataStore or Datawindow
    ''' </summary>
    ''' <remarks></remarks>
    <NonSerialized> _
    Private _dataWindow As DataStore
    ''' <summary>
    ''' Update settings for each table, keyed by lower-cased table name. UpdateData processes them
    ''' in the dictionary's enumeration order, and a later AddToUpdate for the same key replaces the
    ''' earlier settings.
    ''' </summary>
    Private io_updateCharacteristics As Dictionary(Of String, UpdateCharacteristics)
    ''' <summary>
    ''' Snapshot taken at the start of UpdateData. It is restored if any step throws, which undoes
    ''' values and statuses changed by the copy, increment and status steps.
    ''' </summary>
    Private _fullState As Sybase.DataWindow.DataWindowFullState
    ''' <summary>
    ''' For each settings object, the item status of its first key column for each row, with index 0
    ''' holding row 1. Built at the start of each UpdateData, changed by ApplyUpdate when a copy
    ''' alters a key column, and cleared in the Finally.
    ''' </summary>
    Private _pkStatuses As Dictionary(Of UpdateCharacteristics, List(Of ItemStatus))

#Region " Constructors "
    ''' <summary>
    ''' Initialises a new instance of the
    ''' <see cref="MultiTableUpdateService">MultiTableUpdateService</see>
    ''' class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' Leaves the DataStore unset; the table-only AddToUpdate overload, ApplyUpdate and
      ' UpdateData all dereference it.
      MyBase.New(App.SharedInstance)

      io_updateCharacteristics = New Dictionary(Of String, UpdateCharacteristics)
    End Sub

    ''' <summary>
    ''' Initialises a new instance of the 
    ''' <see cref="MultiTableUpdateService">MultiTableUpdateService</see>
    ''' class
    ''' </summary>
    ''' <param name="ao_dataStore">A DataStore derived Class object from which the instance of the 
    ''' <see cref="MultiTableUpdateService">MultiTableUpdateService</see>
    ''' class should be created from.</param>
    ''' <remarks>This constructor is the preferred method of instantiation.</remarks>
    Public Sub New(ao_dataStore As DataStore)
      MyBase.New(ao_dataStore.GetAppObject)

      io_updateCharacteristics = New Dictionary(Of String, UpdateCharacteristics)
      _dataWindow = ao_dataStore
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Returns the update characteristics collection.  This property is Read-Only.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UpdateCharacteristics As Dictionary(Of String, UpdateCharacteristics)
      Get
        ' Returns the live dictionary, so callers can add copy or increment columns to registered
        ' settings before UpdateData runs.
        Return io_updateCharacteristics
      End Get
    End Property

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Adds a table to be multi-table Updated.
    ''' </summary>
    ''' <param name="table">Table Name</param>
    ''' <param name="keyColumns">List of key columns on the table to update.</param>
    ''' <remarks>Key and updateable columns are determined according to the values of
    ''' previously set properties in the DataStore columns associated to those tables.
    ''' <para>To add a table to be updated, it is needed to specify the key columns of
    ''' that table and the updateable columns will be determined by the pbValues <see cref="DWColumn"></see> properties</para>
    ''' <para>If pbValues are not set, use instead the other AddToUpdate methods where</para>
    ''' <para>additional properties are exposed.</para></remarks>
    Public Sub AddToUpdate(table As String, keyColumns As IEnumerable(Of String))
      ' A column counts as updateable when its lower-cased DBName contains a dot and the part
      ' before the first dot equals the table name without owner; its lower-cased control name is
      ' collected. Example: "Customer" becomes "dba.customer", and a column cust_name with DBName
      ' "customer.name" is added. If nothing matches, the list is empty and the next overload
      ' throws.
      Dim ls_updateableColumns As New List(Of String)
      Dim ls_field As String
      Dim ls_table As String
      Dim lsa_parts() As String
      Dim ls_tableNoOwner As String = ""

      ls_table = table.ToLower
      ' Splits at the first dot only: "dba.customer" keeps its owner, and a bare name gets the dba
      ' owner. With "a.b.c" the bare name is "b.c", which never equals the part before a DBName's
      ' first dot.
      lsa_parts = Split(ls_table, ".", 2)
      Select Case lsa_parts.Count
        Case 1
          ls_tableNoOwner = lsa_parts.First
          ls_table = "dba." & ls_tableNoOwner
        Case 2
          ls_tableNoOwner = lsa_parts(1)
      End Select

      For Each lo_col As DWColumn In _dataWindow.GetControlObjects(ControlType.Column).Values
        ls_field = lo_col.DBName.ToLower
        lsa_parts = Split(ls_field, ".")

        If lsa_parts.Count > 1 Then
          If lsa_parts(0) = ls_tableNoOwner Then
            ls_updateableColumns.Add(lo_col.Name.ToLower)
          End If
        End If
      Next

      AddToUpdate(ls_table, keyColumns, ls_updateableColumns)
    End Sub

    Public Sub AddToUpdate(table As String, keyColumns As IEnumerable(Of String),
                           updateColumns As IEnumerable(Of String))

      ' Defaults: key columns are not updated in place, and the where clause uses key and
      ' updateable columns.
      AddToUpdate(table, keyColumns, updateColumns, False, UpdateType.KeyAndUpdatable)
    End Sub

    Public Sub AddToUpdate(table As String, keyColumns As IEnumerable(Of String),
                           updateColumns As IEnumerable(Of String), keyInPlace As Boolean,
                           whereOption As UpdateType)
      Dim lo_updateCharacteristics As UpdateCharacteristics


      '--Validate object
      If table Is Nothing Then Throw New ArgumentNullException("table")
      If table.Trim = "" Then Throw New ArgumentException("A table name has not been specified.", "table")
      ' Lower-cased so keys ignore case, but no dba owner is added here, unlike the two-argument
      ' overload. So "customer" and "dba.customer" become separate entries.
      table = table.ToLower


      If keyColumns Is Nothing Then Throw New ArgumentNullException("keyColumns")
      ' Names in both lists are later compared with lower-cased control names, so they must be
      ' lower case to take effect.
      If keyColumns.Count = 0 Then Throw New ArgumentException("No key columns have been specified.")
      If updateColumns Is Nothing Then Throw New ArgumentNullException("updateColumns")
      If updateColumns.Count = 0 Then Throw New ArgumentException("No updateable columns have been specified.")

      Select Case whereOption
        Case UpdateType.KeyAndTimestamp, UpdateType.KeyAndUpdatable, UpdateType.KeyOnly
        Case Else
          Throw New ArgumentOutOfRangeException("whereOption", "An invalid where option has been specified.")
      End Select

      '--Create object
      lo_updateCharacteristics = New UpdateCharacteristics
      With lo_updateCharacteristics
        .Table = table
        .WhereOption = whereOption
        .UpdateKeyInPlace = keyInPlace
        .UpdateableColumns = updateColumns
        .KeyColumns = keyColumns
      End With

      If io_updateCharacteristics.ContainsKey(table) Then
        io_updateCharacteristics(table) = lo_updateCharacteristics
      Else
        io_updateCharacteristics.Add(table, lo_updateCharacteristics)
      End If
    End Sub

#End Region

#Region " Private methodes "
    ''' <summary>
    ''' Applies the specified update characteristics to the data source.
    ''' </summary>
    ''' <param name="characteristics">Update characteristics.</param>
    ''' <remarks></remarks>
    Private Sub ApplyUpdate(characteristics As UpdateCharacteristics)

      ' Only valid inside UpdateData, because the copy and status steps read _pkStatuses. Steps
      ' run in order: update table and where settings, flags on every column, copied values,
      ' incremented values, then row statuses.
      _dataWindow.GetAppObject.GetLogger.WriteLine("About to set update table for " & characteristics.Table,
                                                   LOG_SECTION)
      _dataWindow.Table.UpdateTable = characteristics.Table
      _dataWindow.Table.UpdateWhere = characteristics.WhereOption
      _dataWindow.Table.UpdateKeyInPlace = characteristics.UpdateKeyInPlace

      _dataWindow.GetAppObject.GetLogger.WriteLine("About to get columns for " & characteristics.Table,
                                                   LOG_SECTION)
      Dim lo_cols As Dictionary(Of String, BaseDataWindowChild) = _dataWindow.GetControlObjects(ControlType.Column)
      Dim lo_col As DWColumn
      Dim ls_toValue As String
      Dim ls_fromValue As String
      Dim ls_fromField As String
      Dim ls_toField As String

      ' || Set update and key columns ||
      _dataWindow.GetAppObject.GetLogger.WriteLine("About to set update and key columns for " & characteristics.Table,
                                                   LOG_SECTION)
      _dataWindow.SetModifyDelay(True)
      ' Sets the flags on every column, not just the listed ones, so flags from the previously
      ' applied table never carry over.
      For Each a_kvp As KeyValuePair(Of String, BaseDataWindowChild) In lo_cols
        lo_col = CType(a_kvp.Value, DWColumn)
        If characteristics.UpdateableColumns.Contains(lo_col.Name.ToLower) Then
          lo_col.Updateable = True
        Else
          lo_col.Updateable = False
        End If

        If characteristics.KeyColumns.Contains(lo_col.Name.ToLower) Then
          lo_col.Key = True
        Else
          lo_col.Key = False
        End If
      Next
      _dataWindow.SetModifyDelay(False)

      '--Deal with copy columns
      _dataWindow.GetAppObject.GetLogger.WriteLine("About to set copy columns for " & characteristics.Table,
                                                   LOG_SECTION)
      ' CopyColumns maps target column to source column. In each row where the two values differ
      ' as strings, the source value is written to the target. If the target is in KeyColumns,
      ' that row's captured status becomes DataModified. Example: row 2 with target 10 and source
      ' 12 gets 12, and for a key target it will be updated.
      If (Not characteristics.CopyColumns Is Nothing) Then
        For Each kvp In characteristics.CopyColumns
          ls_toField = kvp.Key
          ls_fromField = kvp.Value
          For i As Integer = 1 To _dataWindow.RowCount
            ls_toValue = _dataWindow.GetItem(i, ls_toField)
            ls_fromValue = _dataWindow.GetItem(i, ls_fromField)

            If ls_toValue <> ls_fromValue Then
              _dataWindow.SetItem(i, ls_toField, ls_fromValue)

              If characteristics.KeyColumns.Contains(ls_toField) Then
                _pkStatuses(characteristics)(i - 1) = ItemStatus.DataModified
              End If
            End If
          Next
        Next
      End If

      '--Set the increment fields
      _dataWindow.GetAppObject.GetLogger.WriteLine("About to set increments for " & characteristics.Table,
                                                   LOG_SECTION)
      ' Runs before row statuses are rebuilt, so the statuses below, not the item changes made by
      ' the copy and increment steps, decide which rows are updated.
      SetIncrementFields(characteristics)

      '--set row statuses
      _dataWindow.GetAppObject.GetLogger.WriteLine("About to set row statuses for " & characteristics.Table,
                                                   LOG_SECTION)
      ' A row becomes DataModified if its captured first-key status was DataModified; any other
      ' captured status becomes NotModified. Example: captured NotModified, DataModified,
      ' NotModified marks only row 2. Because statuses come from the snapshot, each table sees the
      ' original modified rows, not those left by the previous table's update.
      If characteristics.KeyColumns.Count > 0 Then
        For i As Integer = 1 To _dataWindow.RowCount
          Dim li_status As Boolean = (_pkStatuses(characteristics)(i - 1) = ItemStatus.DataModified)
          If li_status Then
            _dataWindow.SetRowStatus(i, DataBuffer.Primary, RowStatus.DataModified)
          Else
            _dataWindow.SetRowStatus(i, DataBuffer.Primary, RowStatus.NotModified)
          End If
        Next
      End If

    End Sub

    Private Sub SetIncrementFields(characteristics As UpdateCharacteristics)
      If characteristics.IncrementFields Is Nothing Then Return

      Dim ldbl_increment As Integer
      Dim ls_incrementSet As String
      Dim ls_fieldName As String

      For Each kvp In characteristics.IncrementFields
        ls_fieldName = kvp.Key
        ls_incrementSet = kvp.Value

        ' A row whose field is null gets the next number for its increment set, written as text.
        ' Rows that already hold a value keep it, and each null cell uses up one number.
        For i As Integer = 1 To _dataWindow.RowCount
          If _dataWindow.IsItemNull(i, ls_fieldName) Then
            ldbl_increment = _appObject.GetPsSystem.GetNextPrimary(ls_incrementSet)
            _dataWindow.SetItem(i, ls_fieldName, CStr(ldbl_increment))
          End If
        Next
      Next
    End Sub
#End Region

#Region " Update "
    Public Function UpdateData() As Long
      Return UpdateData(True, True, True)
    End Function

    Public Function UpdateData(AcceptData As Boolean) As Long
      Return UpdateData(AcceptData, True)
    End Function

    Public Function UpdateData(AcceptData As Boolean, ResetUpdateFlag As Boolean) As Long
      Return UpdateData(AcceptData, ResetUpdateFlag, True)
    End Function

    Public Function UpdateData(AcceptData As Boolean, ResetUpdateFlag As Boolean, ab_autoCommit As Boolean) As Long
      Dim lo_transaction As Database.Transaction = Nothing
      ' Saved so the Finally can restore the DataStore's own setting.
      Dim lbl_fixedTransaction As Boolean = _dataWindow.FixedTransaction
      Dim lo_timer As Stopwatch

      Try
        _dataWindow.GetAppObject.GetLogger.WriteLine("MTU - Setting fullstate and transaction", LOG_SECTION)
        _fullState = _dataWindow.GetFullState()
        ' The transaction comes from the connection manager and is marked in use. It stays fixed
        ' on the DataStore for every table's update and is released in the Finally whatever the
        ' outcome.
        lo_transaction = _dataWindow.GetConnectionManager().GetAvailableTransactionAndSetInUse(True)
        _dataWindow.FixedTransaction = True
        _dataWindow.SetTransaction(lo_transaction)

        '--Set PK Statuses
        _dataWindow.GetAppObject.GetLogger.WriteLine("MTU - Setting PK Statuses", LOG_SECTION)
        ' Always Nothing here because the Finally clears it, so statuses are captured afresh on
        ' each call. A dot in the first key name becomes an underscore, so "customer.id" reads
        ' column customer_id.
        If _pkStatuses Is Nothing Then
          _pkStatuses = New Dictionary(Of UpdateCharacteristics, List(Of ItemStatus))

          For Each lokvp As KeyValuePair(Of String, UpdateCharacteristics) In io_updateCharacteristics
            Dim lo_statusList As New List(Of ItemStatus)
            If lokvp.Value.KeyColumns.Count > 0 Then
              For i As Integer = 1 To _dataWindow.RowCount
                lo_statusList.Add(_dataWindow.GetItemStatus(i, lokvp.Value.KeyColumns(0).Replace(".",
                                                                                                 "_"),
                                                            Sybase.DataWindow.DataBuffer.Primary))
              Next
            End If
            _pkStatuses.Add(lokvp.Value, lo_statusList)
          Next
        End If

        lo_timer = New Stopwatch
        _dataWindow.GetAppObject.GetLogger.WriteLine("MTU - About to perform updates loop", LOG_SECTION)
        ' Applies each table's settings, then times its update. The time is logged even when the
        ' update throws.
        For Each kvp As KeyValuePair(Of String, UpdateCharacteristics) In io_updateCharacteristics
          ApplyUpdate(kvp.Value)
          lo_timer.Reset()
          lo_timer.Start()
          Try
            _dataWindow.UpdateData(AcceptData, False, False)
          Finally
            lo_timer.Stop()
            _dataWindow.GetAppObject.GetLogger.WriteLine("MultiTableUpdateData: " & lo_timer.Elapsed.ToString &
                                                         " for: " & kvp.Key, LOG_SECTION)
          End Try
        Next
        ' Update flags are reset only once, after every table has been written.
        If ResetUpdateFlag Then _dataWindow.ResetUpdateStatus()

        ' When False, the updates are left uncommitted on the transaction.
        If ab_autoCommit Then
          lo_timer.Reset()
          lo_timer.Start()
          Try
            _dataWindow.GetAppObject.GetLogger.WriteLine("MTU - About to commit", LOG_SECTION)
            lo_transaction.Commit()
          Finally
            lo_timer.Stop()
            _dataWindow.GetAppObject.GetLogger.
                WriteLine("MultiTableUpdateData: " & lo_timer.Elapsed.ToString & " for Commit", LOG_SECTION)
          End Try
        End If
        _dataWindow.GetAppObject.GetLogger.WriteLine("MTU - Finished Successful Update", LOG_SECTION)

        ' Success returns 1; failures reach the caller as the rethrown exception, never as a
        ' return code.
        Return 1
      Catch ex As Exception
        ' Restores the snapshot and rolls back if a transaction was obtained, then rethrows with
        ' the original stack trace.
        _dataWindow.SetFullState(_fullState)
        If Not lo_transaction Is Nothing Then lo_transaction.Rollback()
        Throw
      Finally
        ' Runs on success and on failure: releases the transaction, restores the saved
        ' FixedTransaction setting and drops the key statuses.
        If Not lo_transaction Is Nothing Then
          lo_transaction.InUse = False
        End If
        _dataWindow.FixedTransaction = lbl_fixedTransaction
        _pkStatuses = Nothing
      End Try
    End Function
#End Region

#Region " Overrides "
    Protected Overrides Function GetNewInternalObject() As Object
      Return Nothing
    End Function
#End Region

  End Class
End Namespace
