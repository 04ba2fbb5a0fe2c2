Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports WeldaVan.Configuration
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports Sybase.DataWindow
Imports Sybase.DataWindow.[Shared]

Namespace DataWindow
<LogSection>
<ComVisible(False)>
Public Class DataStore
    Inherits Sybase.DataWindow.DataStore
    Implements IDataWindow
    Implements IPsDataWindowFullStateable

    Private Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass

    Dim _appObject As App
    Dim io_syncLock As New Object
    Private ib_logStackTraces As Boolean = False
    Private ib_hasChanged As Boolean = False
    Dim io_transaction As WeldaVan.Database.Transaction
    Dim io_incrementFields As List(Of KeyValuePair(Of String, String))
    Dim io_autoPopulateFields As List(Of KeyValuePair(Of String, String))
    'used for retrieving known controls
    Dim _controls As String()
    'used for setting original sort
    Private is_controls() As String
    Private Shared so_stacktraces As New List(Of String)
    'these two are used for retrieve by filter
    Private is_originalSqlSelect As String
    Private io_sort As New List(Of DWSort)
    'used for retrieving known controls
    Private io_retArgs As List(Of Object)
    'used for saving filter criteria in case we want to reapply again
    Private io_selectCriteria As List(Of WhereClause)
    'This flag is set to true if the datastore was created manually by code. This is used to ensure
    'we "re-create" it or reload the original saved syntax into the dataobject so the controls
    'collection gets reset and can subsequently be cached and reused.
    Private ib_createdFromSyntax As Boolean = False
    Private ib_fixedTransaction As Boolean = False
    Private is_originalSort As String
    Private ib_retrieved As Boolean = False
    Private io_table As Table
    Private is_stackTrace As String

    Private io_winMessageResponse As WinMessageResponse
    Private io_connectionManager As ConnectionManager

    Private _created As Boolean
    Private _delayModifyStatements As Boolean

    Private _originalSyntax As String

    'events here to handle specific app pb events
    Public Event DbCancelRequested As EventHandler


    Public Overloads Property FullStateDwName As String = ""

    Public Overloads Property ThrowDetailedSetItemError As Boolean = False

    Public Overloads Property StylesApplied As Boolean

    ''' <summary>
    ''' The data window name has been extracted out into a common function, that can be called by
    ''' whoever needs this information, as the data window object is read/write and is actually used
    ''' by us to maintain state.
    ''' </summary>
    ''' <returns>A string that is the data window name, that it was first initialized to uppon usage.
    ''' i.e. GetDataWindowObject</returns>
    ''' <remarks></remarks>
    Public Function GetDataWindowName() As String
        Return IIf(Trim(Me.DataWindowObject) <> "", Me.DataWindowObject, FullStateDwName)
    End Function

    Dim _modifySemaphore As Integer = 0 'keeps track of the amount of threads in modify at the moment
    Dim _context As String = ""

    Public ReadOnly Property RetrievingInDb As Boolean
        Get
            Return _retrievingInDb
        End Get
    End Property

    Dim _rowRetrieved As Boolean
    Dim _retrievingInDb As Boolean
    Dim _cancelRequested As Boolean

    Dim _originalSortString As String

    Private Sub DataStore_BeginRetrieve(sender As Object, e As Sybase.DataWindow.BeginRetrieveEventArgs) Handles Me.BeginRetrieve
        'pbm_dwnretrieveedit
        _retrievingInDb = True
        _rowRetrieved = False
        _cancelRequested = False
    End Sub

    Private Sub DataStore_DataWindowCreated(sender As Object, e As DataWindowCreatedEventArgs) Handles Me.DataWindowCreated
        _created = True

        If io_sort IsNot Nothing Then io_sort.Clear()

        _originalSortString = Me.GetSortString()
    End Sub

    Public Sub SetContext(context As String)
        Me._context = context
    End Sub

    Private Sub DataStore_EndRetrieve(sender As Object, e As Sybase.DataWindow.EndRetrieveEventArgs) Handles Me.EndRetrieve
        _retrievingInDb = False
    End Sub

    Private Sub DataStore_RowRetrieved(sender As Object, e As Sybase.DataWindow.RowRetrievedEventArgs) Handles Me.RowRetrieved
        '' pbm_dwnretrieverow
        _retrievingInDb = False
        _rowRetrieved = True

        If _cancelRequested Then
            e.Cancel = True
        End If
    End Sub

#Region "Miscellaneous"
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a DataStore with the specified app instance
    ''' </summary>
    ''' <param name="app">The app instance to use</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal app As App)
        _appObject = app
    End Sub

    ''' <summary>
    ''' Creates a new datastore object.
    ''' </summary>
    ''' <remarks>This constructor tries to load data window from the repository if it is there.</remarks>
    Public Sub New(ByVal dataWindowObject As String)
        Me.New(dataWindowObject, "")
    End Sub

    Public Sub New(ByVal dataWindowObject As String, initLibraryList As String)
        Me.New(dataWindowObject, initLibraryList, App.SharedInstance)
    End Sub

    Public Sub New(ByVal dataWindowObject As String, app As App)
        Me.New(dataWindowObject, "", app)
    End Sub

    ''' <summary>The old framework's Report constructor (020); its title is not kept, nothing reads it.</summary>
    Public Sub New(ByVal dataWindowObject As String, initLibraryList As String, title As String)
        Me.New(dataWindowObject, initLibraryList)
    End Sub

    Public Sub New(ByVal dataWindowObject As String, initLibraryList As String, app As App)
        Me.New(dataWindowObject, initLibraryList, app, Nothing)
    End Sub

    Public Sub New(ByVal dataWindowObject As String, app As App, connectionName As String)
        Me.New(dataWindowObject, "", app, connectionName)
    End Sub

    Public Sub New(ByVal dataWindowObject As String, initLibraryList As String, app As App, connectionName As String)
        'set our app object
        _appObject = app
        'establish what connection manager we want to use
        If Not String.IsNullOrEmpty(connectionName) Then
            io_connectionManager = _appObject.GetConnectionFactory.GetConnectionManager(connectionName)
        End If

        'setup our library list first based on the values we are given on the crm object
        Me.LibraryList = If(String.IsNullOrWhiteSpace(initLibraryList), InstallationShared.GetCrmLibraryList(app.VersionSetup.FolderFullPath), initLibraryList)

        'lets try to load the dataobject
        Try
            Me.DataWindowObject = dataWindowObject
        Catch ex As DataWindowLoadFailedException
            'if that duznt work then try the database
            Using factory As New DataStoreFactory(app)
                Dim l_syntax As String = factory.GetReportSyntaxFromDb(dataWindowObject)
                Me.Create(l_syntax)
            End Using
        End Try
        'save our original syntax
        _originalSyntax = Me.Syntax
    End Sub

    Public Function GetAppObject() As App
        Return _appObject
    End Function

    ''' <summary>
    ''' Creates the data window from the given syntax and remembers it as the original syntax.
    ''' </summary>
    Public Overloads Sub Create(ByVal syntax As String)
        MyBase.Create(syntax)
        ib_createdFromSyntax = True
        _originalSyntax = syntax
    End Sub

#End Region

#Region "Full State"

    ''' <summary>
    ''' Returns this instance as a <see cref="T:Sybase.DataWindow.DataWindowFullState" /> object.
    ''' </summary>
    Friend Overloads Function GetFullState() As DataWindowFullState Implements IPsDataWindowFullStateable.GetFullState
        Return MyBase.GetFullState()
    End Function

    Friend Function GetIncrementFields() As List(Of KeyValuePair(Of String, String)) Implements IPsDataWindowFullStateable.GetIncrementFields
        Return Me.AutoIncrementFields
    End Function

    Friend Function GetAutoPopulateFields() As List(Of KeyValuePair(Of String, String)) Implements IPsDataWindowFullStateable.GetAutoPopulateFields
        Return Me.AutoPopulatedFields
    End Function

    ''' <summary>
    ''' Assigns a DataWindowFullState object to this instance.
    ''' </summary>
    ''' <param name="fullState">A <see cref="T:Sybase.DataWindow.DataWindowFullState" /> object.</param>
    Friend Overloads Sub SetFullState(fullState As DataWindowFullState) Implements IPsDataWindowFullStateable.SetFullState
        MyBase.SetFullState(fullState)
    End Sub

    Friend Function GetUpdateCharacteristics() As List(Of UpdateCharacteristics) Implements IPsDataWindowFullStateable.GetUpdateCharacteristics
        'return null is their is no mulit table update service in palce
        If Me.Table.MultiTableUpdateService Is Nothing Then Return Nothing

        'initialize our list
        Dim list As New List(Of UpdateCharacteristics)

        'get our values
        For Each kv As KeyValuePair(Of String, UpdateCharacteristics) In Me.Table.MultiTableUpdateService.UpdateCharacteristics
            list.Add(kv.Value)
        Next

        Return list
    End Function


    ''' <summary>
    ''' Attempts to serialize the full state. If it succeeds, then it tries to unserialize.
    ''' Previous object state is thrown away.
    ''' </summary>
    Friend Sub SetPsFullState(fullState As PsDataWindowFullState)
        If fullState Is Nothing Then
            Throw New ArgumentNullException("fullState")
        End If
        Dim l_state As DataWindowFullState

        Me.FullStateDwName = Me.DataWindowObject
        l_state = DataWindowFullState.FromByteArray(fullState.SybaseFullState)

        SetFullState(l_state)

        io_autoPopulateFields = fullState.AutoPopulateFields
        io_incrementFields = fullState.IncrementFields
        'set up multi table update characteristics values
        If Not fullState.UpdateCharacteristics Is Nothing Then
            Me.Table.PerformMultiTableUpdates = True 'force it back to true, just in case it got reset
            For Each uc As UpdateCharacteristics In fullState.UpdateCharacteristics
                Me.Table.MultiTableUpdateService.UpdateCharacteristics.Add(uc.Table, uc)
            Next
        End If

        io_sort = fullState.Sort
    End Sub
#End Region

    ''' <summary>
    ''' Parses <paramref name="syntax" /> for errors. If it succeeds, then the errors will be returned as an empty
    ''' string, otherwise the errors will be returned in the string.
    ''' </summary>
    Public Overloads Function Describe(ByVal syntax As String) As String Implements IDataWindow.Describe
        Return MyBase.Describe(syntax)
    End Function

    ''' <summary>
    ''' Sets whether all Modify() calls on this object should be delayed until an affirmative call is made.
    ''' When delay is set to false, then all cached modify calls are run.
    ''' </summary>
    ''' <param name="delay"></param>
    ''' <remarks></remarks>
    Public Sub SetModifyDelay(ByVal delay As Boolean)
        If delay Then
            _modifySemaphore += 1
            _delayModifyStatements = True
        Else
            If _modifySemaphore > 0 Then
                _modifySemaphore -= 1
            End If

            If _modifySemaphore = 0 Then
                _delayModifyStatements = False
                Me.Modify("")
            End If
        End If
    End Sub

    Public Function GetModifyDelay() As Boolean
        Return _delayModifyStatements
    End Function

    Dim _modifyText As StringBuilder

    Public Overloads Sub Modify(ByVal syntax As String) Implements IDataWindow.Modify
        If _delayModifyStatements Then
            If _modifyText Is Nothing Then
                _modifyText = New StringBuilder
            Else
                _modifyText.Append(" ")
            End If
            _modifyText.Append(syntax)
        Else
            Dim l_syntax As String

            If _modifyText IsNot Nothing Then
                If Trim(syntax) <> "" Then
                    _modifyText.Append(" ")
                    _modifyText.Append(syntax)
                End If
                l_syntax = _modifyText.ToString
                _modifyText = Nothing
            Else
                l_syntax = syntax
            End If

            If Trim(l_syntax) <> "" Then
                MyBase.Modify(l_syntax)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Implements modification to the Sybase datawindow DataStore object to allow you set non syntax driven changes,
    ''' e.g. row focus rectangle, instead of generating an error. This is the same as issuing a modify command and then ignoring the return code
    ''' and catching the exception.
    ''' </summary>
    ''' <param name="syntax">The syntax to update with</param>
    ''' <param name="ignore">If not false, then the error messages are ignored.</param>
    ''' <remarks></remarks>
    Public Overloads Sub Modify(ByVal syntax As String, ByVal ignore As Boolean)
        If ignore = True Then
            Try
                MyBase.Modify(syntax)
            Catch ex As Exception

            End Try
        Else
            Me.Modify(syntax)
        End If
    End Sub

    ''' <summary>
    ''' Gets a control object from the data store by the objectname provided
    ''' </summary>
    ''' <returns>An instance of the specified control no nothing on failure</returns>
    ''' <remarks></remarks>
    Public Function GetControlObject(Of T)(objectName As String) As T Implements IDataWindow.GetControlObject
        If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then
            LoadControls()
        End If

        Return _controlObjects.Item(objectName)
    End Function

    Dim _controlObjects As New Dictionary(Of String, Object)

    Public Function GetChildControls() As Dictionary(Of String, Object) Implements IDataWindow.GetChildControls
        If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then
            LoadControls()
        End If

        Return _controlObjects
    End Function
    Public Function GetControlObjects(ByVal flag As ControlType) As Dictionary(Of String, BaseDataWindowChild) Implements IDataWindow.GetControlObjects
        Dim loADWChildren As New Dictionary(Of String, BaseDataWindowChild)
        Dim childControl As BaseDataWindowChild

        If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then
            LoadControls()
        End If

        For Each kv As KeyValuePair(Of String, Object) In _controlObjects.ToList
            childControl = CType(kv.Value, BaseDataWindowChild)

            Select Case childControl.GetControlType()
                Case ControlType.Column And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Bitmap And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Compute And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))

                Case ControlType.Ellipse And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Graph And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Groupbox And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Line And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Report And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.TableBlob And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Text And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Rectangle And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.RoundRectangle And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Button And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))
                Case ControlType.Datawindow And flag
                    loADWChildren.Add(kv.Key, CType(kv.Value, BaseDataWindowChild))

            End Select
        Next

        Return loADWChildren
    End Function
    Private Sub LoadControls()
        _controlObjects.Clear()

        _controls = Me.GetControls

        Dim liIndex As Integer
        Dim liLength = _controls.Length
        Dim dwControl As BaseDataWindowChild

        For liIndex = 1 To liLength
            dwControl = DWControlFactory.InitialiseControl(Me, _controls(liIndex - 1))
            If dwControl IsNot Nothing AndAlso Not _controlObjects.ContainsKey(dwControl.Name) Then
                _controlObjects.Add(dwControl.Name, dwControl)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns a <see cref="T:System.String" /> array of all control names in the data window
    ''' </summary>
    Public Function GetControls() As String() Implements IDataWindow.GetControls
        If _controls Is Nothing OrElse (_controls.Length = 1 AndAlso _controls(0) = "") Then

            _controls = Split(Me.Describe("DataWindow.Objects"), vbTab)
        End If
        Return _controls
    End Function

    ''' <summary>
    ''' Sets the controls property of this datastore to the given array of control names
    ''' </summary>
    Public Sub SetControls(ByVal controls As String()) Implements IDataWindow.SetControls
        _controls = controls
    End Sub


    Public Function GetControlType(ByVal columnName As String) As ControlType Implements IDataWindow.GetControlType
        Select Case LCase(Me.Describe(columnName + ".Type"))
            Case "datawindow"
                GetControlType = ControlType.Datawindow
            Case "bitmap"
                GetControlType = ControlType.Bitmap
            Case "button"
                GetControlType = ControlType.Button
            Case "column"
                GetControlType = ControlType.Column
            Case "compute"
                GetControlType = ControlType.Compute
            Case "graph"
                GetControlType = ControlType.Graph
            Case "groupbox"
                GetControlType = ControlType.Groupbox
            Case "line"
                GetControlType = ControlType.Line
            Case "ellipse"
                GetControlType = ControlType.Ellipse
            Case "rectangle"
                GetControlType = ControlType.Rectangle
            Case "report"
                GetControlType = ControlType.Report
            Case "roundrectangle"
                GetControlType = ControlType.RoundRectangle
            Case "tableblob"
                GetControlType = ControlType.TableBlob
            Case "text"
                GetControlType = ControlType.Text
            Case Else
                Return ControlType.Unknown
        End Select
    End Function

    Dim _table As Table
    Public ReadOnly Property Table() As Table Implements IDataWindow.Table
        Get
            If _table Is Nothing Then
                _table = New Table(Me)
            End If
            Return _table
        End Get
    End Property

#Region "GetItem*"
    ''' <summary>
    ''' Returns the item value of the column at the supplied row. Handles either datawindow styles supplied
    ''' columns as well as regular data type columns. Unlike the sybase function, this function takes
    ''' care of translating the data into an English or meaningful readable string format. Do use this
    ''' when you want to convert the result of dddw or radio buttons to something meaningful instead of just
    ''' stored code value.
    ''' </summary>
    ''' <param name="ai_row">The row number</param>
    ''' <param name="as_columnName">The name to fetch the item value from</param>
    ''' <returns>The string value of the item</returns>
    ''' <remarks></remarks>
    Public Function GetItem(ByVal ai_row As Integer, ByVal as_columnName As String) As String Implements IDataWindow.GetItem
        Return GetItem(ai_row, as_columnName, DataBuffer.Primary)
    End Function

    Public Function GetItem(ByVal ai_row As Integer, ByVal as_columnName As String, ao_buffer As Sybase.DataWindow.DataBuffer) As String
        Return GetItem(ai_row, as_columnName, ao_buffer, False)
    End Function

    Public Function GetItem(ByVal ai_row As Integer, ByVal as_columnName As String, ao_buffer As Sybase.DataWindow.DataBuffer, ab_orignalData As Boolean) As String

        Try
            Dim lsColumnName = as_columnName.ToLower()

            If ai_row = 0 Then Return ""

            Dim lenDataType As Sybase.DataWindow.DataType = GetColumnDataType(lsColumnName)

            If RowCount < ai_row Then Return ""
            If IsItemNull(ai_row, lsColumnName, ao_buffer, ab_orignalData) Then Return ""
            'Handle dddd and radio button style lookups...do it later

            ' Work out the column type
            Select Case lenDataType
                Case DataType.DATEONLY  ' Date
                    Return GetItemDate(ai_row, lsColumnName, ao_buffer, ab_orignalData).ToShortDateString()
                Case DataType.TIME      ' Time
                    Return GetItemDateTime(ai_row, lsColumnName, ao_buffer, ab_orignalData).ToShortTimeString()
                Case DataType.TIMESTAMP, DataType.DATETIME
                    Return GetItemDateTime(ai_row, lsColumnName, ao_buffer, ab_orignalData)
                Case DataType.DECIMAL
                    Return GetItemDecimal(ai_row, lsColumnName, ao_buffer, ab_orignalData)
                Case DataType.DOUBLE
                    Return GetItemDouble(ai_row, lsColumnName, ao_buffer, ab_orignalData)
                Case DataType.LINT 'no wprries about overflow of large
                    Dim lint As Integer
                    lint = GetItemDouble(ai_row, lsColumnName, ao_buffer, ab_orignalData)
                    Return lint
                Case DataType.UINT
                    Dim lflt As Single
                    lflt = GetItemDouble(ai_row, lsColumnName, ao_buffer, ab_orignalData)
                    Return lflt
                Case DataType.STRING
                    Return GetItemString(ai_row, lsColumnName, ao_buffer, ab_orignalData)
                Case DataType.ULONG
                    Return CInt(GetItemDouble(ai_row, lsColumnName, ao_buffer, ab_orignalData))
                Case Else
                    Return ""
            End Select

        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

#Region "SetItem()"

    ''' <summary>
    ''' Sets the item with correct data types. This is important when you set a
    ''' column whose data type is date to date rather than text.
    ''' </summary>
    ''' <param name="ai_row">The row number</param>
    ''' <param name="as_columnName">The column name</param>
    ''' <param name="as_value">The value to set it to</param>
    ''' <returns>1 on success, 0 error</returns>
    ''' <remarks></remarks>
    Public Function SetItem(ByVal ai_row As Integer, ByVal as_columnName As String, ByVal as_value As String) As Integer

        Try
            If GetColumnsEndingIn(as_columnName).Count < 1 Then Return -1

            ' Work out the column type
            Select Case GetColumnDataType(as_columnName)
                Case DataType.DATEONLY  ' Date
                    If IsDate(as_value) Then
                        Dim ld_date As Date = CDate(as_value)
                        Me.SetItemDate(ai_row, as_columnName, ld_date)
                    End If
                Case DataType.TIME      ' Time
                    If IsDate(as_value) Then
                        Dim ld_datetime As Date = CDate(as_value).AddYears(1900)
                        Dim ld_sqlDateTime As SqlTypes.SqlDateTime = ld_datetime
                        Me.SetItemSqlDateTime(ai_row, as_columnName, ld_sqlDateTime)
                    End If
                Case DataType.TIMESTAMP, DataType.DATETIME
                    If IsDate(as_value) Then
                        Dim ldt As DateTime = CDate(as_value)
                        Me.SetItemDateTime(ai_row, as_columnName, ldt)
                    End If
                Case DataType.DECIMAL
                    If IsNumeric(as_value) Then
                        Dim ldc As Decimal = CDec(as_value)
                        Me.SetItemDecimal(ai_row, as_columnName, ldc)
                    Else
                        Me.SetItemDecimal(ai_row, as_columnName, 0)
                    End If
                Case DataType.DOUBLE
                    If IsNumeric(as_value) Then
                        Dim lddb As Double = CDbl(as_value)
                        Me.SetItemDouble(ai_row, as_columnName, lddb)
                    Else
                        Me.SetItemDouble(ai_row, as_columnName, 0)
                    End If
                Case DataType.LINT ' Number menu set to long or ulong
                    Dim lint As Integer
                    If IsNumeric(as_value) AndAlso Integer.TryParse(System.Math.Round(CLng(as_value), MidpointRounding.AwayFromZero), lint) Then
                        Me.SetItemDecimal(ai_row, as_columnName, lint)
                    Else
                        Me.SetItemDecimal(ai_row, as_columnName, 0)
                    End If
                Case DataType.UINT
                    If IsNumeric(as_value) Then
                        Dim lflt As Single = CSng(as_value)
                        Me.SetItemDouble(ai_row, as_columnName, lflt)
                    Else
                        Me.SetItemDouble(ai_row, as_columnName, 0)
                    End If
                Case Sybase.DataWindow.DataType.STRING
                    Me.SetItemString(ai_row, as_columnName, as_value)
                Case DataType.ULONG
                    If IsNumeric(as_value) Then
                        Dim luint As ULong = CUInt(as_value)
                        Me.SetItemDouble(ai_row, as_columnName, luint)
                    Else
                        Me.SetItemDouble(ai_row, as_columnName, 0)
                    End If
                Case Else
                    Return -2
            End Select
            Return 1
        Catch ex As Exception
            If ThrowDetailedSetItemError Then
                Throw New Exception("Error setting item: " & as_columnName & " to " & as_value & " on row " & ai_row & ". Message: " & ex.ToString, ex)
            Else
                Throw
            End If
        End Try

    End Function
#End Region
#Region "Updates"
    ''' <summary>
    ''' This method should now be called to save the content of the dw. It was previously save due
    ''' to an error in the power builder classes, but was fixed in 11.0.3572. This bug was carried
    ''' throughout the product. This was also the cause of
    ''' problems when trying to call save in a datawindow classes that did not override save.
    ''' <seealso cref="UpdateData()" />
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save() As Integer
        Return Save(True)
    End Function
    Public Function Save(ByVal ab_autoCommit As Boolean) As Integer
        Dim lswStopWatch As Stopwatch = New Stopwatch
        lswStopWatch.Start()

        Try
            If Me.Table.PerformMultiTableUpdates Then
                'this calls update data and performs the updates and handles transactions etc
                Me.Table.MultiTableUpdateService.UpdateData(True, True, ab_autoCommit)
            Else
                UpdateData(True, True, ab_autoCommit)
            End If

            Return 1
        Finally
            lswStopWatch.Stop()
            If GetAppObject().GetLogger().IsLogSectionEnabled(LOG_SECTION) Then
                GetAppObject().GetLogger().WriteLine("UpdateData:" & lswStopWatch.Elapsed.ToString() & " for: " & vbCrLf & My.Application.Info.StackTrace, LOG_SECTION)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Overriding the base class method to not set the transactionobject/trasaction properties
    ''' of the base DataWindowControl class
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub UpdateData()
        If Not DesignMode Then
            Try

                'do everythign unless directed to fixed
                If Not FixedTransaction Then
                    'DesignMode property returns true if the control is sited and the parent control is in design mode.
                    SetTransaction(GetConnectionManager().GetAvailableTransactionAndSetInUse())
                End If
                SetIncrementFields()
                SetAutoPopulateFields()

                MyBase.UpdateData()
                io_transaction.Commit()
            Catch ex As Exception
                TransactionInUse = False
                Throw
            End Try
        End If
    End Sub
    Public Overloads Sub UpdateData(ByVal AcceptData As Boolean)
        UpdateData(AcceptData, True)
    End Sub

    ''' <summary>
    ''' Overriding the base class method to not set the transactionobject/trasaction properties
    ''' of the base DataWindowControl class
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub UpdateData(ByVal AcceptData As Boolean, ByVal ResetUpdateFlag As Boolean)
        UpdateData(AcceptData, ResetUpdateFlag, True)
    End Sub

    Public Overloads Sub UpdateData(ByVal AcceptData As Boolean, ByVal ResetUpdateFlag As Boolean, ByVal ab_autoCommit As Boolean)
        If Not DesignMode Then
            Dim liCount As Integer = 1
            While liCount <= 5
                Try
                    'do everythign unless directed to fixed
                    If Not FixedTransaction Then
                        'DesignMode property returns true if the control is sited and the parent control is in design mode.
                        SetTransaction(GetConnectionManager().GetAvailableTransactionAndSetInUse())
                    End If
                    SetIncrementFields(ab_autoCommit)
                    SetAutoPopulateFields()

                    MyBase.UpdateData(AcceptData, ResetUpdateFlag)
                    If ab_autoCommit Then io_transaction.Commit()

                    Exit While
                    'The error 308 only appears when connecting to SQL Anywhere or UltraLite database directly using ADO.NET.
                    'It is not directly due to connection drop-out...more from a disconnected dataset
                Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -308 Or ex.SqlDbCode = -1 Or ex.SqlDbCode = -98
                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("DbErrorException Exception, sqldbcode =" & ex.SqlDbCode & " : " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("DbErrorException Exception, sqldbcode =" & ex.SqlDbCode & " : " & "no transaction, " & liCount, "transaction")
                    End If
                    If ValidateTransactionObject(ex, liCount) = False Then Throw
                Catch ex As Sybase.DataWindow.TransactionException When ex.SqlDbCode = -308 Or ex.SqlDbCode = -1 Or ex.SqlDbCode = -98
                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("TransactionException Exception, sqldbcode =" & ex.SqlDbCode & " : " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("TransactionException Exception, sqldbcode =" & ex.SqlDbCode & " : " & "no transaction, " & liCount, "transaction")
                    End If
                    If ValidateTransactionObject(ex, liCount) = False Then Throw
                Catch ex As Exception
                    If Transaction IsNot Nothing AndAlso ab_autoCommit = True Then
                        'rollback
                        Transaction.Rollback()
                        TransactionInUse = False
                    End If
                    Throw
                End Try
                liCount += 1
            End While
        End If
    End Sub

    ''' <summary>
    ''' Returns the transaction object variable of controller instance.
    ''' </summary>
    Public Overridable Function GetTransaction() As WeldaVan.Database.Transaction
        Return io_transaction
    End Function

    Public Sub SetTransaction(ao_transaction As WeldaVan.Database.Transaction)
        'Set the properties before doing anything else
        If Not DesignMode Then
            If io_transaction IsNot Nothing AndAlso ao_transaction IsNot Nothing AndAlso io_transaction.Name <> ao_transaction.Name Then
                io_transaction.InUse = False
            End If

            io_transaction = ao_transaction
            MyBase.SetTransaction(ao_transaction)
        End If
    End Sub
#End Region
#Region "InsertRow"


    ''' <summary>
    ''' Overriding the base class method to not set the transactionobject/trasaction properties
    ''' of the base DataWindowControl class
    ''' </summary>
    ''' <returns>The new row number</returns>
    ''' <remarks>Since we've introduced multi threading, we need to lock things up so we don't get two inserts
    ''' at the same time by different threads to ensure data consistency as the grid and the actual
    ''' clicked insert happen in two different threads and can clash with each other.</remarks>
    Public Overloads Function InsertRow() As Integer
        SyncLock io_syncLock
            Return MyBase.InsertRow(0)
        End SyncLock
    End Function

    ''' <summary>
    ''' Overriding the base class method to not set the transactionobject/trasaction properties
    ''' of the base DataWindowControl class
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub ShareData(ao_dataWindowBase As Sybase.DataWindow.IDataWindowBase)
        If Not DesignMode Then MyBase.ShareData(ao_dataWindowBase)
    End Sub

    Public Function RetrieveByDataTable(ao_dataTable As DataTable) As Integer
        Return MyBase.Retrieve(ao_dataTable)
    End Function

#End Region

    Public Overloads Sub DbCancel()
        _cancelRequested = True
        RaiseEvent DbCancelRequested(Me, EventArgs.Empty)

        ' This condition was added to check whether the window contains a datastore.  By this time
        ' if the datastore object is retrieved, the retrieve will be cancelled
        If _rowRetrieved Then
            MyBase.DbCancel()
        End If
    End Sub
    ''' <summary>
    ''' Overriding the base class method to introduce transaction error checking
    ''' The window that has written data into the global variable,that called me will know about my error when
    ''' the function completes. Since we need to force the window control to rebuild our transaction later, we
    ''' need to inform it layer. Shared variables between different controls may not be the best way to do this,
    ''' but in lue of VB7.0+, we do not have a better way to communicate between functions in this case. Even
    ''' if we did receive an error, we would still exit this function with the error. Since each of the validity
    ''' of the transaction, we have to do the whole processs within the same function.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ' Purpose:  Define the positional argument for each column this window passes in
    ' when retrieving rows from the database
    '______________________   PbObjectId = -326           _____________________________________________
    Public Overloads Function Retrieve(ParamArray ao_retArgs() As Object) As Integer
        Return RetrieveArgsByArray(ao_retArgs)
    End Function

    Public Overridable Overloads Function RetrieveArgsByArray(ao_retArgs() As Object) As Integer
        If Not DesignMode Then
            _appObject.GetLogger.WriteLine("Beginning of RetrieveArgsByArray: " & Me.DataWindowObject, "transaction")
            ' *** get the max arguments to consider
            Const maxArguments As Integer = 40

            ' *** setup arguments without stating data types in parameters in PB document: -326 & -332 are replace by -408
            Dim lao_retArgs(maxArguments - 1) As Object
            Dim lb_retrieveWithArgs As Boolean = True
            Try
                _appObject.GetLogger.WriteLine("About to check args", "transaction")
                If ao_retArgs Is Nothing OrElse ao_retArgs.Count() = 0 Then
                    _appObject.GetLogger.WriteLine("No args passed in", "transaction")
                    'check the saved args 1st
                    'if there are some use them if not then lets just retrieve (with no args at all)
                    If io_retArgs IsNot Nothing AndAlso io_retArgs.Count() > 0 Then
                        _appObject.GetLogger.WriteLine("There are some saved args, lets set them shall we", "transaction")
                        ao_retArgs = io_retArgs.ToArray()
                    Else
                        _appObject.GetLogger.WriteLine("There were no saved args", "transaction")
                        lb_retrieveWithArgs = False
                    End If
                End If

                'if we came in with some args then set them
                _appObject.GetLogger.WriteLine("Before lb_retrieveWithArgs", "transaction")
                If lb_retrieveWithArgs Then
                    _appObject.GetLogger.WriteLine("Befopre ao_retArgs.ToList", "transaction")
                    io_retArgs = ao_retArgs.ToList()

                    _appObject.GetLogger.WriteLine("Before Convert Ret Args", "transaction")
                    lao_retArgs = ConvertRetrievalArguments(ao_retArgs)
                End If
            Catch ex As Exception
                TransactionInUse = False
                Throw
            End Try

            If Not FixedTransaction Then
                _appObject.GetLogger.WriteLine("Before Set Transaction", "transaction")
                SetTransaction(GetConnectionManager().GetAvailableTransactionAndSetInUse())
            End If

            _appObject.GetLogger.WriteLine("Before Start 1 of 5", "transaction")
            Dim liCount As Integer = 1
            While liCount <= 5
                Try
                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("About to retrieve using transaction: " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("About to retrieve without a transaction object, " & liCount, "transaction")
                    End If

                    If lb_retrieveWithArgs Then
                        RetrieveArgsByArray = MyBase.Retrieve(lao_retArgs(0), lao_retArgs(1), lao_retArgs(2), lao_retArgs(3), lao_retArgs(4), _
                            lao_retArgs(5), lao_retArgs(6), lao_retArgs(7), lao_retArgs(8), lao_retArgs(9), _
                            lao_retArgs(10), lao_retArgs(11), lao_retArgs(12), lao_retArgs(13), lao_retArgs(14), _
                            lao_retArgs(15), lao_retArgs(16), lao_retArgs(17), lao_retArgs(18), lao_retArgs(19), _
                            lao_retArgs(20), lao_retArgs(21), lao_retArgs(22), lao_retArgs(23), lao_retArgs(24), _
                            lao_retArgs(25), lao_retArgs(26), lao_retArgs(27), lao_retArgs(28), lao_retArgs(29), _
                            lao_retArgs(30), lao_retArgs(31), lao_retArgs(32), lao_retArgs(33), lao_retArgs(34), _
                            lao_retArgs(35), lao_retArgs(36), lao_retArgs(37), lao_retArgs(38), lao_retArgs(39))
                    Else
                        RetrieveArgsByArray = MyBase.Retrieve()
                    End If

                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("Finised retrieve using transaction: " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("Finished retrieve without a transaction object, " & liCount, "transaction")
                    End If

                    If Not io_transaction Is Nothing Then
                        io_transaction.ReleaseLock()
                    End If

                    TransactionInUse = False

                    Exit While
                Catch ex As MethodFailureException
                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("Method Failure Exception: " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("Method Failure Exception: no transaction, " & liCount, "transaction")
                    End If

                    TransactionInUse = False
                    Throw
                Catch ex As Sybase.DataWindow.TransactionException When ex.SqlDbCode = -308 Or ex.SqlDbCode = -1 Or ex.SqlDbCode = 999
                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("TransactionException Exception, sqldbcode =" & ex.SqlDbCode & " : " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("TransactionException Exception, sqldbcode =" & ex.SqlDbCode & " : " & "no transaction, " & liCount, "transaction")
                    End If
                    If ValidateTransactionObject(ex, liCount) = False Then Throw
                Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -308 Or ex.SqlDbCode = -1 Or ex.SqlDbCode = 999
                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("DbErrorException Exception, sqldbcode =" & ex.SqlDbCode & " : " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("DbErrorException Exception, sqldbcode =" & ex.SqlDbCode & " : " & "no transaction, " & liCount, "transaction")
                    End If
                    If ValidateTransactionObject(ex, liCount) = False Then Throw
                Catch ex As Exception
                    If Transaction IsNot Nothing Then
                        _appObject.GetLogger.WriteLine("Unknown Exception, " & ex.Message & ": " & Transaction.Name & ", " & liCount, "transaction")
                    Else
                        _appObject.GetLogger.WriteLine("Unknown Exception, " & ex.Message & ": no transaction, " & liCount, "transaction")
                    End If


                    If io_transaction IsNot Nothing Then
                        io_transaction.DestroyAfterUse = True
                    End If

                    TransactionInUse = False
                    Throw
                End Try
                liCount += 1
            End While
        Else
            Return 0
        End If
    End Function

    Private Function PerformRetrieveUsingDataTable(ByVal args As Object()) As Integer
        Dim SqlSelect As String = Me.GetSqlSelect()
        If UCase(SqlSelect).Contains("PBSELECT") Then
            'We've modified this by using filter/sort etc. But we must apply changes
            Me.ResetUpdateStatus()

            Try
                Me.UpdateData(False)
            Catch ex As Exception

            End Try

            SqlSelect = Me.GetSqlSelect()
        End If


        Dim ls_args As New List(Of String)

        UpdateSqlSelectAndGetArgOrder(SqlSelect, ls_args)

        Dim argsInOrderofSqlSelect() As Object = GetArgsInOrderForDataReader(ls_args.ToArray(), args)

        Dim bre As New BeginRetrieveEventArgs
        Me.OnBeginRetrieve(bre)
        If bre.Action = BeginRetrieveAction.Abort Then
            Return 0
        End If


        Using dr As IDataReader = GetConnectionManager().ExecuteReader(SqlSelect, argsInOrderofSqlSelect)
            Using dt As New DataTable
                dt.Load(dr)

                Me.RetrieveByDataTable(dt)

                Dim erae As New EndRetrieveEventArgs(Me.RowCount)
                Me.OnEndRetrieve(erae)

                Return dt.Rows.Count
            End Using
        End Using
    End Function

#Region "Retrieve By Reader Helpers"
    ''' <summary>
    ''' This function takes in a list of fields that you want to extract and reorders the
    ''' argement numbers to match the order of the argument you want to extract.
    ''' 
    ''' So say we had the follwoing list in the sql
    '''     a = :1 AND c = :2 AND b = :3
    ''' We generate the following args list
    '''     { 1, 2, 3 } =SELECT This would be the result
    ''' We then want to extract the args out in the desired order (and prepare the sql)
    '''    DESIRED: { 2, 1, 3 }
    ''' 
    ''' So this function normalizes and converts the args in the desired order for the datareader
    ''' extraction(cu se the sql server api calls dont have my named arguemtn support)
    ''' </summary>
    ''' <param name="argsOrder"></param>
    ''' <param name="args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetArgsInOrderForDataReader(ByVal argsOrder As String(), ByVal args As Object()) As Object()
        Dim ldict As New Dictionary(Of String, Integer)
        Dim l_retrievalArguments As List(Of KeyValuePair(Of String, String)) = Me.GetRetrievalArgumentsTypes()

        'this tells me the number that something is at now
        For i = 0 To l_retrievalArguments.Count - 1
            ldict.Add(l_retrievalArguments(i).Key.ToLower(), i)
        Next

        Dim argsInDesiredOrder As New List(Of Object)

        For Each l_argName As String In argsOrder
            argsInDesiredOrder.Add(args(ldict(l_argName)))
        Next

        Return argsInDesiredOrder.ToArray()
    End Function

    ''' <summary>
    ''' Replaces named et al parmaeters with ? and sorts them in order
    ''' </summary>
    ''' <param name="sqlSelect"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateSqlSelectAndGetArgOrder(ByRef sqlSelect As String, ByRef args As List(Of String)) As Integer
        'so now lets go through and find the index of all the required arguments
        Dim myList As New List(Of KeyValuePair(Of Integer, String))
        Dim l_retrievalArguments As List(Of KeyValuePair(Of String, String)) = Me.GetRetrievalArgumentsTypes()

        Dim l_sql As String = sqlSelect.ToLower()

        For Each argName As KeyValuePair(Of String, String) In l_retrievalArguments
            Dim l_search As String = ":" & argName.Key.ToLower()

            Dim index As Integer = l_sql.IndexOf(l_search)

            While index >= 0
                myList.Add(New KeyValuePair(Of Integer, String)(index, argName.Key.ToLower()))
                index = l_sql.IndexOf(l_search, index + 1)
            End While
        Next

        Dim l_argOrder As New List(Of String)

        For Each orderedArgument As KeyValuePair(Of Integer, String) In myList.OrderBy(Function(x) x.Key)
            l_argOrder.Add(orderedArgument.Value.ToLower)
        Next

        For Each argName As String In l_argOrder
            sqlSelect = Regex.Replace(sqlSelect, ":" & argName, "?", RegexOptions.IgnoreCase)
        Next

        args = l_argOrder

        Return 1
    End Function
#End Region

#Region "WinMessageResponse Interface"
    Public Sub SetWinMessageResponse(ao_message As WinMessageResponse)
        io_winMessageResponse = ao_message
    End Sub

#End Region

    Public Sub RetrieveDropDown(dddwColumn As String, ParamArray args() As Object)
        Dim ltxt_transaction As WeldaVan.Database.Transaction = Nothing
        Try
            Dim liCount As Integer = 1
            While liCount <= 5
                Try
                    ltxt_transaction = App.SharedInstance().GetConnectionFactory().GetConnectionManager().GetAvailableTransactionAndSetInUse(True)

                    Dim ldddwChild As Sybase.DataWindow.DataWindowChild
                    ldddwChild = MyBase.GetChild(dddwColumn)
                    ldddwChild.SetTransaction(ltxt_transaction)


                    ldddwChild.Retrieve()
                    Exit While
                Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -308
                    App.SharedInstance().GetConnectionFactory().GetConnectionManager().ValidateTransactionObject(ltxt_transaction, ex, liCount)
                    If liCount = 5 Then Throw
                Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -308
                    App.SharedInstance().GetConnectionFactory().GetConnectionManager().ValidateTransactionObject(ltxt_transaction, ex, liCount)
                End Try
                liCount += 1
            End While
        Finally
            If ltxt_transaction IsNot Nothing Then

                ltxt_transaction.InUse = False
            End If
        End Try

    End Sub

    Private Function ValidateTransactionObject(ByVal ex As Exception, ByVal ai_currentCount As Integer) As Boolean
        _appObject.GetLogger.WriteLine("ValidateTransactionObject: " & ex.ToString(), "transaction")

        'tell them to disable access to the control...
        If io_winMessageResponse IsNot Nothing Then io_winMessageResponse.Notify()
        'Lets destroy it, so the system can unblock it. 
        'This is a connection that has already died.
        'Destroy it so that things can manage properly
        If Transaction IsNot Nothing Then
            Transaction.ConnectionDied = True
            Transaction.DestroyAfterUse = True
            Transaction.InUse = False
        End If

        If ai_currentCount = 5 Then Return False

        Dim ltxt_newTransaction As WeldaVan.Database.Transaction = GetConnectionManager().GetAvailableTransactionAndSetInUse()
        If ltxt_newTransaction IsNot Nothing AndAlso ltxt_newTransaction.IsConnected Then
            Transaction = ltxt_newTransaction 'assignment updates and refreshes the current datawindow
        Else
            'App specific(WM_DBCONNECTIONFAILED) could not find a valid database connection for %1. This could be due to a network outage, 
            'or too many users on the database.  You cannot perform any database related operations, such as save, update, etc. 
            'Would you like to wait for a connection to be freed up? ""
            If Transaction IsNot Nothing Then
                Transaction.ConnectionDied = True
            End If
        End If

        Return True
    End Function

    Public Function GetRetrievalArgumentsTypes() As List(Of KeyValuePair(Of String, String))
        Dim ls_retArgsTypes As String = Me.Describe("DataWindow.Table.Arguments")
        'now that we have the types we need to map the arguments accordingly
        'DataWindow.Table.Arguments

        Dim result As New List(Of KeyValuePair(Of String, String))
        Dim l_types As String() = Split(ls_retArgsTypes, vbLf)
        If l_types.Count > 0 AndAlso l_types(0) <> "?" Then
            Dim l_row As String()
            For liRetrievalIndex = 0 To l_types.Length - 1
                l_row = Split(l_types(liRetrievalIndex), vbTab)
                result.Add(New KeyValuePair(Of String, String)(l_row(0), l_row(1)))
            Next
        Else
            'no args...thiking there are args check and the answer is no
        End If

        Return result
    End Function

    ''' <summary>
    ''' This function handles the translation from parameters supplied for retrieval of data window
    ''' arguments to the type specific values that can be used in the retrieval. It also handles
    ''' the different parameters such as time, string, date, number and datetime and tries to 
    ''' handle the case when the object passed is not the right type also..
    ''' </summary>
    ''' <param name="ao_retArgs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ConvertRetrievalArguments(ByVal ao_retArgs() As Object) As Object()
        'the problem with this type of argument is that no error is generated by power builder. it just clears out
        'all the rows. So we need to be better at handling it.
        Const maxArguments As Integer = 40

        Dim lao_returnValue As New List(Of Object)

        'this tells me what type of parameters I am dealing with.
        Dim ls_retArgsTypes As String = Me.Describe("DataWindow.Table.Arguments")

        Dim l_types As String() = Split(ls_retArgsTypes, vbLf)

        If l_types.Length > ao_retArgs.Length Then
            Throw New InvalidOperationException("Fewer retrieval arguments specified than expected. Actual: " & ao_retArgs.Length & " and there should have been " & l_types.Length)
        End If

        If l_types.Count > 0 AndAlso l_types(0) <> "?" Then
            Dim l_value As String() = Nothing
            For liRetrievalIndex = 0 To l_types.Length - 1
                Try
                    l_value = Split(l_types(liRetrievalIndex), vbTab)
                    Select Case l_value(1)
                        Case "string"
                            lao_returnValue.Add(CType(ao_retArgs(liRetrievalIndex), String))
                        Case "date"
                            lao_returnValue.Add(CType(ao_retArgs(liRetrievalIndex), Date))
                        Case "number"
                            lao_returnValue.Add(If(String.IsNullOrWhiteSpace(CType(ao_retArgs(liRetrievalIndex), String)), "0", CType(ao_retArgs(liRetrievalIndex), Double)))
                        Case "datetime"
                            lao_returnValue.Add(CType(ao_retArgs(liRetrievalIndex), System.DateTime))
                        Case "time"
                            lao_returnValue.Add(ao_retArgs(liRetrievalIndex))
                        Case "stringlist"
                            If TypeOf (ao_retArgs(liRetrievalIndex)) Is String() Then
                                lao_returnValue.Add(ao_retArgs(liRetrievalIndex))
                            ElseIf TypeOf (ao_retArgs(liRetrievalIndex)) Is String Then
                                lao_returnValue.Add(Split(CType(ao_retArgs(liRetrievalIndex), String), ","))
                            Else
                                lao_returnValue.Add(New String() {Convert.ToString(ao_retArgs(liRetrievalIndex))})
                            End If
                        Case Else
                            lao_returnValue.Add(ao_retArgs(liRetrievalIndex))
                    End Select
                Catch ex As Exception
                    lao_returnValue.Add(ao_retArgs(liRetrievalIndex))
                    'here we need to log information about the data retrieval so that we can handle error conditions
                    'gracefully or at least trace the error far enough to identify the problem
                    App.SharedInstance().GetLogger().WriteLine("Failed to handle argument: " & l_value.ToString(), "convert_retrieval_arguments")
                End Try
            Next
        Else
            'no args...thiking there are args check and the answer is no
            l_types = Nothing
        End If

        If lao_returnValue.Count < maxArguments Then
            For liAddToObjectList = lao_returnValue.Count - 1 To maxArguments - 1
                lao_returnValue.Add("")
            Next
        End If

        Return lao_returnValue.ToArray()
    End Function

    ''' <summary>
    ''' Overriding the base class method to check for a NULL object.
    ''' This handles the case of when CHECK book marks are null. When not done
    ''' it generates a NULL assignment run time error message.
    ''' </summary>
    ''' <param name="ai_rowNumber">The row number to insert</param>
    ''' <returns>The new row number else error</returns>
    ''' <remarks></remarks>
    'Purpose:  When inserting a newrow, check for an empty datawindow
    '          and supression of default values
    '______________________   PbObjectId = -328           _____________________________________________
    Public Overloads Function InsertRow(ByVal ai_rowNumber As Integer) As Integer
        If Not DesignMode Then
            Dim liResult As Integer = 0
            liResult = MyBase.InsertRow(ai_rowNumber)

            MyBase.SetRow(liResult)

            Return liResult
        End If
    End Function


    ''' <summary>
    ''' Overriding the base class method to implement error checking and
    ''' force handling. the base class default returns a bool, we return a integer
    ''' Trying to delete 
    ''' </summary>
    ''' <param name="ai_rowNumber">The row number to delete</param>
    ''' <returns>1 on success. -1 on row not found, 0 on DesignMode</returns>
    ''' <remarks></remarks>
    ' Purpose:  When deleting an existing row, check for datawindow not empty
    '______________________   PbObjectId = -329           _____________________________________________
    Public Overloads Function DeleteRow(ByVal ai_rowNumber As Integer) As Integer
        If Not DesignMode Then
            If ai_rowNumber > Me.RowCount OrElse ai_rowNumber < 1 Then Return -1
            MyBase.DeleteRow(ai_rowNumber)
            ib_hasChanged = True
            Return 1
        End If
    End Function


    ''' <summary>
    ''' Overriding the original to pass our instance of the datastore along instead of the sybase
    ''' primitive From
    ''' </summary>
    ''' <param name="ai_startRow"></param>
    ''' <param name="ai_endRow"></param>
    ''' <param name="ao_fromBuffer"></param>
    ''' <param name="ao_toDataWindow"></param>
    ''' <param name="ai_beforeRow"></param>
    ''' <param name="ao_toBuffer"></param>
    ''' <remarks></remarks>
    ' Purpose:  Copy a set of rows from one source to another source
    '______________________   PbObjectId = -330           _____________________________________________
    Public Overloads Sub CopyRow(ByVal ai_startRow As Integer, ByVal ai_endRow As Integer, ByVal ao_fromBuffer As Sybase.DataWindow.DataBuffer, _
                      ByVal ao_toDataWindow As Sybase.DataWindow.IDataWindowBase, ByVal ai_beforeRow As Integer, _
                      ByVal ao_toBuffer As Sybase.DataWindow.DataBuffer)
        If Not DesignMode Then
            MyBase.RowsCopy(ai_startRow, ai_endRow, ao_fromBuffer, ao_toDataWindow, ai_beforeRow, ao_toBuffer)
            ib_hasChanged = True
        End If
    End Sub

#Region "Connection Manager"


    ''' <summary>
    ''' Retrieves the connection manager associated with this datastore
    ''' </summary>
    Public Function GetConnectionManager() As ConnectionManager
        If (io_connectionManager Is Nothing) Then
            io_connectionManager = _appObject.GetConnectionFactory().GetConnectionManager()
        End If
        Return io_connectionManager
    End Function
#End Region
    ''' <summary>
    ''' Returns the state of the datawindowObject. If the state is start only when the dataobject is
    ''' created from scratch and not loaded by name by the user call.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CreatedFromSyntax() As Boolean
        Get
            Return ib_createdFromSyntax
        End Get
    End Property

    ''' <summary>
    ''' Gets and sets retrievalArguments for a dataWindow
    ''' while taking in the params of the retrieval args
    ''' </summary>
    ''' <param name="ao_retArgs"></param>
    ''' <remarks></remarks>
    Public Sub SetRetrievalArgs(ParamArray ao_retArgs() As Object)
        io_retArgs = ao_retArgs.ToList()
    End Sub

    ''' <summary>
    ''' Gets and sets retrievalArguments for a dataWindow
    ''' </summary>
    ''' <param name="ao_retArgs"></param>
    ''' <remarks></remarks>
    Public Sub SetRetrievalArgsByArray(ByVal ao_retArgs() As Object)
        io_retArgs = ao_retArgs.ToList()
    End Sub

    ''' <summary>
    ''' Gets the retrieval args for the datawindow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRetrievalArgs() As Object()
        Return io_retArgs.ToArray()
    End Function


    ''' <summary>
    ''' Returns the total number of updates 
    ''' </summary>
    ''' <returns>Count of number of columns changed</returns>
    ''' <remarks></remarks>
    Public Function GetNumOfChanges() As Integer
        If Not DesignMode Then
            Dim liCount As Integer
            liCount = Me.DeletedCount
            liCount += Me.ModifiedCount
            Return liCount
        End If
    End Function

    Public Property Transaction As WeldaVan.Database.Transaction
        Get
            Return io_transaction
        End Get
        Set(value As WeldaVan.Database.Transaction)
            'set both so they are consistent. 
            If value IsNot Nothing Then
                io_transaction = value
                SetTransaction(value)
            End If
        End Set
    End Property

    Public ReadOnly Property HasChanged() As Boolean
        Get
            If GetNumOfChanges() > 0 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property XML() As String
        Get
            Const cs_xmlExpression = "DataWindow.Data.XML"
            Return Me.Describe(cs_xmlExpression)
        End Get
    End Property

    Public ReadOnly Property XMLDefinition() As String
        Get
            Const ls_xmlExpression = "DataWindow.Data.XMLDTD"
            Return Me.Describe(ls_xmlExpression)
        End Get
    End Property

#Region "Filter + Sort"


    ''' <summary>
    ''' This sets the where clause for the datawindow without the user having to 
    ''' define the where criteria. It is important that the select clause be a PBSELECT
    ''' clause by default as it places the first where condition before the order by.
    ''' The reason why we set this and the datawindow ignores this fact is that
    ''' we also have we also had to keep the LookupDisplays and other syntax not supported
    ''' by the datawindow. If you need to add all of this syntax, it is not possible and
    ''' you should seriously look at why this reason is.
    ''' 
    ''' If you want to add a complex where clause, then specify in the title.datawindow
    ''' and run a table filter routine.
    ''' </summary>
    ''' <param name="as_whereClause"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddSelectCriteria(ByVal as_whereClause As String) As Integer
        'if single table and single column then just use that...
        'else assign the clause as it is

        Return _AddSelectCriteria(as_whereClause)
    End Function


    Private Function _AddSelectCriteria(ByVal as_clause As String) As Integer
        Dim lsOriginalSelect As String
        Dim lsOriginalSelectParts As String()
        Dim lsNewSelect As String = ""
        Dim lbAddOrderPerformed As Boolean = False

        Try
            If as_clause = "" Then Return 1

            If io_transaction Is Nothing OrElse Not io_transaction.IsConnected Then
                io_transaction = GetConnectionManager().GetAvailableTransactionAndSetInUse()

                If io_transaction IsNot Nothing AndAlso io_transaction.IsConnected Then
                    SetTransaction(io_transaction)
                End If
            End If

            'get the original sql select if we have not done this already...
            If is_originalSqlSelect = "" Then
                Me.ResetUpdateStatus()
                Try
                    Me.UpdateData(False)
                Catch ex As Exception

                End Try
                is_originalSqlSelect = Me.GetSqlSelect()
            End If

            lsOriginalSelect = Me.GetSqlSelect()

            'NOTE: to get the correct location of the where clause is difficult, as it needs to be where or before any order by or group by
            Dim liCount As Integer = 1

            For liCount = 1 To 1 'Here it was decided to only make the Retrieve sql specific to this DataWindow, to avoid side effects in other DataWindows
                'Process for each Prompt, as determined by having a value
                lsOriginalSelectParts = Split(lsOriginalSelect, "WHERE")
                If lsOriginalSelectParts.Length = 2 Then
                    Dim lsRest As String = lsOriginalSelectParts(1)
                    Dim liEnd As Integer = lsRest.Length
                    For Each lsKeyword As String In New String() {"GROUP BY", "HAVING", "ORDER BY"}
                        Dim liPos As Integer = lsRest.IndexOf(lsKeyword)
                        If liPos >= 0 AndAlso liPos < liEnd Then liEnd = liPos
                    Next
                    lsNewSelect = lsOriginalSelectParts(0) + " WHERE " + as_clause + " AND (" + lsRest.Substring(0, liEnd) + ") " + lsRest.Substring(liEnd)
                    Exit For
                End If

                lsOriginalSelectParts = Split(lsOriginalSelect, "ORDER BY")
                If lbAddOrderPerformed = False And lsOriginalSelectParts.Length = 2 AndAlso Not lsOriginalSelect.Contains("GROUP BY") Then
                    lsNewSelect = lsOriginalSelectParts(0) + " WHERE " + as_clause + " ORDER BY " + lsOriginalSelectParts(1)
                    Exit For
                End If

                lsOriginalSelectParts = Split(lsOriginalSelect, "GROUP BY")
                If lbAddOrderPerformed = False And lsOriginalSelectParts.Length = 2 Then
                    lsNewSelect = lsOriginalSelectParts(0) + " WHERE " + as_clause + " GROUP BY " + lsOriginalSelectParts(1)
                    Exit For
                End If

                lsOriginalSelectParts = Split(lsOriginalSelect, "HAVING")
                If lbAddOrderPerformed = False And lsOriginalSelectParts.Length = 2 Then
                    lsNewSelect = lsOriginalSelectParts(0) + " WHERE " + as_clause + " HAVING " + lsOriginalSelectParts(1)
                    Exit For
                End If

                lsNewSelect = lsOriginalSelectParts(0) + " WHERE " + as_clause
            Next

            If lsNewSelect <> lsOriginalSelect Then
                If Not DesignMode Then
                    Me.Modify("DataWindow.Table.Select='" & lsNewSelect.Replace("'", "~'") & "'")

                End If
            End If
        Finally
            If io_transaction IsNot Nothing Then
                io_transaction.InUse = False
            End If
        End Try

        Return 1

    End Function

    ''' <summary>
    ''' Wrapper around _AddSelectCriteria with a whereclause instance passed in.
    ''' </summary>
    ''' <param name="ao_whereClause"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddSelectCriteria(ByVal ao_whereClause As WhereClause) As Integer
        If ao_whereClause IsNot Nothing Then
            Return AddSelectCriteria(ao_whereClause.GetWhereClause())
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Manually construct the Where clause by appending trailing brackets and quotes
    ''' around the specified where criteria.
    ''' This is slightly different from the Modify function as it doesn't check for valid
    ''' syntax and allows you to specify the type of operation too and we handle
    ''' preparing the statement with the correct syntax.
    '''
    ''' This function also ensures that the existing where clause(if any appear)
    ''' get overriden by just the passed in clause. For some reason this didn't work before
    ''' </summary>
    ''' <param name="as_field">The column name of the field to use for constructing the filter string.</param>
    ''' <param name="as_value">The value to use for filtering, also called the comparand.</param>
    ''' <param name="ao_matchType">The type of filter to apply.</param>
    ''' <returns>1 on success, -1 on error</returns>
    ''' <remarks></remarks>
    Public Function AddSelectCriteria(ByVal as_field As String, ByVal as_value As String, ByVal ao_matchType As CriteriaMatchType) As Integer
        Dim lsWhereClause As String = ""
        Dim lbFound As Boolean = False

        Dim lsFieldName As String = ""

        'If the column isn't provided in the form column.datawindow then make an attempt to do so

        'Need to translate to DBName using lookup function. Since we are only accessing the table being changed, it is the simplest function to work with.
        If Not as_field.Contains(".") Then
            For i As Integer = 0 To GetControls.Length - 1
                If as_field = GetControls()(i) Then
                    lsFieldName = CType(GetControlObjects(ControlType.Column)(as_field), DWColumn).DBName
                    lbFound = True
                    Exit For
                End If
            Next
        Else
            lsFieldName = as_field
            lbFound = True
        End If

        If lbFound = True Then
            'quoted values must not be able to close their quotes
            Dim ls_quotedValue As String = If(as_value Is Nothing, as_value, as_value.Replace("'", "''"))

            lsWhereClause = " ( " & lsFieldName

            Select Case ao_matchType
                Case CriteriaMatchType.Exact
                    lsWhereClause = lsWhereClause & " = '" & ls_quotedValue & "')"

                Case CriteriaMatchType.Pattern
                    lsWhereClause = lsWhereClause & " LIKE '" & ls_quotedValue & "%')"

                Case CriteriaMatchType.GreaterThan
                    lsWhereClause = lsWhereClause & " > '" & ls_quotedValue & "')"

                Case CriteriaMatchType.GreaterThanOrEqual
                    lsWhereClause = lsWhereClause & " >= '" & ls_quotedValue & "')"

                Case CriteriaMatchType.In
                    lsWhereClause = lsWhereClause & " in (" & as_value & "))"

                Case CriteriaMatchType.Is
                    lsWhereClause = lsWhereClause & " is " & as_value & ")"

                Case CriteriaMatchType.LessThan
                    lsWhereClause = lsWhereClause & " < '" & ls_quotedValue & "')"

                Case CriteriaMatchType.LessThanOrEqual
                    lsWhereClause = lsWhereClause & " <= '" & ls_quotedValue & "')"

                Case CriteriaMatchType.SoundsLike
                    lsWhereClause = " ( SOUNDEX(" & lsFieldName & ") = SOUNDEX('" & ls_quotedValue & "'))"

                Case Else
                    Return -2

            End Select

            Return AddSelectCriteria(lsWhereClause)

        Else
            Return -3
        End If

    End Function

    ''' <summary>
    ''' Resets the top level select criteria for the datawindow to the original select. This is
    ''' retrieved when we first set the filters up, so that we can reapply it later instead
    ''' of just removing ALL where clauses from the select, which will in fact remove some required
    ''' datawindow criteria
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ResetOriginalSqlSelectCriteria() As Integer
        If is_originalSqlSelect <> "" Then
            Me.Modify("DataWindow.Table.Select='" & is_originalSqlSelect.Replace("'", "~'") & "'")
            Return 1
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Adds a column to the list of columns/orders that this should be sorted by.
    ''' <example>As example say we pass in (customer_number, ASC) as parameters,
    ''' we see none of the currently set sort, e.g. io_sort is empty.
    ''' We set that as the first sort. But say we pass in (customer_number, DESC),
    ''' when there is already a sort (customer_number, ASC), then we see that we have 
    ''' the sort and the same direction. All we need to do then is to reverse the current
    ''' sort and readd it as (customer_number, DESC).</example>
    ''' <remarks>If we find that this column is already present, then we 
    ''' just reverse the sort...so a minor populate issue...but fine</remarks>
    ''' </summary>
    ''' <param name="as_Column"></param>
    ''' <param name="ao_direction"></param>
    ''' <returns></returns>
    Public Overridable Function AddSort(ByVal as_column As String, ByVal ao_direction As SortDirection) As Integer
        'Make sure the column exists in the datawindow and then set up the column sort
        If Me.GetControls().Contains(as_column) Then
            'they must be either column or compute to sort on. We should be able to be more
            'Smart and detect based on the column type the name of the column
            Select Case Me.GetControlType(as_column)
                Case ControlType.Column, ControlType.Compute
                    Select Case ao_direction
                        Case SortDirection.Ascending, SortDirection.Descending
                            'yes it was a valid column, and a valid direction
                        Case Else
                            Return -3
                    End Select
                Case Else
                    Return -2
            End Select
        Else
            Return -1
        End If

        'add our sort to the list
        io_sort.Add(New DWSort(as_column, ao_direction))

        Return 1 'success
    End Function

    ''' <summary>
    ''' Clears the sort in effect and removes the sort orders
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>This does not apply the sort, just removes the filter */</remarks>
    Public Overridable Function ClearSort() As Integer
        io_sort.Clear()

        Return 1
    End Function

    ''' <summary>
    ''' Applies the current list of sort orders
    ''' </summary>
    ''' <returns>Error code or to indicate state of sort</returns>
    ''' <remarks></remarks>
    Public Overridable Function ApplySort() As Integer
        Dim sortSyntax As String
        Dim sortSyntaxRule As String

        io_sort = GetSort()
        If io_sort.Count > 0 Then

            sortSyntax = io_sort(0).Column
            Try
                sortSyntax = GetSortColumn(sortSyntax)
            Catch ex As Exception

            End Try

            sortSyntaxRule = sortSyntax & " " & CType(io_sort(0).Direction.ToString(), Char)

            For index = 1 To io_sort.Count - 1
                sortSyntax = io_sort(index).Column
                Try
                    sortSyntax = GetSortColumn(sortSyntax)
                Catch ex As Exception

                End Try
                sortSyntaxRule = sortSyntaxRule & ", " & sortSyntax & " " & CType(io_sort(index).Direction.ToString(), Char)
            Next
        Else
            Return -1
        End If

        'Attach the sort to the datawindow
        Me.SetSort(sortSyntaxRule)
        Me.Sort()
        If Me.RowCount > 0 Then
            Me.SetRow(1)
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Given a sort or filter column, this function returns the translation rule to apply
    ''' </summary>
    ''' <param name="as_column"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSortColumn(ByVal as_column As String) As String

        Dim ls_expression As String = Trim(Me.Describe(as_column & ".Tag"))
        Dim ls_fld As String
        Dim ls_tmp As String

        If ls_expression <> "" And ls_expression <> "?" Then
            ls_tmp = Right(ls_expression, ls_expression.Length - 12)
            ls_fld = Left(ls_tmp, ls_tmp.Length - 1)
        Else
            ls_fld = as_column
        End If

        'Retrieve (lookup) values from dddw's should have their lookup functions applied
        If Me.Describe(ls_fld & ".Edit.Style") = "dddw" Or _
            Me.Describe(ls_fld & ".Edit.CodeTable") = "yes" Then
            Return "LookUpDisplay(" & ls_fld & ")"
        Else
            Return ls_fld
        End If
    End Function

    Public Overloads Function GetSort(ByVal as_sortString As String) As List(Of DWSort)
        If io_sort.Count = 0 And as_sortString <> "" Then
            io_sort = DWSort.GetSortListFromSortString(as_sortString)
        End If
        Return io_sort
    End Function

    Public Function GetOriginalSortString() As String Implements IPsDataWindowFullStateable.GetOriginalSortString
        Return _originalSortString
    End Function

    Public Overloads Function GetSort() As List(Of DWSort) Implements IPsDataWindowFullStateable.GetSort
        Return GetSort(GetSortString())
    End Function

    Friend Function GetSortString() As String
        Dim sortString As String
        If io_sort.Count = 0 Then
            sortString = DWSort.GetSortStringFromSyntax(Me.Syntax)
        Else
            sortString = DWSort.GetSortStringFromSortList(io_sort)
        End If

        Return sortString
    End Function

    Public Sub SetSortString(sortString As String) Implements IDataWindow.SetSortString
        io_sort = DWSort.GetSortListFromSortString(sortString)
        ApplySort()
    End Sub

    Private Sub SaveOriginalSort()
        'save the original list once we load the syntax
        is_originalSort = Me.GetSortString
    End Sub

    Friend Sub ResetToOriginalSort()
        io_sort.Clear()
        GetSort(is_originalSort)
        ApplySort()
    End Sub
#End Region

#Region "Auto Increment Fields API"
    ''' <summary>
    ''' The set method to set fields that need to be saved with their next available primary key
    ''' </summary>
    ''' <param name="ao_fields">The fields with their sequence names</param>
    ''' <returns>1 for success, 0 if not saved. Only works on successful commit</returns>
    ''' <remarks></remarks>
    <Obsolete("Use the AutoIncrementFields Property instead")>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function SetAutoIncrementFields(ByVal ao_fields As List(Of KeyValuePair(Of String, String))) As Integer
        io_incrementFields = ao_fields
        Return 1
    End Function

    Public Property AutoIncrementFields As List(Of KeyValuePair(Of String, String))
        Get
            'lazy load
            If io_incrementFields Is Nothing Then
                io_incrementFields = New List(Of KeyValuePair(Of String, String))
            End If
            Return io_incrementFields
        End Get
        Set(value As List(Of KeyValuePair(Of String, String)))
            io_incrementFields = value
        End Set
    End Property


    Public Property AutoPopulatedFields As List(Of KeyValuePair(Of String, String))
        Get
            'lazy load
            If io_autoPopulateFields Is Nothing Then
                io_autoPopulateFields = New List(Of KeyValuePair(Of String, String))
            End If
            Return io_autoPopulateFields
        End Get
        Set(value As List(Of KeyValuePair(Of String, String)))
            io_autoPopulateFields = value
        End Set
    End Property

    ''' <summary>
    ''' The function that iterates through the collection of auto fields and populates them at update time
    ''' </summary>
    ''' <param name="ab_commit">aids in the creation of the field key before is committed</param>
    ''' <remarks></remarks>
    Private Sub SetIncrementFields(Optional ab_commit As Boolean = True)
        'loop through the increment fields and populate with the next key'
        'use the next row if the asking for next primary is true
        Dim liKey As Integer

        For Each kvp As KeyValuePair(Of String, String) In AutoIncrementFields
            For ll_row As Integer = 1 To RowCount
                If IsItemNull(ll_row, kvp.Key) Then
                    If ab_commit = False Then
                        liKey = _appObject.GetPsSystem.GetNextPrimary(kvp.Value)
                    Else
                        liKey = _appObject.GetPsSystem.GetNextPrimary(kvp.Value)
                    End If

                    Me.SetItem(ll_row, kvp.Key, CStr(liKey))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The function that iterates through the collection of auto filled fields and populates them at a particular piont in lifetime
    ''' </summary>
    ''' <remarks></remarks>
    Private Function SetAutoPopulateFields() As Integer
        'loop through the increment fields and populate with the next key'
        'use the next row if the asking for next primary is true
        For Each kvp As KeyValuePair(Of String, String) In AutoPopulatedFields
            For ll_row As Integer = 1 To RowCount
                If IsItemNull(ll_row, kvp.Key) Then
                    Me.SetItem(ll_row, kvp.Key, kvp.Value)
                End If
            Next
        Next

        Return 1
    End Function

#End Region

    ''' <summary>
    ''' Returns the original syntax when asked for and the data window has been created, otherwise the current syntax.
    ''' </summary>
    Public Function GetSyntax(ByVal original As Boolean) As String Implements IPsDataWindowFullStateable.GetSyntax
        If original AndAlso _originalSortString IsNot Nothing Then
            Return _originalSyntax
        Else
            Return MyBase.Syntax
        End If
    End Function

    Public ReadOnly Property DataWindowStack As List(Of String)
        Get
            Return so_stacktraces
        End Get
    End Property

#Region "properties"
    ''' <summary>
    ''' This flag is set if the data window has been retrieved using any of the dbo.Retrieve, or
    ''' components do source.Retrieve
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasBeenRetrieved() As Boolean
        Get
            Return ib_retrieved
        End Get
    End Property

    Private Property TransactionInUse As Boolean
        Get
            If io_transaction IsNot Nothing Then
                Return io_transaction.InUse
            End If

            Return False
        End Get
        Set(value As Boolean)
            If io_transaction IsNot Nothing AndAlso Not FixedTransaction Then 'value comes in as false
                io_transaction.InUse = value

                If Not value Then
                    io_transaction = Nothing
                End If
            End If
        End Set
    End Property


#End Region


    ''' <summary>
    ''' Gets and sets retrievalArguments for a dataWindow
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetRetrievalArguments() As System.Collections.Generic.IList(Of Object)
        Return io_retArgs
    End Function

#Region "Transaction and fixed transaction"
    ''' <summary>
    ''' Flag to denote that this dataWindow is using a fixed connection and trasaction and not to use
    ''' the connection manager
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FixedTransaction As Boolean
        Get
            Return ib_fixedTransaction
        End Get
        Set(value As Boolean)
            ib_fixedTransaction = value
        End Set
    End Property

#End Region


    Public Overridable Function GetMissingRequiredFields() As List(Of DWColumn)
        Dim empty As New List(Of DWColumn)

        Dim checkBox As DWColumn

        For Each kvp As KeyValuePair(Of String, BaseDataWindowChild) In GetControlObjects(ControlType.Column)
            checkBox = TryCast(kvp.Value, DWColumn)

            If checkBox IsNot Nothing AndAlso checkBox.Required Then
                If IsItemNull(1, checkBox.Name) Then
                    empty.Add(checkBox)
                ElseIf (GetItem(1, checkBox.Name) = "") Then
                    If TypeOf (checkBox) Is DWColumnEdit Then
                        If CType(checkBox, DWColumnEdit).NilIsNull = True Then
                            empty.Add(checkBox)
                        End If
                    ElseIf TypeOf (checkBox) Is DWColumnDDDW Then
                        If CType(checkBox, DWColumnDDDW).NilIsNull Then
                            empty.Add(checkBox)
                        End If
                    ElseIf TypeOf (checkBox) Is DWColumnDDLB Then
                        If CType(checkBox, DWColumnDDLB).NilIsNull Then
                            empty.Add(checkBox)
                        End If
                    Else
                        'its one of the other types
                    End If
                End If
            End If
        Next

        Return empty
    End Function


    Public Sub SetConnectionManager(connectionManager As ConnectionManager)
        io_connectionManager = connectionManager
    End Sub


    ''' <summary>
    ''' Given the current column this function works out the column type
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetColumnDataType() As DataType
        Return Me.GetColumnObjectByNumber(Me.GetColumnNumber).DataType
    End Function
    ''' <summary>
    ''' Given the column name this function works out the column type
    ''' </summary>
    ''' <param name="as_column"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetColumnDataType(as_column As String) As DataType
        Dim l_colType As String

        If Me.GetControls.Contains(as_column) Then
            l_colType = LCase(Me.Describe(as_column & ".ColType"))
        Else
            l_colType = "compute"
        End If

        ' Work out the column type
        Select Case l_colType
            Case "date"         ' Date
                Return DataType.DATEONLY
            Case "datetime"     ' DateTime
                Return DataType.TIMESTAMP
            Case "int"          ' Integer
                Return DataType.LINT
            Case "long"         ' Long
                Return DataType.LINT
            Case "number"       ' Decimal
                Return DataType.DOUBLE
            Case "real"         ' Single
                Return DataType.UINT
            Case "time"         ' Time
                Return DataType.TIME
            Case "timestamp"    ' DateTime
                Return DataType.DATETIME 'same as timestamp'
            Case "ulong"        ' ULong
                Return DataType.ULONG
            Case Else
                ' Originally "char(", "status(", "status!" ...
                If Left(l_colType, 7) = "decimal" Then
                    Return DataType.DOUBLE ' Decimal
                ElseIf Left(l_colType, 4) = "char" Then
                    Return DataType.STRING ' String
                Else
                    Return DataType.STRING ' String or some other unknown type...use that by default
                End If
        End Select
    End Function
    ''' <summary>
    ''' Given the column number this function works out the column type
    ''' </summary>
    ''' <param name="ai_column"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetColumnDataType(ai_column As Integer) As DataType
        Return Me.GetColumnObjectByNumber(ai_column).DataType
    End Function

#Region "Set Columns by ending..."
    Public Sub SetColumnsEndingWith(ai_row As Integer, as_endsWith As String, as_value As String)
        For Each l_item As String In GetColumnsEndingIn(as_endsWith)
            SetItem(ai_row, l_item, as_value)
        Next
    End Sub

    Public Function GetColumnsEndingIn(as_endsWith As String) As List(Of String)
        Dim l_return As New List(Of String)

        For Each kvp As KeyValuePair(Of String, BaseDataWindowChild) In GetControlObjects(ControlType.Column)
            If Right(kvp.Key, as_endsWith.Length) = as_endsWith Then
                l_return.Add(kvp.Key)
            End If
        Next

        Return l_return
    End Function


#End Region

    ''' <summary>
    ''' Limits the rows retrieved by rewriting the select with TOP and START AT.
    ''' </summary>
    ''' <param name="top">The maximum number of rows, 0 for no limit</param>
    ''' <param name="start">The row to start at, 0 to start at the first row</param>
    ''' <returns>1 on success, -1 if the select could not be set, -3 for union selects</returns>
    Public Function SetRetrieveLimit(top As Integer, start As Integer) As Integer
        Try
            If io_transaction Is Nothing OrElse Not io_transaction.IsConnected Then
                io_transaction = GetConnectionManager().GetAvailableTransactionAndSetInUse()

                If io_transaction IsNot Nothing AndAlso io_transaction.IsConnected Then
                    SetTransaction(io_transaction)
                End If
            End If

            Dim li_pos As Integer
            Dim ls_select As String
            Dim ls_body As String = Trim(Me.GetSqlSelect())

            If ls_body.Replace(vbCrLf, " ").IndexOf(" UNION ") > -1 Then
                Return -3
            End If

            If UCase(Left(ls_body, 15)) = "SELECT DISTINCT" Then
                ls_select = "SELECT DISTINCT"
            Else
                ls_select = "SELECT"
            End If

            ls_body = Trim(Right(ls_body, Len(ls_body) - Len(ls_select)))

            If UCase(Left(ls_body, 6)) = "FIRST " Then
                ls_body = Trim(Right(ls_body, Len(ls_body) - 6))
            End If

            If UCase(Left(ls_body, 4)) = "TOP " Then
                ls_body = Trim(Right(ls_body, Len(ls_body) - 3))
                li_pos = ls_body.IndexOf(" ")
                ls_body = Trim(Right(ls_body, Len(ls_body) - li_pos))
            End If

            If UCase(Left(ls_body, 8)) = "START AT" Then
                ls_body = Trim(Right(ls_body, Len(ls_body) - 8))
                li_pos = ls_body.IndexOf(" ")
                ls_body = Trim(Right(ls_body, Len(ls_body) - li_pos))
            End If

            If top > 0 Then
                ls_select = ls_select & " TOP " & top
                If start > 0 Then
                    ls_select = ls_select & " START AT " & start
                End If
            End If

            ls_select = ls_select & " " & ls_body

            Try
                Me.SetSqlSelect(ls_select)
            Catch ex As MethodFailureException
                If ex.ReturnCode = -1 Then
                    Try
                        Me.Modify("DataWindow.Table.Select=""" & ls_select.Replace("""", "~""") & """")
                    Catch ex2 As Exception
                        Return -1
                    End Try
                End If
            End Try

            Return 1
        Finally
            If io_transaction IsNot Nothing Then
                io_transaction.InUse = False
            End If
        End Try
    End Function

#Region "GetItemNumber and GetItemFormatted()"

    ''' <summary>
    ''' Just a usefull function to get the value aso decimal and not
    ''' worry about formatting to numeric.
    ''' </summary>
    ''' <param name="ai_row">The row number to get value for</param>
    ''' <param name="as_column">The columnname</param>
    ''' <param name="adw_buffer"></param>
    ''' <param name="ab_orig_value"></param>
    ''' <returns>long</returns>
    Public Function GetItemNumber(ByVal ai_row As Integer, _
                                         ByVal as_column As String, _
                                         ByVal adw_buffer As Sybase.DataWindow.DataBuffer, _
                                         ByVal ab_orig_value As Boolean) As Long
        Return GetItemDouble(ai_row, as_column, adw_buffer, ab_orig_value)
    End Function

    ''' <summary>
    ''' Overload method that assumes the buffer is primary and calls its origin
    ''' </summary>
    ''' <param name="ai_row"></param>
    ''' <param name="as_column"></param>
    ''' <returns></returns>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function GetItemNumber(ByVal ai_row As Integer, _
                                         ByVal as_column As String) As Long
        Return GetItemNumber(ai_row, as_column, DataBuffer.Primary, False)
    End Function

    ''' <summary>
    ''' Returns a properly masked value as contained in the format and so does not
    ''' just return the fromatted value as gettextformated would.
    ''' 
    ''' So if someone later changes the mask for this datetime input column
    ''' we dont have to go through our code and change everything. We just change the mask.
    ''' Hence we can handle dynamic changes too...Wow what a cool thing.
    ''' </summary>
    ''' <param name="ai_row">The rownumber to fetch the format from</param>
    ''' <param name="as_column">The column name to fetch</param>
    ''' <returns>The masked item</returns>
    ''' <remarks>This takes into account all the variations of data windows in datawindow creation, and extracts the corect mask for the
    ''' given data window format
    '''
    ''' The 1.36 version of the API allows for changing the edit mask information with a programatically assigned edit mask to allow for
    '''  easier handling of dynamic masks
    ''' </remarks>
    Public Function GetItemFormatted(ByVal ai_row As Integer, _
                                     ByVal as_column As String) As String
        'call out to our overloaded function that handles the mask type correctly
        Return GetItemFormatted(ai_row, as_column, DataBuffer.Primary, False)
    End Function

    ''' <summary>
    ''' the getitemformat function perhaps we should change this...and change the column mask value to be a dynamic
    ''' value rather than a static value and so be more responsive to change
    ''' </summary>
    ''' <param name="ai_row"></param>
    ''' <param name="as_column"></param>
    ''' <param name="adw_buffer"></param>
    ''' <param name="ab_orig_value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetItemFormatted(ByVal ai_row As Integer, _
                                         ByVal as_column As String, _
                                         ByVal adw_buffer As Sybase.DataWindow.DataBuffer, _
                                         ByVal ab_orig_value As Boolean) As String
        Dim ls_dwTypeFormatted As String, ls_colType As String, _
            ls_maskFormatted As String
        Dim lo_value As Object
        Dim lb_xperimental As Boolean = False

        'Get Retrieved value as typed using GetItemString() 
        'Apply masking using formatted column
        If IsItemNull(ai_row, as_column) Then
            Return ""
        End If

        ls_dwTypeFormatted = Me.Describe(as_column & ".format")
        Dim ls_dwTypeEditMask As String
        Try
            ls_dwTypeEditMask = Me.Describe(as_column & ".editmask.mask")
        Catch ex As Exception
            ls_dwTypeEditMask = "!"
        End Try

        'there are cases where we build epr codes where the mask is tab characters and such and
        'so the custom mask should handle that case. This case in facat handles the data windows
        'that are created manually. Those that have not been changed...so we handling premodified
        'edit masks
        If ls_dwTypeEditMask = "!" OrElse ls_dwTypeEditMask = "?" Then
            ls_maskFormatted = ls_dwTypeFormatted
        Else
            ls_maskFormatted = ls_dwTypeEditMask
            lb_xperimental = True
        End If

        'as the format function of the data window returns ! if nothign is specified
        'so we are converting that to the approriate mask
        If ls_maskFormatted = "!" OrElse ls_maskFormatted = "?" Then
            ls_maskFormatted = ""
        End If

        ' Work out the column type
        ls_colType = LCase(Left(Me.Describe(as_column & ".ColType"), 5))

        Dim l_maskInstance As MaskBase
        Dim ls_result As String

        Select Case ls_colType
            Case "char("        ' String
                lo_value = GetItemString(ai_row, as_column, adw_buffer, ab_orig_value)
                l_maskInstance = MaskBase.ParseMask(MaskDataType.StringMask, ls_maskFormatted, System.Globalization.CultureInfo.CurrentCulture, False)

            Case "date"         ' Date
                lo_value = GetItemString(ai_row, as_column, adw_buffer, ab_orig_value)

                l_maskInstance = MaskBase.ParseMask(MaskDataType.DateMask, ls_maskFormatted, System.Globalization.CultureInfo.CurrentCulture, False)

            Case "datet"        ' DateTime
                lo_value = GetItemString(ai_row, as_column, adw_buffer, ab_orig_value)

                l_maskInstance = MaskBase.ParseMask(MaskDataType.DateTimeMask, ls_maskFormatted, System.Globalization.CultureInfo.CurrentCulture, False)

            Case "decim"        ' Decimal
                lo_value = GetItemString(ai_row, as_column, adw_buffer, ab_orig_value)

                l_maskInstance = MaskBase.ParseMask(MaskDataType.DecimalMask, ls_maskFormatted, System.Globalization.CultureInfo.CurrentCulture, False)

            Case "numbe",       ' Number
                "int",
                "long",
                "ulong",
                "real"
                lo_value = GetItemString(ai_row, as_column, adw_buffer, ab_orig_value)
                'return formatted
                l_maskInstance = MaskBase.ParseMask(MaskDataType.NumericMask, ls_maskFormatted, System.Globalization.CultureInfo.CurrentCulture, False)

            Case "time",        ' Time
                "times"
                lo_value = GetItemString(ai_row, as_column, adw_buffer, ab_orig_value)

                l_maskInstance = MaskBase.ParseMask(MaskDataType.TimeMask, ls_maskFormatted, System.Globalization.CultureInfo.CurrentCulture, False)


            Case Else
                If Me.Describe(as_column & ".Type") = "compute" Then
                    Dim ls_expression As String = Me.Describe(as_column & ".Expression")

                    lo_value = Me.Describe("Evaluate('" & ls_expression & "', " & ai_row & ")")
                    l_maskInstance = MaskBase.ParseMask(MaskDataType.StringMask, ls_maskFormatted, System.Globalization.CultureInfo.CurrentCulture, False)
                Else
                    Return ""
                End If
        End Select

        l_maskInstance.ParseData(lo_value)
        ls_result = lo_value

        'this variation is for radio buttons with (1 column) and 3d checkboxes

        If adw_buffer = DataBuffer.Primary Then
            Try
                If Not (LCase(Me.TryDescribe(as_column & ".Edit.CodeTable")) <> "yes" AndAlso _
                   LCase(Me.TryDescribe(as_column & ".EditMask.CodeTable")) <> "yes" AndAlso _
                    (Me.TryDescribe(as_column & ".RadioButtons.Columns") = "0" OrElse Me.TryDescribe(as_column & ".RadioButtons.Columns") = "?")) OrElse _
                    Me.TryDescribe(as_column & ".DDDW.DataColumn") > "?" Then
                    'have a separate method that works this out insteand that just gives us what we want to seeso we  need to handle all combinations
                    ls_result = Me.TryDescribe("Evaluate('LookUpDisplay(" & as_column & ")', " & ai_row.ToString & ")")
                ElseIf Me.TryDescribe(as_column & ".CheckBox.On") <> "?" Then
                    ls_result &= "~t" & Me.Describe("Evaluate('LookUpDisplay(" & as_column & ")', " & ai_row.ToString & ")")
                End If
            Catch ex As Exception

            End Try
        End If

        Return ls_result
    End Function

    Private Function TryDescribe(exp As String) As String
        Try
            Return Me.Describe(exp)
        Catch ex As Exception
            Return "?"
        End Try
    End Function

#End Region

End Class
End Namespace
