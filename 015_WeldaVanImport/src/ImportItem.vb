' Imports rows from a source DataWindow report into a target report by a sorted merge, inserting,
' updating or deleting target rows and saving the changes in batches. Start creates a separate
' application instance and connection for each side, asks the subclass for both reports, derives
' the key columns and catalogue checks, and builds the column lists before running RunImport or
' RunImport_OneToMany and cleaning up. LoadData retrieves both sides, on two threads by default.
' Row-retrieved events spill rows into zipped block files in a per-run temp directory, and those
' blocks are sorted and reloaded one at a time during the merge. The merge requires both sides in
' ascending key order under CompareMethod, and PerformUpdate saves and drops processed rows
' whenever a cursor passes UpdateBlockSize.
Imports System.ComponentModel
Imports System.Text
Imports WeldaVan.Core
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Integration
Imports Sybase.DataWindow
Imports DataBuffer = Sybase.DataWindow.DataBuffer

''' <summary>
''' Base class for import implementations that handles most of the complex
''' import processing logic
''' </summary>
Public MustInherit Class ImportItem
    Inherits BatchIntegrationItem

    ''' <summary>
    ''' Log section for ordinary messages. The verbose section is the same name with "_verbose"
    ''' appended, and Start sets LOGGING_VERBOSE from whether the logger has that verbose section
    ''' enabled.
    ''' </summary>
    Private Const LOG_SECTION As String = "importitem"
    ''' <summary>
    ''' Read once per run in Start. Most verbose writes test it first, so their message strings,
    ''' some of them whole report XML, are not built when the section is off.
    ''' </summary>
    Protected LOGGING_VERBOSE As Boolean
    Protected Const LOG_SECTION_VERBOSE As String = LOG_SECTION & "_verbose"

#Region "Events"
    ''' <summary>
    ''' Raised through the protected On... helpers near the end of the class so that subclasses and
    ''' the visual control can follow progress. ImportStarting carries a CancelEventArgs, and a
    ''' handler that sets Cancel makes both run methods return -1 before any data is loaded.
    ''' </summary>
    Public Event StatusUpdate As EventHandler(Of StatusChangedEventArgs)
    Public Event SourceRowFocusChanged As EventHandler(Of DataWindow.RowFocusChangedEventArgs)
    Public Event TargetRowFocusChanged As EventHandler(Of DataWindow.RowFocusChangedEventArgs)
    Public Event SourceRowRetrieved As Sybase.DataWindow.RowRetrievedEventHandler
    Public Event TargetRowRetrieved As Sybase.DataWindow.RowRetrievedEventHandler
    Public Event SourceRetrieved As EventHandler(Of StatusChangedEventArgs)
    Public Event TargetRetrieved As EventHandler(Of StatusChangedEventArgs)
    Public Event Loaded As EventHandler
    Public Event ImportStarting As CancelEventHandler
    Public Event ImportFinished As EventHandler
    Public Event SourceReportInitialised As EventHandler
    Public Event TargetReportInitialised As EventHandler
    Public Event CleanupStarting As EventHandler
#End Region

#Region "Constructors"

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

#End Region

#Region "Private Variables"

#Region "Application Objects"
    ''' <summary>
    ''' One new application instance per side, created in Start and disposed in CleanupImport. The
    ''' per-side connections and datastore factories are built from these instances, which keeps
    ''' source and target work apart.
    ''' </summary>
    Private io_sourceApp As App
    Private io_targetApp As App
#End Region

#Region "Connection"

    ''' <summary>
    ''' Decides which connection name GetSourceConnection requests. System uses the fixed name
    ''' SYSTEM; any other module is resolved through PsSystem for the operating company.
    ''' </summary>
    Private io_sourceConnectionModule As Database.ConnectionModule = ConnectionModule.System
    Private io_sourceConnection As ConnectionManager
    Private io_targetConnection As ConnectionManager


    ''' <summary>
    ''' Column names used to sort and compare each side. When the target keys are unset,
    ''' InitialiseImportItem fills them from the report's key columns minus the opco column, and
    ''' unset source keys are then given the same array.
    ''' </summary>
    Private io_sourcePrimaryKeys() As String
    Private io_targetPrimaryKeys() As String

#End Region

    ''' <summary>
    ''' Lower-cased option text that ConfigureImport searches by substring. Each target column whose
    ''' name is found in it is dropped from the copy lists and collected in io_excludedFields, which
    ''' is reported once as a single message.
    ''' </summary>
    Private is_importExclusionList As String
    Private io_excludedFields As HashSet(Of String)

#Region "ImportProperties"
    ''' <summary>
    ''' Keeps track of data type information for those columns being importing
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ColumnInfo
        ''' <summary>
        ''' DataType and Precision drive how UpdateTargetRow shapes values: strings are cut to
        ''' Precision characters for comparison and numbers are rounded to Precision decimals. A
        ''' type whose first four letters match none of the cases leaves DataType at its default and
        ''' Precision at 0.
        ''' </summary>
        Public DataType As Sybase.DataWindow.DataType
        Public Precision As Integer = 0

        ''' <summary>
        ''' Reads the column's ColType text from the report. For example "char(20)" gives
        ''' StringTypeCode with Precision 20, "date" alone gives DateTypeCode, and any longer type
        ''' starting with "date", such as "datetime", gives DateTimeTypeCode.
        ''' </summary>
        Public Sub New(ao_report As DataWindow.DataStore, as_columnName As String)
            Dim ls_type As String = ao_report.Describe(as_columnName & ".ColType")
            Select Case Left(ls_type, 4)
                Case "long"
                    DataType = DataType.LongTypeCode
                    ' Long columns return here with Precision left at 0, so UpdateTargetRow rounds
                    ' their values to whole numbers before comparing.
                    Return
                Case "deci"
                    DataType = DataType.DecimalTypeCode
                    Precision = GetPrecision(ls_type)
                Case "char"
                    DataType = DataType.StringTypeCode
                    Precision = GetPrecision(ls_type)
                Case "date"
                    If ls_type = "date" Then
                        DataType = DataType.DateTypeCode
                    Else
                        DataType = DataType.DateTimeTypeCode
                    End If
                    Precision = 0
            End Select
        End Sub

        ''' <summary>
        ''' Takes the text between the first "(" and the first ")". For "char(40)" the start index
        ''' is 5 and the end index is 7, giving "40". Non-numeric text gives 0. The type text must
        ''' contain a ")" after the "(", because otherwise Substring throws.
        ''' </summary>
        Private Function GetPrecision(ByVal as_colType As String) As Integer
            Dim li_start As Integer = as_colType.IndexOf("(") + 1
            Dim li_end As Integer = as_colType.IndexOf(")")
            Dim ls_precision As String = as_colType.Substring(li_start, li_end - li_start)
            If IsNumeric(ls_precision) Then
                Return CType(ls_precision, Integer)
            Else
                Return 0
            End If
        End Function
    End Class
    ''' <summary>
    ''' Keyed by source column name and filled only for columns added to io_columnsToInsert in
    ''' ConfigureImport. UpdateTargetRow looks up every listed column here, so both lists must be
    ''' built by the same pass.
    ''' </summary>
    Private io_columnDataTypeInfo As Dictionary(Of String, ImportItem.ColumnInfo)


    ''' <summary>
    ''' Catalogue list read through the target application. EnsureCatalogueCodeExists and
    ''' LoadListOfUpdateableCatalogueCodes filter it in place, so after initialisation it keeps
    ''' whichever filter was set last.
    ''' </summary>
    Private io_catalogueCodeReport As DataWindow.DataStore
    ''' <summary>
    ''' Lower-cased catalogue codes from the item's own code onward by sequence. CanUpdateRow allows
    ''' an update only when the target row's code is a key here.
    ''' </summary>
    Private io_listOfUpdateableCatalogueCodes As Dictionary(Of String, String)
#End Region

#Region "Reports"
    ''' <summary>
    ''' The two reports the merge walks. They come from GetNewSourceReport and GetNewTargetReport in
    ''' Start and are disposed in CleanupImport.
    ''' </summary>
    Private io_sourceReport As DataWindow.DataStore
    Private io_tempSourceReport As DataWindow.DataStore
    Private io_tempTargetReport As DataWindow.DataStore
    Private io_targetReport As DataWindow.DataStore
#End Region

#Region "Import Properties"
    ''' <summary>
    ''' Cleared in CleanupImport and set to Nothing on Dispose, so callers that keep a reference to
    ''' the list see it emptied.
    ''' </summary>
    Private io_errors As New List(Of WeldaVan.ErrorHandler.ErrorObject)
    ''' <summary>
    ''' Raw flags as they were set. The ImportProperties getter derives the effective flags from
    ''' these together with io_importType.
    ''' </summary>
    Private io_importFlags As ImportProperties = ImportProperties.StandardAll
    Private io_importType As ImportType = ImportType.Standard
    Private io_importItemSettings As ImportItemSettings
    Private ii_errors As Integer
    ''' <summary>
    ''' Recomputed in InitialiseImportItem from the target column names. When it is true,
    ''' UpdateTargetRow writes the upper-cased operating company into is_opcoFieldName on each row
    ''' it processes.
    ''' </summary>
    Private ib_hasOpco As Boolean = True
    Private ib_performCataloguePriorityChecks As Boolean = True
    Private is_opcoFieldName As String
    Private is_catalogueCodeColumnName As String
    ''' <summary>
    ''' Set once InitialiseImportItem has run, so later calls on the same instance skip the
    ''' catalogue checks and the key discovery.
    ''' </summary>
    Private ib_initialised As Boolean
    ''' <summary>
    ''' Set through SetUseFoxProDates. When true, UpdateTargetRow treats the FoxPro empty date, and
    ''' any text that is not a date, as an empty value in date columns.
    ''' </summary>
    Private ib_useFoxProDates As Boolean = False

    ''' <summary>
    ''' Lower-cased update table of the target report with a leading "dba." owner removed.
    ''' ConfigureImport fills it only while it is still empty.
    ''' </summary>
    Private is_updateTable As String
    ''' <summary>
    ''' io_columnsToInsert holds every matched, updateable, visible, non-excluded column and is used
    ''' for new rows. io_columnsToCopy is the same list without key columns and is used for existing
    ''' rows, so UpdateTargetRow does not rewrite the keys of a matched row.
    ''' </summary>
    Private io_columnsToInsert As List(Of KeyValuePair(Of String, BaseDataWindowChild))
    Private io_columnsToCopy As List(Of KeyValuePair(Of String, BaseDataWindowChild))

#End Region

#Region "Chunk Processing"

    ''' <summary>
    ''' Set by SetErrorLoading from either loader thread or from a retrieve event handler. LoadData
    ''' turns it into a -1 result.
    ''' </summary>
    Private ib_errorLoading As Boolean
    ''' <summary>
    ''' Number of block files written for each side. Zero means all rows are still in memory, and
    ''' the merge loop then loads no blocks for that side.
    ''' </summary>
    Private ii_sourceChunks As Integer
    Private ii_targetChunks As Integer
    ''' <summary>
    ''' Reset at the start of each run method, incremented only by the merge loops, and reported by
    ''' OnFinished. The values stay readable after the run.
    ''' </summary>
    Private ii_inserts As Integer = 0
    Private ii_updates As Integer = 0
    Private ii_deletes As Integer = 0
    Private ii_processed As Integer = 0
    Private ib_useChunks As Boolean
    ''' <summary>
    ''' Block lists returned by RetrieveIntoBlocks for the DataTableBlocks method. Element 0 is
    ''' passed with every block load, and the chunk count is the list length minus one.
    ''' </summary>
    Private io_sourceBlocks As List(Of String)
    Private io_targetBlocks As List(Of String)
    ''' <summary>
    ''' Set by SortChunks once a side's blocks have been rewritten in sorted order. The merge then
    ''' reads the sorted "as" block files instead of the unsorted "bs" ones.
    ''' </summary>
    Private ib_sourceSorted As Boolean
    Private ib_targetSorted As Boolean

#End Region

    ''' <summary>
    ''' Created on first request and disposed in CleanupImport. The source and target factories are
    ''' built on the per-side application instances.
    ''' </summary>
    Private io_dataStoreFactory As DataStoreFactory
    Private io_sourceDataStoreFactory As DataStoreFactory
    Private io_targetDataStoreFactory As DataStoreFactory

#End Region

#Region "Import Initialisation"

    ''' <summary>
    ''' Subclasses build the two reports here. Start calls them after the connections exist, and a
    ''' Nothing result stops the run with an error.
    ''' </summary>
    Public MustOverride Function GetNewSourceReport() As DataWindow.DataStore
    Public MustOverride Function GetNewTargetReport() As DataWindow.DataStore
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <returns>Integration item settings instance for ImportItems.</returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ImportItemSettings(AppObject)
    End Function

    ''' <summary>
    ''' Returns the primary keys (in target report)
    ''' The primary keys override the keys from the report (because we are sorting by those keys - which may be different to the data window keys)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetTargetPrimaryKeys() As String()
        Return io_targetPrimaryKeys
    End Function

    ''' <summary>
    ''' Returns the primary keys (in source report)
    ''' The primary keys override the keys from the report (because we are sorting by those keys - which may be different to the data window keys)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetSourcePrimaryKeys() As String()
        Return io_sourcePrimaryKeys
    End Function

    <System.Obsolete("You should use the GetTargetDataStoreFactory or GetSourceDataStoreFactory instead.")>
    Protected Function GetDataStoreFactory() As DataStoreFactory
        ' Built on the main application object, whereas the side-specific factories below are
        ' built on the per-side applications that Start creates.
        If Me.io_dataStoreFactory Is Nothing Then
            Me.io_dataStoreFactory = New DataStoreFactory(Me.AppObject)
        End If
        Return Me.io_dataStoreFactory
    End Function

    ''' <summary>
    ''' Must be called after Start has created the target application, because the factory is built
    ''' from GetTargetAppObject and then kept until CleanupImport.
    ''' </summary>
    Protected Function GetTargetDataStoreFactory() As DataStoreFactory
        If Me.io_targetDataStoreFactory Is Nothing Then
            Me.io_targetDataStoreFactory = New DataStoreFactory(GetTargetAppObject)
        End If
        Return Me.io_targetDataStoreFactory
    End Function
    Protected Function GetSourceDataStoreFactory() As DataStoreFactory
        If Me.io_sourceDataStoreFactory Is Nothing Then
            Me.io_sourceDataStoreFactory = New DataStoreFactory(GetSourceAppObject)
        End If
        Return Me.io_sourceDataStoreFactory
    End Function

    Public Function GetSourceAppObject() As App
        Return Me.io_sourceApp
    End Function

    Public Function GetTargetAppObject() As App
        Return Me.io_targetApp
    End Function

    ''' <summary>
    ''' Perform processing prior to initialising reports or running the import
    ''' Called by GETREPORTS
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub InitialiseImportItem()
        ' Start calls this only after both reports are built, because the opco detection, the
        ' default keys and the catalogue checks all read io_targetReport.
        AppObject.GetLogger.WriteLine("Before InitialiseImportItem", LOG_SECTION_VERBOSE)
        ' Runs once per instance. A second run on the same instance keeps the keys and opco field
        ' found by the first.
        If Not Me.ib_initialised Then
            InitialiseCatalogueChecks()

            ' The first target column whose name ends in one of the opco suffixes becomes the opco
            ' field, and the loop stops there. For example a column named "stk_opco" matches.
            ib_hasOpco = False
            For Each aoDictItem As KeyValuePair(Of String, BaseDataWindowChild) In io_targetReport.GetControlObjects(ControlType.Column)
                If aoDictItem.Key.EndsWith("opco") Or aoDictItem.Key.EndsWith("opcode") Or aoDictItem.Key.EndsWith("opcompany") Or aoDictItem.Key.EndsWith("op_code") Or aoDictItem.Key.EndsWith("opco_code") Then
                    ib_hasOpco = True
                    is_opcoFieldName = aoDictItem.Key
                    Exit For
                End If
            Next

            ' Keys set through SetTargetPrimaryKeys take precedence. Otherwise the report's key
            ' columns are used with the opco column removed, since UpdateTargetRow writes the opco
            ' value itself.
            If Me.io_targetPrimaryKeys Is Nothing Then
                Me.io_targetPrimaryKeys = GetDefaultPkeys(Me.io_targetReport)

                If ib_hasOpco = True And io_targetPrimaryKeys.Contains(is_opcoFieldName) Then
                    Dim liststuff As List(Of String) = io_targetPrimaryKeys.ToList
                    liststuff.Remove(is_opcoFieldName)
                    io_targetPrimaryKeys = liststuff.ToArray
                End If

            End If
            ' Without explicit source keys, the source is sorted and compared on the same column
            ' names as the target, so those names must exist in the source report.
            If io_sourcePrimaryKeys Is Nothing Then
                io_sourcePrimaryKeys = io_targetPrimaryKeys
            End If
            Me.ib_initialised = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the catalogue list through the target application. On SQL code -141 the lists stay
    ''' unloaded and no error is raised. Other errors go to the exception manager and are then
    ''' rethrown, so initialisation stops.
    ''' </summary>
    Private Sub InitialiseCatalogueChecks()
        ' Skipped entirely when PerformCataloguePriorityChecks is false, which leaves
        ' io_listOfUpdateableCatalogueCodes as Nothing. CanUpdateRow reads that list only when the
        ' checks are on.
        If Me.PerformCataloguePriorityChecks Then
            Try
                ' The report is created once and reused, but Retrieve runs on every call.
                If io_catalogueCodeReport Is Nothing Then
                    ' Avoid going into the source database
                    io_catalogueCodeReport = New DataWindow.DataStore("d_list_prodcatalogue", Me.GetTargetAppObject)
                End If
                io_catalogueCodeReport.Retrieve()

                '
                ' Check that the specific catalogue code exists.  While we're at it
                ' work out the catalogue code column (as some importitems use a alternate catalogue code column name
                ' Example is importItemProperty
                '
                EnsureCatalogueCodeExists()
                ' Must run after EnsureCatalogueCodeExists, which throws when the item's code has
                ' no row. By this point the code filter therefore matches at least one row.
                LoadListOfUpdateableCatalogueCodes()

            Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -141
                ' Table/view not available
                'does not exist or you do not have permission to view it.
            Catch ex As Exception
                ' Other failures, including the InvalidOperationException from a missing catalogue
                ' code or an invalid sequence, are reported and rethrown. Start's handler then
                ' receives them and the import does not run.
                WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
                Throw
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Finds the sequence of the item's catalogue code and then lists every code whose sequence is
    ''' at or above it. For example, with codes A=1, SYSTEM=2 and B=3 and item code SYSTEM, the list
    ''' holds "system" and "b".
    ''' </summary>
    Protected Sub LoadListOfUpdateableCatalogueCodes()
        io_listOfUpdateableCatalogueCodes = New Dictionary(Of String, String)

        ' The list of updatable catalogues includes the current abd all succeeding catalogue codes
        ' If the current catalogue code (the product) does not exist then no catalogue codes will be listed.

        io_catalogueCodeReport.SetFilter("lower(cataloguecode) = '" & GetCatalogueCode.ToLower & "'")
        ' Both sides of the filter are lower-cased, so the code matches regardless of case.
        io_catalogueCodeReport.Filter()

        ' We have already determined that at least one record exists in the previous check
        ' of the script.
        If io_catalogueCodeReport.RowCount > 0 Then
            Dim ls_seq As String
            Dim ll_seq As Integer

            ' Only the first matching row's sequence is used. A non-numeric sequence throws, which
            ' stops initialisation.
            ls_seq = io_catalogueCodeReport.GetItem(1, "sequence")
            If IsNumeric(ls_seq) Then
                ll_seq = CType(ls_seq, Integer)
            Else
                Throw New InvalidOperationException("The specified catalolgue has an invalid sequence number")
            End If

            ' Replaces the code filter with a sequence filter. The comparison is numeric, so
            ' sequence 10 counts as coming after 9.
            io_catalogueCodeReport.SetFilter("sequence >= " & ll_seq)
            io_catalogueCodeReport.Filter()

            ' Each code is stored lower-cased as both key and value. Add throws if the filtered
            ' rows hold the same code twice.
            For li_count As Integer = 1 To io_catalogueCodeReport.RowCount
                io_listOfUpdateableCatalogueCodes.Add(io_catalogueCodeReport.GetItem(li_count, "cataloguecode").ToLower, io_catalogueCodeReport.GetItem(li_count, "cataloguecode").ToLower)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Leaves the code filter applied when it returns. A missing code throws
    ''' InvalidOperationException, which InitialiseCatalogueChecks reports and rethrows.
    ''' </summary>
    Protected Sub EnsureCatalogueCodeExists()
        io_catalogueCodeReport.SetFilter("lower(cataloguecode) = '" & GetCatalogueCode.ToLower & "'")
        io_catalogueCodeReport.Filter()
        If io_catalogueCodeReport.RowCount < 1 Then
            Throw New InvalidOperationException("The specified catalolgue code has not been configured: " & GetCatalogueCode)
        End If
    End Sub

    ''' <summary>
    ''' Cached after the first call. The first target column whose name ends in "cataloguecode" is
    ''' used; when there is none it throws, so every path that reads the catalogue column fails
    ''' while PerformCataloguePriorityChecks is true.
    ''' </summary>
    Public Overridable Function GetCatalogueCodeColumnName() As String
        If is_catalogueCodeColumnName = "" Then
            For Each aoDictItem As KeyValuePair(Of String, BaseDataWindowChild) In io_targetReport.GetControlObjects(ControlType.Column)
                If aoDictItem.Key.EndsWith("cataloguecode") Then
                    is_catalogueCodeColumnName = aoDictItem.Key
                    Return is_catalogueCodeColumnName
                End If
            Next

            Throw New ApplicationException("Unable to find catalogue code. If you don't need to perform catalogue priority checks please set PerformCataloguePriorityChecks = False")
        Else
            Return is_catalogueCodeColumnName

        End If
    End Function

    ''' <summary>
    ''' Collects, in the report's column order, every column whose Key flag is set. A report with no
    ''' key columns gives an empty array.
    ''' </summary>
    Private Function GetDefaultPkeys(ByVal ao_report As WeldaVan.DataWindow.DataStore) As String()
        Dim loPkeys As New List(Of String)
        For Each aoDictItem As KeyValuePair(Of String, WeldaVan.DataWindow.BaseDataWindowChild) In ao_report.GetControlObjects(WeldaVan.DataWindow.ControlType.Column)
            ' The cast requires every column object returned by the report to be a DWColumn.
            If CType(aoDictItem.Value, WeldaVan.DataWindow.DWColumn).Key Then
                loPkeys.Add(aoDictItem.Key)
            End If
        Next
        Return loPkeys.ToArray
    End Function

    ''' <summary>
    ''' Catalogue code this item writes into rows and checks against. Subclasses override it. The
    ''' lookups lower-case it, while UpdateTargetRow compares and writes it exactly as returned.
    ''' </summary>
    Public Overridable Function GetCatalogueCode() As String
        Return "SYSTEM"
    End Function

#End Region

#Region "Connection"

    ''' <summary>
    ''' Used to assign a connection object to a particular import item
    ''' Will disconnect and dispose of any connection that has already been assigned.
    ''' </summary>
    ''' <param name="ao_connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function SetSourceConnection(ByVal ao_connection As ConnectionManager) As Long
        ' Disconnects and disposes any connection already held before storing the new one. The
        ' item then owns the passed connection, and CleanupImport disconnects and disposes it.
        If Not Me.io_sourceConnection Is Nothing Then
            Me.io_sourceConnection.Disconnect()
            Me.io_sourceConnection.Dispose()
            Me.io_sourceConnection = Nothing
        End If
        Me.io_sourceConnection = ao_connection
    End Function

    Public Overridable Function SetTargetConnection(ByVal ao_connection As ConnectionManager) As Long
        If Not Me.io_targetConnection Is Nothing Then
            Me.io_targetConnection.Disconnect()
            Me.io_targetConnection.Dispose()
            Me.io_targetConnection = Nothing
        End If
        Me.io_targetConnection = ao_connection
    End Function

#End Region

    ''' <summary>
    ''' ParamArray lets callers list the columns directly, for example SetSourcePrimaryKeys("colA",
    ''' "colB"). Keys set before Start replace the ones InitialiseImportItem would otherwise derive.
    ''' </summary>
    Public Sub SetSourcePrimaryKeys(ParamArray ao_sourcePrimaryKeys() As String)
        Me.io_sourcePrimaryKeys = ao_sourcePrimaryKeys
    End Sub
    Public Sub SetTargetPrimaryKeys(ParamArray ao_targetPrimaryKeys() As String)
        Me.io_targetPrimaryKeys = ao_targetPrimaryKeys
    End Sub

#Region "Import Properties"
    ''' <summary>
    ''' These counters are not cleared by CleanupImport, so they still describe the last run after
    ''' it ends.
    ''' </summary>
    Public ReadOnly Property RowsInserted As Integer
        Get
            Return ii_inserts
        End Get
    End Property

    Public ReadOnly Property RowsUpdated As Integer
        Get
            Return ii_updates
        End Get
    End Property

    Public ReadOnly Property RowsDeleted As Integer
        Get
            Return ii_deletes
        End Get
    End Property

    Public ReadOnly Property RowsProcessed As Integer
        Get
            Return ii_processed
        End Get
    End Property


    ''' <summary>
    ''' Some import items are more "one - to - many", where "product level" imports
    ''' are using a product file, but the target table is a sale level table.  These imports
    ''' generally cannot add or subtract rows from the main product file.
    ''' This is different to "one to one" imports are generally manipulating actual sale
    ''' level data but using some parameters from it's product level counterpart.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ImportType() As ImportType
        Get
            Return io_importType
        End Get
        Set(ByVal Value As ImportType)
            io_importType = Value
        End Set
    End Property
    ''' <summary>
    ''' If PerformCataloguePriorityChecks is set to false then no catalogue code checks are performed.
    ''' This means that all updates can be applied regardless of device type.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PerformCataloguePriorityChecks() As Boolean
        Get
            Return ib_performCataloguePriorityChecks
        End Get
        Set(ByVal Value As Boolean)
            ib_performCataloguePriorityChecks = Value
        End Set
    End Property


    Public ReadOnly Property SourceReport() As WeldaVan.DataWindow.DataStore
        Get
            Return io_sourceReport
        End Get
    End Property

    Public ReadOnly Property TargetReport() As WeldaVan.DataWindow.DataStore
        Get
            Return io_targetReport
        End Get
    End Property

    ''' <summary>
    ''' The getter derives the effective flags on every read, and the setter stores the raw value.
    ''' Reading the property back can therefore differ from what was set.
    ''' </summary>
    Public Property ImportProperties() As ImportProperties
        Get
            ' The older engine's items (024) set only its options (UseNotes, WhereClauses, DELETE_DISABLED ...) or an
            ' ImportType: the operations those leave in force are worked out here from the flags as set.
            Dim lo_flags As ImportProperties = io_importFlags
            ' Flags of the older engine only (no Insert/Update/Delete): all three unless disabled.
            If lo_flags <> 0 AndAlso (lo_flags And ImportProperties.StandardAll) = 0 Then
                ' For example, flags holding only DELETE_DISABLED first gain StandardAll and then
                ' lose Delete, so inserts and updates still run.
                lo_flags = lo_flags Or ImportProperties.StandardAll
                If (lo_flags And ImportProperties.INSERT_DISABLED) <> 0 Then lo_flags = lo_flags And Not ImportProperties.Insert
                If (lo_flags And ImportProperties.DELETE_DISABLED) <> 0 Then lo_flags = lo_flags And Not ImportProperties.Delete
            End If
            ' ImportType narrows the result further: INSERT_ONLY removes Update and Delete, and
            ' InsertUpdateOnly removes Delete. For example, StandardAll combined with INSERT_ONLY
            ' leaves just Insert.
            If io_importType = ImportType.INSERT_ONLY Then lo_flags = lo_flags And Not (ImportProperties.Update Or ImportProperties.Delete)
            If io_importType = ImportType.InsertUpdateOnly Then lo_flags = lo_flags And Not ImportProperties.Delete
            Return lo_flags
        End Get
        Set(ByVal Value As ImportProperties)
            io_importFlags = Value
        End Set
    End Property

    Public Property Errors() As List(Of WeldaVan.ErrorHandler.ErrorObject)
        Get
            Return io_errors
        End Get
        Set(ByVal Value As List(Of WeldaVan.ErrorHandler.ErrorObject))
            io_errors = Value
        End Set
    End Property

    Public Property SourceConnectionModule() As Database.ConnectionModule
        Get
            Return io_sourceConnectionModule
        End Get
        Set(ByVal Value As Database.ConnectionModule)
            io_sourceConnectionModule = Value
        End Set
    End Property

    ''' <summary>
    ''' The default connectionname is SYSTEM
    ''' </summary>
    ''' <param name="ab_initialise"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetSourceConnection(ByVal ab_initialise As Boolean) As ConnectionManager
        ' With ab_initialise true and no connection yet, creates one, connects a new transaction
        ' built on the source application, and adds that transaction to the manager's
        ' TransactionList. With false it only returns the current field, which may be Nothing.
        If ab_initialise And io_sourceConnection Is Nothing Then

            If Me.SourceConnectionModule = Database.ConnectionModule.System Then
                Me.io_sourceConnection = io_sourceApp.GetConnectionFactory.GetNewConnectionManager("SYSTEM")
            Else
                ' Non-System modules map to a connection name looked up for the operating company.
                ' The PsSystem instance is disposed right after the lookup.
                Using loSystem As New PsSystem
                    Me.io_sourceConnection = io_sourceApp.GetConnectionFactory.GetNewConnectionManager(loSystem.GetConnectionName(OperatingCompany, SourceConnectionModule))
                End Using
            End If
            Dim llt As New Database.Transaction(Me.GetSourceAppObject)
            io_sourceConnection.Connect(llt)
            io_sourceConnection.TransactionList.Add(llt)


        End If

        Return io_sourceConnection
    End Function


    ''' <summary>
    ''' The target side always uses the SYSTEM connection name, with the same create, connect and
    ''' register steps as GetSourceConnection. Unlike the source method, this one is not
    ''' overridable.
    ''' </summary>
    Public Function GetTargetConnection(ByVal ab_initialise As Boolean) As ConnectionManager
        If ab_initialise And io_targetConnection Is Nothing Then
            AppObject.GetLogger.WriteLine("Initialise=True, io_targetConnection is nothing", LOG_SECTION_VERBOSE)
            io_targetConnection = io_targetApp.GetConnectionFactory.GetNewConnectionManager("SYSTEM")
            Dim llt As New Database.Transaction(Me.GetTargetAppObject)
            io_targetConnection.Connect(llt)
            io_targetConnection.TransactionList.Add(llt)
        End If
        Return io_targetConnection
    End Function

    Public Overridable Function GetSourceArgs() As Object()
        Return Me.GetImportItemSettings.GetSourceRetrievalArguments
    End Function

    Public Overridable Function GetTargetArgs() As Object()
        Return Me.GetImportItemSettings.GetTargetRetrievalArguments
    End Function

    Public Overridable Function GetSourceWhereClause() As WeldaVan.Database.WhereClause
        Return Me.GetImportItemSettings.GetSourceWhereClause
    End Function

    Public Overridable Function GetTargetWhereClause() As WeldaVan.Database.WhereClause
        Return Me.GetImportItemSettings.GetTargetWhereClause
    End Function

    ''' <summary>
    ''' Default implementation writes the rows in the datastore out to file in blocks
    ''' once the block size has been reached, and clears them from the datastore.
    ''' A block of data is stored as a zipped DWFS file.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub ProcessSourceReportIntoBatches(ByVal ab_end As Boolean, ByVal ab_sorted As Boolean)
        ' Called from the source row-retrieved handler with ab_end false and from the end-retrieve
        ' handler with ab_end true. A stop request during retrieval cancels the running retrieve,
        ' but the rows already held are still spilled below.
        If StopRequested Then
            If Not ab_end AndAlso Me.SourceReport.Transaction IsNot Nothing Then
                Me.SourceReport.DbCancel()
            End If
        End If

        ' Only the DataWindowBlocks method spills rows here. DataTableBlocks writes its own blocks
        ' inside RetrieveIntoBlocks.
        If SourceRetrievalMethod = RetrievalMethod.DataWindowBlocks Then
            ProcessReportIntoBatches(Me.SourceReport, "source", ii_sourceChunks, ab_end, ab_sorted)
        End If
    End Sub

    Protected Overridable Sub ProcessTargetReportIntoBatches(ByVal ab_end As Boolean, ByVal ab_sorted As Boolean)
        If StopRequested Then
            If Not ab_end AndAlso Me.TargetReport.Transaction IsNot Nothing Then
                Me.TargetReport.DbCancel()
            End If
        End If

        If TargetRetrievalMethod = RetrievalMethod.DataWindowBlocks Then
            ProcessReportIntoBatches(Me.TargetReport, "target", ii_targetChunks, ab_end, ab_sorted)
        End If
    End Sub

    ''' <summary>
    ''' Default implementation returns 5000 (i.e., 5000 records are retrieved
    ''' from the database at a time).
    ''' </summary>
    ''' <value>The number of rows to retrieve at a time.</value>
    ''' <remarks></remarks>
    Protected Overridable ReadOnly Property BlockSize() As Integer
        Get
            ' Used both as the spill threshold during retrieval and as the number of rows per
            ' block when SortChunks rewrites the blocks in sorted order.
            Return 5000
        End Get
    End Property

    ''' <summary>
    ''' The only methods that are currently implemented are dwBlocks and datatable blocks.
    ''' The method (datatable blocks) requires that the primary keys are specified in the import
    ''' item (somewhere) via the getprimarykeys method.
    '''   This gets a list of those primary keys that the datawindow is using at the moment.  It is probably not
    '''   going to be up to the job in those generic imports (i.e., datawindow import item)
    '''   Override is (new) setsourceprimarykeys or settargetprimarykeys.  These should cause a constant in the
    '''   importitem to be set.  In the above case you can modify the getprimarykeys to return
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable ReadOnly Property SourceRetrievalMethod() As RetrievalMethod
        Get
            ' The DataTableBlocks alternative sorts during retrieval, using the target report's
            ' key columns and column types even for the source side.
            Return RetrievalMethod.DataWindowBlocks
        End Get
    End Property

    Protected Overridable ReadOnly Property TargetRetrievalMethod() As RetrievalMethod
        Get
            Return RetrievalMethod.DataWindowBlocks
        End Get
    End Property

    ''' <summary>
    ''' When true, LoadData retrieves source and target on two threads at once. Overriding it to
    ''' return false loads them one after the other and lets a stop request skip the target load.
    ''' </summary>
    Protected Overridable ReadOnly Property LoadDataAsynchronously() As Boolean
        Get
            Return (True)
        End Get
    End Property


#Region "File Processing"
    ''' <summary>
    ''' Spills the rows once the in-memory count reaches BlockSize, or on the final call if any rows
    ''' remain. With BlockSize 5000 and 12,000 rows, the row events write blocks 1 and 2 of 5000
    ''' rows each, and the end-retrieve call writes block 3 with 2000 rows.
    ''' </summary>
    Private Sub ProcessReportIntoBatches(ao_datastore As DataWindow.DataStore, ByVal as_reportName As String, ByRef ai_chunkCount As Integer, ByVal ab_end As Boolean, ByVal ab_sorted As Boolean)
        Dim li_count As Integer = ao_datastore.RowCount
        If (li_count >= Me.BlockSize) Or (ab_end And li_count > 0) Then

            Select Case as_reportName
                Case "source"
                    OnSourceRetrieved("Writing block " & (ai_chunkCount + 1) & "...")
                Case "target"
                    OnTargetRetrieved("Writing block " & (ai_chunkCount + 1) & "...")
            End Select

            ' A scratch datastore with the same syntax takes the rows by RowsMove. This empties
            ' the live report, so retrieval keeps filling it from row 1.
            Using loDataStore As New DataWindow.DataStore
                loDataStore.Create(ao_datastore.Syntax)

                ' A freshly created store has no rows, so the start row is clamped up to 1.
                Dim li_startRow As Integer = loDataStore.RowCount
                If li_startRow < 1 Then
                    li_startRow = 1
                End If

                ao_datastore.RowsMove(1, li_count, DataBuffer.Primary, loDataStore, li_startRow, DataBuffer.Primary)
                ' WriteChunkToFile increments the ByRef counter, so ii_sourceChunks or
                ' ii_targetChunks ends up equal to the number of blocks written.
                WriteChunkToFile(loDataStore, as_reportName, ai_chunkCount, ab_sorted)
            End Using

            Select Case as_reportName
                Case "source"
                    OnSourceRetrieved("Loading block " & (ai_chunkCount + 1) & "...")
                Case "target"
                    OnTargetRetrieved("Loading block " & (ai_chunkCount + 1) & "...")
            End Select
            ' Forces a full collection after each block so the memory of the moved rows is
            ' reclaimed before more rows arrive.
            GC.Collect()
        End If
    End Sub

    ''' <summary>
    ''' Increments the counter first, so blocks are numbered from 1. The store's full state is
    ''' serialised to bytes and written as one entry into its own zip file in the block directory;
    ''' for example, the third unsorted source block goes to "source-bs-3.zip".
    ''' </summary>
    Private Sub WriteChunkToFile(ao_datastore As DataWindow.DataStore, as_reportName As String, ByRef ai_chunkCount As Integer, ab_sorted As Boolean)
        ai_chunkCount += 1

        Dim loFullState As DataWindowFullState = ao_datastore.GetFullState
        Using loMemoryStream As New System.IO.MemoryStream(loFullState.ToByteArray)
            Me.GetCompression.AddFileToZip(GetBlockFilePath(as_reportName, ai_chunkCount, ab_sorted), GetTitleForFileOutput() & ai_chunkCount & ".dwfs", loMemoryStream)
        End Using
        loFullState = Nothing

        GC.Collect()
    End Sub

    ''' <summary>
    ''' Copies the blocks to the backup zip first when that is enabled, then removes the whole run
    ''' directory. A failed delete is retried after a forced collection and a 50 ms sleep; after the
    ''' 101st failure the error is logged and rethrown, which amounts to about 5 seconds of waiting.
    ''' </summary>
    Private Sub DeleteTempChunkFiles()
        BackupBlockData()

        Dim ls_directoryName As String = GetBlockDirectoryPath()
        Dim li_time As Integer
        If System.IO.Directory.Exists(ls_directoryName) Then
            While True
                Try
                    System.IO.Directory.Delete(ls_directoryName, True)
                    Exit While
                Catch ex As Exception
                    li_time = li_time + 1
                    If li_time > 100 Then
                        AppObject.GetLogger.WriteLine("Failed to get lock on " & ls_directoryName, LOG_SECTION)
                        Throw
                    Else
                        GC.Collect()
                        System.Threading.Thread.Sleep(50)
                    End If
                End Try
            End While
        End If
    End Sub

    ''' <summary>
    ''' Changed so that block data is in separate ZIP files in their own directory
    ''' per import per schedule item run.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub BackupBlockData()
        ' Runs only when the machine-wide registry value BackupBlockData reads "1". A missing
        ' value reads as "0", so the backup is skipped.
        If Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration\Import", "BackupBlockData", "0") = "1" Then

            Dim ls_blockDirectoryName As String = GetBlockDirectoryPath()

            ' Backups go beside the log file, in a "Schedule Run" folder named by the run ID, with
            ' one zip per item title. Each block zip is added to it as an entry named after the
            ' block file.
            Dim ls_backupDirectoryName As String = New IO.FileInfo(AppObject.GetLogger.FilePath).Directory.FullName
            ls_backupDirectoryName &= "\Schedule Run"

            ls_backupDirectoryName &= "\" & ScheduleItem.RunID
            If Not System.IO.Directory.Exists(ls_backupDirectoryName) Then
                System.IO.Directory.CreateDirectory(ls_backupDirectoryName)
            End If


            Dim ls_backupFileName As String = ls_backupDirectoryName & "\" & GetTitle() & ".zip"

            If System.IO.Directory.Exists(ls_blockDirectoryName) Then
                Dim lsa_fileNames As String() = System.IO.Directory.GetFiles(ls_blockDirectoryName)
                For Each ls_filename As String In lsa_fileNames
                    Using loFileStream As System.IO.Stream = New IO.FileInfo(ls_filename).OpenRead
                        Me.GetCompression.AddFileToZip(ls_backupFileName, New IO.FileInfo(ls_filename).Name, loFileStream)
                    End Using
                Next
            End If

        End If
    End Sub

    Private Sub LoadSourceChunk(ai_chunk As Integer, ab_sorted As Boolean)
        LoadChunk(Me.SourceReport, "source", ai_chunk, ab_sorted)
    End Sub

    Private Sub LoadTargetChunk(ai_chunk As Integer, ab_sorted As Boolean)
        LoadChunk(Me.TargetReport, "target", ai_chunk, ab_sorted)
    End Sub

    ''' <summary>
    ''' Gets the temporary directory where the blocks for this schedule item run are kept.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBlockDirectoryPath() As String
        ' One directory per run: %TEMP%\WeldaVan
        ' Imports\P<profile>\<ScheduleItemID>\<title>\<RunID>. Without a schedule item, all runs
        ' of the profile share the profile directory.
        Dim ls_filePath As String = Environment.GetEnvironmentVariable("TEMP") & "\WeldaVan Imports"
        ' The profile number keeps runs of different profiles apart. CleanupHistoricalBlockData
        ' builds the same prefix, so it can find the run directories left by earlier runs.
        ls_filePath &= "\P" & AppObject.GetProfile
        If Not ScheduleItem Is Nothing Then
            ls_filePath &= "\" & ScheduleItem.ScheduleItemID & "\" & GetTitle() & "\" & ScheduleItem.RunID
        End If
        Return ls_filePath
    End Function


    ''' <summary>
    ''' The blocks should be in temp, in a ps/p5 directory
    ''' Probably a call to clean out any stale temporary blocks of data.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CleanupHistoricalBlockData()
        ' Works one level above GetBlockDirectoryPath and deletes every run subdirectory under the
        ' item's title directory, which removes blocks left by earlier runs before Start creates
        ' the current one. Without a schedule item, the subdirectories of the profile directory
        ' are deleted instead.
        Dim ls_filePath As String = Environment.GetEnvironmentVariable("TEMP") & "\WeldaVan Imports"
        ls_filePath &= "\P" & AppObject.GetProfile
        If Not ScheduleItem Is Nothing Then
            ls_filePath &= "\" & ScheduleItem.ScheduleItemID & "\" & GetTitle()
        End If

        If System.IO.Directory.Exists(ls_filePath) Then
            Dim loDirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(ls_filePath)
            For Each loSubDir As IO.DirectoryInfo In loDirInfo.GetDirectories()
                Try
                    ' A directory that fails with an IOException, such as one still locked, is
                    ' left in place and the loop moves on. Other exception types still propagate
                    ' to Start.
                    loSubDir.Delete(True)
                Catch ex As IO.IOException
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Get the file name for the parent ZIP file where blocks are compressed.
    ''' </summary>
    ''' <param name="as_reportName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBlockFilePath(ByVal as_reportName As String) As String
        ' Single zip per report used by the DataTableBlocks retrieval, for example
        ' "...\target.zip" inside the run directory.
        Return GetBlockDirectoryPath() & "\" & as_reportName & ".zip"
    End Function


    ''' <summary>
    ''' Get the file name for a particular block within the main ZIP file for a report
    ''' </summary>
    ''' <param name="as_reportName">Report being processed.</param>
    ''' <param name="ai_part">Block being processed.</param>
    ''' <param name="ab_sorted">Whether the block holds sorted rows.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBlockFilePath(ByVal as_reportName As String, ai_part As Integer, ab_sorted As Boolean) As String
        ' Sorted and unsorted blocks with the same number live in different files. SortChunks can
        ' therefore read block n unsorted while it writes sorted blocks.
        Return GetBlockDirectoryPath() & "\" & as_reportName & "-" & IIf(ab_sorted, "as", "bs") & "-" & ai_part & ".zip"
        ' sorted = as, unsorted = bs
    End Function

    ''' <summary>
    ''' Reads one block from its zip, restores its full state into a scratch datastore and appends
    ''' those rows after the report's current rows. The scratch store is disposed even when reading
    ''' fails.
    ''' </summary>
    Private Sub LoadChunk(ao_dataStore As WeldaVan.DataWindow.DataStore, as_reportName As String, ai_chunk As Integer, ab_sorted As Boolean)
        Dim loTempDataStore As New DataWindow.DataStore
        Dim lo_state As DataWindowFullState
        Try
            loTempDataStore.Create(ao_dataStore.Syntax)
            lo_state = (DataWindowFullState.FromByteArray(Me.GetCompression.GetFileFromZipAsBytes(GetBlockFilePath(as_reportName, ai_chunk, ab_sorted), GetTitleForFileOutput() & ai_chunk & ".dwfs")))
            loTempDataStore.SetFullState(lo_state)
            ' Appending after the existing rows keeps any unprocessed rows from the previous block
            ' ahead of the new ones, which preserves key order for the merge.
            Dim li_startRow As Integer = ao_dataStore.RowCount + 1
            If li_startRow < 1 Then
                li_startRow = 1
            End If

            loTempDataStore.RowsMove(1, loTempDataStore.RowCount, DataBuffer.Primary, ao_dataStore, li_startRow, DataBuffer.Primary)
        Finally
            If loTempDataStore IsNot Nothing Then
                CType(loTempDataStore, IDisposable).Dispose()
            End If

        End Try

        GC.Collect()
    End Sub


    ''' <summary>
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SortSourceChunks()
        ' Skipped when the subclass reports the source as already sorted. Otherwise the blocks are
        ' sorted by io_sourcePrimaryKeys.
        If Not Me.SourceAlreadySorted Then
            If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("About to sort source in DataWindow.")
            SortChunks(Me.SourceReport, "source", Me.ii_sourceChunks, io_sourcePrimaryKeys)
        End If
    End Sub

    Private Sub SortTargetChunks()
        If Not Me.TargetAlreadySorted Then
            If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("About to sort target in DataWindow.")
            SortChunks(Me.TargetReport, "target", Me.ii_targetChunks, io_targetPrimaryKeys)
        End If
    End Sub

    ''' <summary>
    ''' Sorts across all blocks at once: every unsorted block is loaded into one datastore, sorted
    ''' on the key columns, then cut back into BlockSize pieces and written as sorted blocks. The
    ''' whole side is in memory at the peak, and the chunk count is replaced by the number of sorted
    ''' blocks written.
    ''' </summary>
    Private Sub SortChunks(ao_dataStore As WeldaVan.DataWindow.DataStore, as_reportName As String, ByRef ai_chunks As Integer, ByVal ao_columns As String())
        Dim lo_state As DataWindowFullState
        Dim li_chunk As Integer = 0
        Dim li_totalChunks As Integer

        Using loSourceReport As New DataWindow.DataStore
            loSourceReport.Create(ao_dataStore.Syntax)

            Using loTempDataStore As New DataWindow.DataStore
                loTempDataStore.Create(ao_dataStore.Syntax)

                For li_loop As Integer = 1 To ai_chunks
                    lo_state = (DataWindowFullState.FromByteArray(Me.GetCompression.GetFileFromZipAsBytes(GetBlockFilePath(as_reportName, li_loop, False), GetTitleForFileOutput() & li_loop & ".dwfs")))
                    loTempDataStore.SetFullState(lo_state)
                    ' The insert position does not matter here, because the combined rows are
                    ' sorted afterwards.
                    Dim li_startRow As Integer = loSourceReport.RowCount
                    If li_startRow < 1 Then
                        li_startRow = 1
                    End If

                    loTempDataStore.RowsMove(1, loTempDataStore.RowCount, DataBuffer.Primary, loSourceReport, li_startRow, DataBuffer.Primary)
                    GC.Collect()
                Next

                AppObject.GetLogger.WriteLine("About to sort " & as_reportName & ": " & String.Join(",", ao_columns), LOG_SECTION)
                ' Setting the sorted flag makes the merge load the "as" files that are written
                ' next.
                SortDataStore(loSourceReport, ao_columns)
                Select Case as_reportName
                    Case "source"
                        ib_sourceSorted = True
                    Case "target"
                        ib_targetSorted = True
                End Select

                Dim li_rowCount As Integer
                li_totalChunks = 0
                While loSourceReport.RowCount > 0
                    li_totalChunks += 1

                    ' For example, 12,000 rows with BlockSize 5000 are written as sorted blocks of
                    ' 5000, 5000 and 2000 rows.
                    If loSourceReport.RowCount >= Me.BlockSize Then
                        li_rowCount = BlockSize
                    Else
                        li_rowCount = loSourceReport.RowCount
                    End If

                    Dim li_startRow As Integer = loTempDataStore.RowCount
                    If li_startRow < 1 Then
                        li_startRow = 1
                    End If

                    loSourceReport.RowsMove(1, li_rowCount, DataBuffer.Primary, loTempDataStore, li_startRow, DataBuffer.Primary)
                    WriteChunkToFile(loTempDataStore, as_reportName, li_chunk, True)
                    ' Reset empties the scratch store so that each written block holds only the
                    ' rows just moved into it.
                    loTempDataStore.Reset()
                    GC.Collect()
                End While
                ai_chunks = li_totalChunks

            End Using

            Dim li_count As Integer = loSourceReport.RowCount
        End Using
        GC.Collect()

    End Sub

#End Region

#End Region

#Region "Useful utility methods which can be used by implementors"
    Protected Sub SetUseFoxProDates(ByVal ab_use As Boolean)
        ib_useFoxProDates = ab_use
    End Sub

    Private Shared io_md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create
    ''' <summary>
    ''' Hashes the string's bytes in the platform's default encoding and returns 32 lower-case hex
    ''' digits.
    ''' </summary>
    Protected Shared Function HashString(ByVal as_string As String) As String
        Return BytesToHexString(io_md5.ComputeHash(ASCIIEncoding.Default.GetBytes(as_string))).ToLower
    End Function

    ''' <summary>
    ''' Writes two upper-case hex digits per byte, so bytes 0x0A and 0xFF give "0AFF", which
    ''' HashString then lower-cases.
    ''' </summary>
    Private Shared Function BytesToHexString(ByVal input() As Byte) As String
        Dim sb As New StringBuilder(64)
        For i As Integer = 0 To input.Length - 1
            sb.Append(String.Format("{0:X2}", input(i)))
        Next
        Return sb.ToString
    End Function
#End Region

#Region "Dataprocessing"

    ''' <summary>
    ''' Setup reports and start import.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Start()
        Try
            ' Verbose logging is decided afresh for each run.
            LOGGING_VERBOSE = AppObject.GetLogger.IsLogSectionEnabled(LOG_SECTION_VERBOSE)

            OnSourceRetrieved("Clearing old cached data...")
            ' Clears the directories of earlier runs before creating this run's directory. Block
            ' file names hold only the report name, sort state and number, so old files would
            ' otherwise be found under the same names.
            CleanupHistoricalBlockData()
            OnSourceRetrieved("Initialising...")
            OnTargetRetrieved("Initialising...")

            If Not IO.Directory.Exists(GetBlockDirectoryPath()) Then
                IO.Directory.CreateDirectory(GetBlockDirectoryPath())
            End If

            ' Each side gets its own new application instance, so source and target retrievals,
            ' factories and connections stay apart. Both are disposed in CleanupImport.
            io_sourceApp = AppObject.GetNewAppInstance(True)
            io_targetApp = AppObject.GetNewAppInstance(True)

            'Reset counters
            ii_sourceChunks = 0
            ' Chunk counts and sorted flags must be reset before retrieval, because the retrieve
            ' handlers add to the counts and the merge loop uses them to decide how many blocks to
            ' load.
            ii_targetChunks = 0
            ib_sourceSorted = False
            ib_targetSorted = False
            ' Opens the source connection before the subclass builds its report, so the connection
            ' already exists when GetNewSourceReport runs.
            Me.GetSourceConnection(True)

            'get the new source report
            io_sourceReport = GetNewSourceReport()

            OnSourceReportInitialised()

            ' A missing report is reported through OnError and the run returns without
            ' CleanupImport, so the per-side applications and connections remain until Dispose.
            If io_sourceReport Is Nothing Then
                OnError(New InvalidOperationException("Source report failed to initialise."))
                Return
            End If
            If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Source Report: " & io_sourceReport.Syntax, LOG_SECTION_VERBOSE)

            'get the new target report
            If io_targetConnection Is Nothing Then
                io_targetConnection = GetTargetConnection(True)
            End If
            io_targetReport = GetNewTargetReport()

            OnTargetReportInitialised()


            If io_targetReport Is Nothing Then
                OnError(New InvalidOperationException("Target report failed to initialise."))
                Return
            End If
            If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Target Report: " & io_targetReport.Syntax, LOG_SECTION_VERBOSE)

            ' The order matters. InitialiseImportItem needs the target report for keys and
            ' catalogue checks, and ConfigureImport needs the opco field name and catalogue
            ' settings that initialisation produces.
            InitialiseImportItem()

            ConfigureImport()

            'run the import
            If Me.ImportType = ImportType.OneToMany Then
                Me.RunImport_OneToMany()
            Else
                Me.RunImport()
            End If

            'now we must tidy up
            CleanupImport()
        Catch ex As Exception
            ' Any exception from setup or from the run is reported here. CleanupImport is then
            ' skipped and left to Dispose.
            OnError(ex)
        End Try
    End Sub

    Public Overrides Sub Finish()
    End Sub

    ''' <summary>
    ''' Handlers are attached before retrieval so that each retrieved row can trigger block spilling
    ''' and each retrieve end writes the last partial block.
    ''' </summary>
    Protected Overridable Function LoadData() As Long
        AddHandler io_sourceReport.RowRetrieved, AddressOf OnSourceRowRetrieved
        AddHandler io_sourceReport.EndRetrieve, AddressOf OnSourceEndRetrieved
        AddHandler io_targetReport.RowRetrieved, AddressOf OnTargetRowRetrieved
        AddHandler io_targetReport.EndRetrieve, AddressOf OnTargetEndRetrieved

        Try
            ib_errorLoading = False

            ' Both retrieves run at once and LoadData waits for both threads. The shared error
            ' flag, which either thread can set, decides the result afterwards.
            If LoadDataAsynchronously Then
                Dim loThreadSource As New System.Threading.Thread(AddressOf LoadSource_Internal)
                loThreadSource.Start()
                Dim loThreadTarget As New System.Threading.Thread(AddressOf LoadTarget_Internal)
                loThreadTarget.Start()
                loThreadSource.Join()
                loThreadTarget.Join()
            Else
                LoadSource_Internal()
                ' In the sequential path, a stop request after the source load returns 1 without
                ' loading the target.
                If Not ScheduleItem Is Nothing AndAlso ScheduleItem.StopRequested Then
                    Return 1
                End If
                LoadTarget_Internal()
            End If

            ' Returns -1 if either side flagged an error and 1 otherwise. These returns leave the
            ' handlers attached; the RemoveHandler lines run only after an exception has been
            ' caught, and the result is then 0.
            If ib_errorLoading Then
                Return -1
            Else
                Return 1
            End If

        Catch ex As Exception
            OnError(ex)
        End Try
        RemoveHandler io_sourceReport.RowRetrieved, AddressOf OnSourceRowRetrieved
        RemoveHandler io_sourceReport.EndRetrieve, AddressOf OnSourceEndRetrieved
        RemoveHandler io_targetReport.RowRetrieved, AddressOf OnTargetRowRetrieved
        RemoveHandler io_targetReport.EndRetrieve, AddressOf OnTargetEndRetrieved
    End Function

    ''' <summary>
    ''' Replaces any existing sort with ascending sorts on the given columns in order, so the first
    ''' column is the major key. This column order has to match the order in which ComparePrimaryKey
    ''' compares the key values.
    ''' </summary>
    Private Sub SortDataStore(ao_dataStore As WeldaVan.DataWindow.DataStore, ao_columns As String())
        ao_dataStore.ClearSort()
        For Each ls_column As String In ao_columns
            ao_dataStore.AddSort(ls_column, Database.SortDirection.Ascending)
        Next
        ao_dataStore.ApplySort()
    End Sub
    ''' <summary>
    ''' Retrieves, applies the settings filter, commits the source transaction, then sorts. Block
    ''' files are sorted by SortSourceChunks and in-memory rows by SortDataStore. A negative
    ''' retrieve result only flags the error, and filtering and sorting still run.
    ''' </summary>
    Private Sub LoadSource_Internal()
        Try
            If LoadSource() < 0 Then
                SetErrorLoading()
            End If

            If GetImportItemSettings.GetSourceFilter <> "" Then
                io_sourceReport.SetFilter(GetImportItemSettings.GetSourceFilter)
                io_sourceReport.Filter()
            End If

            OnSourceRetrieved(io_sourceReport.RowCount)

            If Not io_sourceReport.Transaction Is Nothing Then
                If io_sourceReport.Transaction.IsConnected Then
                    io_sourceReport.Transaction.Commit()
                End If
            End If

            If Not SourceAlreadySorted Then
                OnSourceRetrieved("Sorting Source...")
                ' With DataTableBlocks the blocks were already sorted during retrieval, so neither
                ' branch runs when that method produced chunks.
                If ii_sourceChunks > 0 AndAlso Me.SourceRetrievalMethod = RetrievalMethod.DataWindowBlocks Then
                    SortSourceChunks()
                ElseIf ii_sourceChunks = 0 Then
                    SortDataStore(Me.SourceReport, Me.io_sourcePrimaryKeys)
                End If
            End If
            OnSourceRetrieved("Source Ready")
        Catch ex As Exception
            OnError(ex)
            SetErrorLoading()
        End Try
    End Sub

    Protected Sub SetErrorLoading()
        ib_errorLoading = True
    End Sub

    ''' <summary>
    ''' Same steps as LoadSource_Internal, except that the target transaction is not committed here.
    ''' </summary>
    Private Sub LoadTarget_Internal()
        Try
            If LoadTarget() < 0 Then Me.SetErrorLoading()

            If GetImportItemSettings.GetTargetFilter <> "" Then
                io_targetReport.SetFilter(GetImportItemSettings.GetTargetFilter)
                io_targetReport.Filter()
            End If

            OnTargetRetrieved(io_targetReport.RowCount)
            If Not TargetAlreadySorted Then
                OnTargetRetrieved("Sorting Target...")
                If ii_targetChunks > 0 AndAlso Me.TargetRetrievalMethod = RetrievalMethod.DataWindowBlocks Then
                    SortTargetChunks()
                ElseIf ii_targetChunks = 0 Then
                    SortDataStore(Me.TargetReport, Me.io_targetPrimaryKeys)
                End If
            End If

            OnTargetRetrieved("Target Ready")
        Catch ex As Exception
            OnError(ex)
            SetErrorLoading()
        End Try
    End Sub

    ''' <summary>
    ''' The title with spaces removed plus a backslash forms the folder part of each block's zip
    ''' entry. For example, the title "Stock Import" gives entries such as "StockImport\1.dwfs".
    ''' </summary>
    Private Function GetTitleForFileOutput() As String
        Return GetTitle().Replace(" ", "") & "\"
    End Function

    ''' <summary>
    ''' Pre import validation is so that it can be implemented 
    ''' on certain import types so that performance is improved.
    ''' for instance the product report (JobImImportItem would default
    ''' the opco and prodcatalogue to spring/group.  However ClubImListImportItem
    ''' validates that there is at most one row returned.
    ''' This makes the import significantly faster at the cost of a "more expensive"
    ''' check (significantly less rows in the import).
    ''' The RowCount on the DataWindow and on PowerBuilder rowsmoves is very fast. This
    ''' means that situations where devices have not changed or products have been deleted
    ''' are very quickly detected, and the import quickly aborted.  In addition to this the
    ''' assumption is that between imports most products won't change (that much) so making
    ''' the product report row counts very low is very desirable. The product (and sales) table(s)
    ''' being in prodcatalogue is surely the most suitable option.  However some imports run
    ''' on other catalogues :
    ''' </summary>
    ''' <returns>ErrorHandler.PS_SUCCESS: success.  Other possible return codes
    ''' PS_DATA_NOT_VALID:  This means that something came through the validation routines
    ''' PS_LOAD_DATA_FAILED :This means that no data came through to the validation routine
    ''' All other return types uch as PS_INVALID _SERVICE
    ''' PS_USER_CANCELLED
    ''' PS_INVALID_REPORT_SYNTAX
    ''' PS_INVALID_REPORT_REFERENCE
    ''' PS_SQL_ERROR
    ''' PS_RETRIEVE_FAILED
    ''' are not returned here</returns>
    ''' <remarks></remarks>
    Protected Overridable Function PreImportValidation() As Long
        ' A result below 1 only produces a status message, and both run methods continue with the
        ' import.
        Return Me.GetImportItemSettings.ValidateSettings()
    End Function

    Public Overridable Function RunImport() As Long

        Try
            Dim lb_modified As Boolean
            ' The two cursors are 1-based row numbers into the rows currently in memory.
            ' PerformUpdate resets them to 1 whenever it drops processed rows.
            Dim ll_sourceRow As Long = 1
            Dim ll_targetRow As Long = 1

            Dim li_start As Date = Now
            Dim lo_cancelEvent As New System.ComponentModel.CancelEventArgs()
            Dim li_loadedSourceChunk As Integer = 0
            Dim li_loadedTargetChunk As Integer = 0

            OnStatusChanged(New StatusChangedEventArgs("Preparing Import..."))

            ' A failed validation does not stop the run; only the status text changes.
            If PreImportValidation() < 1 Then
                ' May have already occured
                ' We need to fire an OnError.. The ONERROR should be traceable
                ' back to the main output even though it's executed using a thread
                OnStatusChanged(New StatusChangedEventArgs("Failed Pre Import Validation."))
            End If

            ' The cancel check comes before the counters are reset, so a cancelled run keeps the
            ' previous run's counts.
            OnImportStarting(lo_cancelEvent)
            If lo_cancelEvent.Cancel Then
                ' possibly return further information here.
                Return -1
            End If

            ii_errors = 0
            ii_deletes = 0
            ii_inserts = 0
            ii_updates = 0
            ii_processed = 0
            If Not ScheduleItem Is Nothing AndAlso ScheduleItem.StopRequested Then
                Return -1
            End If

            ' Returns -102 after raising ImportFinished. This return comes before
            ' DeleteTempChunkFiles, so the run directory stays until CleanupHistoricalBlockData
            ' runs at the next Start.
            If LoadData() < 0 Then
                OnImportFinished()
                Return -102
            End If
            OnStatusChanged(New StatusChangedEventArgs("Performing Import, Please wait..."))


            ' Loops while either side has unread rows in memory or unloaded blocks. Each pass
            ' compares the current keys and then inserts the source row, updates the matching
            ' target row, or deletes the target row, moving the cursors accordingly.
            Do While ((ll_sourceRow <= Me.SourceReport.RowCount) Or (ll_targetRow <= Me.TargetReport.RowCount) Or (Me.ii_targetChunks > li_loadedTargetChunk) Or (Me.ii_sourceChunks > li_loadedSourceChunk))

                ii_processed += 1

                If ii_sourceChunks > 0 Then
                    ' Progress shows the rows left in the loaded block, alongside the block
                    ' number.
                    OnSourceRetrieved("Block " & li_loadedSourceChunk & " of " & ii_sourceChunks & ": " & (SourceReport.RowCount - ll_sourceRow))
                Else
                    OnSourceRetrieved(SourceReport.RowCount - ll_sourceRow)
                End If

                If ii_targetChunks > 0 Then
                    OnTargetRetrieved("Block " & li_loadedTargetChunk & " of " & ii_targetChunks & ": " & (TargetReport.RowCount - ll_targetRow))
                Else
                    OnTargetRetrieved(TargetReport.RowCount - ll_targetRow)
                End If

                ' When the source cursor passes the last row in memory, the next block is
                ' appended. Blocks load in order and each at most once.
                If io_sourceReport.RowCount < ll_sourceRow Then
                    'Need to load in the next block?

                    If li_loadedSourceChunk < ii_sourceChunks Then
                        li_loadedSourceChunk = li_loadedSourceChunk + 1
                        If Me.SourceRetrievalMethod = RetrievalMethod.DataTableBlocks Then
                            Using LC_blockRetrievalMethod As New DataStoreDataTableService(Me.SourceReport)
                                ' Elements 1 to ii_sourceChunks of io_sourceBlocks match the block
                                ' numbers, and element 0 goes with every load.
                                LC_blockRetrievalMethod.RetrieveUsingBlock(GetBlockFilePath("source", li_loadedSourceChunk, ib_sourceSorted), GetTitleForFileOutput(), io_sourceBlocks(0), io_sourceBlocks(li_loadedSourceChunk))
                            End Using
                        Else
                            LoadSourceChunk(li_loadedSourceChunk, ib_sourceSorted)
                            ' Moved-in rows would otherwise carry a new-row status, which would
                            ' make UpdateTargetRow choose the insert column list. Resetting the
                            ' status keeps these rows treated as existing.
                            Me.SourceReport.ResetUpdateStatus()
                        End If

                        If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Source Report XML: " & io_sourceReport.XML)
                    End If
                End If
                If io_targetReport.RowCount < ll_targetRow Then
                    If li_loadedTargetChunk < ii_targetChunks Then
                        li_loadedTargetChunk += 1

                        ' Pending target changes are saved before a new target block is appended,
                        ' so the save and the dropping of processed rows happen against the
                        ' current block.
                        PerformUpdate(lb_modified, ll_sourceRow, ll_targetRow, False, True)
                        If Me.TargetRetrievalMethod = RetrievalMethod.DataTableBlocks Then
                            Using LC_blockRetrievalMethod As New DataStoreDataTableService(Me.TargetReport)
                                LC_blockRetrievalMethod.RetrieveUsingBlock(GetBlockFilePath("target", li_loadedTargetChunk, ib_targetSorted), GetTitleForFileOutput(), io_targetBlocks(0), io_targetBlocks(li_loadedTargetChunk))
                            End Using
                        Else
                            LoadTargetChunk(li_loadedTargetChunk, ib_targetSorted)
                            Me.TargetReport.ResetUpdateStatus()
                        End If

                        If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Target Report XML: " & io_targetReport.XML)
                    End If
                End If

                ' A stop request returns -1 from inside the loop, which skips the final save, the
                ' Finished events and the deletion of the temp files.
                If Not ScheduleItem Is Nothing AndAlso ScheduleItem.StopRequested Then
                    Return -1
                End If

                If ll_sourceRow <= io_sourceReport.RowCount Then
                    ' Source rows remain but the target rows in memory are used up, so each
                    ' remaining source row is an insert at the target cursor.
                    If ll_targetRow > io_targetReport.RowCount Then

                        If CanInsertRow(ll_sourceRow) Then
                            If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Insert Row, sourcerow: " & ll_sourceRow & ", targetrow: " & ll_targetRow)
                            ' InsertRow returns the new row number, which becomes the cursor.
                            ' After copying the values the cursor moves past the inserted row, so
                            ' the existing target row there is compared next.
                            ll_targetRow = io_targetReport.InsertRow(ll_targetRow)
                            ii_inserts += 1
                            lb_modified = True
                            UpdateTargetRow(ll_sourceRow, ll_targetRow)
                            ll_targetRow += 1
                        End If
                        ll_sourceRow += 1
                    Else
                        ' With ordinal keys, source "B" against target "C" gives Insert: B goes in
                        ' before C and only the source advances. "C" against "C" gives Update and
                        ' both cursors advance. "D" against "C" gives Delete: the target row is
                        ' removed or skipped while the source row stays.
                        Select Case ComparePrimaryKey(ll_sourceRow, ll_targetRow)
                            Case ImportProperties.Insert
                                ' Check to see if it's ok to insert the row
                                If CanInsertRow(ll_sourceRow) Then
                                    ll_targetRow = io_targetReport.InsertRow(ll_targetRow)
                                    ii_inserts += 1
                                    lb_modified = True
                                    UpdateTargetRow(ll_sourceRow, ll_targetRow)
                                    ll_targetRow += 1
                                End If
                                ll_sourceRow = ll_sourceRow + 1
                            Case ImportProperties.Update
                                ' An update is counted only when the row passes CanUpdateRow and
                                ' UpdateTargetRow reports a real change. Both cursors advance
                                ' either way.
                                If CanUpdateRow(ll_sourceRow, ll_targetRow) AndAlso UpdateTargetRow(ll_sourceRow, ll_targetRow) > 0 Then
                                    ii_updates += 1
                                    lb_modified = True
                                End If
                                ll_targetRow = ll_targetRow + 1
                                ll_sourceRow = ll_sourceRow + 1
                            Case ImportProperties.Delete
                                ' A deleted row leaves the primary buffer, so the next row moves
                                ' up under the same cursor and the cursor stays put. A row that is
                                ' kept is skipped by advancing the cursor.
                                If CanDeleteRow(ll_targetRow) Then
                                    DeleteTargetRow(ll_targetRow)
                                    ii_deletes += 1
                                    lb_modified = True
                                Else
                                    ll_targetRow += 1
                                End If
                        End Select
                    End If
                Else
                    ' The source rows are used up with no blocks left to load, so the remaining
                    ' target rows are deleted or skipped one at a time.
                    If CanDeleteRow(ll_targetRow) Then
                        If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Delete Row, sourcerow: " & ll_sourceRow & ", targetrow: " & ll_targetRow)
                        DeleteTargetRow(ll_targetRow)
                        ii_deletes += 1
                        lb_modified = True
                    Else
                        ll_targetRow += 1
                    End If
                End If
                ' Called on every pass. It saves only when something changed and a cursor has
                ' passed UpdateBlockSize, then drops the processed rows so that memory stays
                ' bounded.
                PerformUpdate(lb_modified, ll_sourceRow, ll_targetRow, False, False)
            Loop

            ' Final save with ab_finished true, which also resets both reports afterwards.
            PerformUpdate(lb_modified, ll_sourceRow, ll_targetRow, True, False)

        Catch ex As Exception
            ' An exception ends the merge. Pending changes lose their update status and the error
            ' counter rises, but the finishing events and temp file deletion below still run.
            OnError(ex)

            Me.TargetReport.ResetUpdateStatus()
            ii_errors += 1
        End Try
        OnSourceRowFocusChanged(New DataWindow.RowFocusChangedEventArgs(Me.SourceReport.RowCount))
        OnTargetRowFocusChanged(New DataWindow.RowFocusChangedEventArgs(Me.TargetReport.RowCount))

        OnSourceRetrieved("Finished")
        OnTargetRetrieved("Finished")
        OnStatusChanged(New StatusChangedEventArgs("Import Complete"))
        OnImportFinished()
        ' Returns 1 after a merge that completed or failed. Only cancel, stop and load failure
        ' return other values.
        DeleteTempChunkFiles()

        Return 1
    End Function

    ''' <summary>
    ''' Implemented as part of the pagination.  Relies on the "save to file" by the 
    ''' dataprocessing.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable ReadOnly Property UpdateBlockSize() As Integer
        Get
            ' Cursor threshold for PerformUpdate. Once either cursor passes this row number,
            ' changes are saved and the rows before the cursors are taken out of the primary
            ' buffer.
            Return 100
        End Get
    End Property

    ''' <summary>
    ''' Default implementation saves changes.  This method can be use to track 
    ''' </summary>
    ''' <param name="commit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function SaveTargetChanges(commit As Boolean) As Long
        ' Saves without committing. PerformUpdate then commits or rolls back according to the
        ' result.
        Return io_targetReport.Save(commit)
    End Function

    ''' <summary>
    ''' Default implementation rollsback changes
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub RollbackTargetChanges()
        io_targetReport.Transaction.Rollback()
    End Sub

    ''' <summary>
    ''' Default implementation takes transaction assigned to TargetReport.Transaction
    ''' and marks it as in use. This method can be used if a report has been created
    ''' outside of the normal GetReports and reports dictionary. In which case a 
    ''' report level transaction may not have been set.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function PerformUpdateSetTargetTransaction() As Long
        ' Claims an available transaction from the existing target connection and fixes it on the
        ' report for the save loop. PerformUpdateReleaseTransaction clears its in-use mark
        ' afterwards.
        Dim loTransaction As Database.Transaction = GetTargetConnection(False).GetAvailableTransactionAndSetInUse
        Me.TargetReport.SetTransaction(loTransaction)
        Me.TargetReport.FixedTransaction = True
        Return (1)
    End Function

    Protected Overridable Function PerformUpdateReleaseTransaction() As Long
        If Not Me.TargetReport.Transaction Is Nothing Then
            Me.TargetReport.Transaction.InUse = False
        End If
    End Function

    ''' <summary>
    ''' Saves pending target changes in batches and drops processed rows. With UpdateBlockSize 100,
    ''' a modified run at source row 101 saves, then moves source rows 1 to 100 into the delete
    ''' buffer, resets the update status and sets that cursor back to 1.
    ''' </summary>
    Private Sub PerformUpdate(ByRef lb_modified As Boolean, ByRef ll_sourceRow As Integer, ByRef ll_targetRow As Integer, ab_finished As Boolean, ab_forceSave As Boolean)
        If lb_modified AndAlso (ll_targetRow > Me.UpdateBlockSize Or ll_sourceRow > Me.UpdateBlockSize Or ab_finished Or ab_forceSave) Then
            OnSourceRetrieved("Saving...")
            Dim li_start As Integer = 1 ' Need to start
            Dim lb_completedUpdate As Boolean
            Dim lb_completedDeletedBuffer As Boolean

            'Take a lock on a transaction
            PerformUpdateSetTargetTransaction()

            ' Loops until one save attempt is settled: a successful save commits and a failed save
            ' rolls back. A stop request leaves without saving but marks the call as finished, so
            ' both reports are reset below.
            While Not lb_completedUpdate
                Try
                    If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                        ab_finished = True
                        Exit While
                    End If
                    'always attempt to save the changes
                    If SaveTargetChanges(False) < 1 Then
                        'if changes fails for some reason, rollback the changes 
                        RollbackTargetChanges()
                    Else
                        'if the save was successful commit the changes
                        CommitTargetChanges()
                    End If

                    ' The update status is reset whether the save committed or rolled back, and
                    ' lb_modified is cleared for the caller.
                    lb_completedUpdate = True
                    io_targetReport.ResetUpdateStatus()
                    lb_modified = False
                Catch ex As DbErrorException
                    ' Database errors are turned into an error object first. On SQL code -308 the
                    ' save is treated as done and the pending changes are dropped.
                    Dim lo_error As ErrorHandler.ErrorObject = UI.ErrorHandler.ExceptionManager.ProcessException(ex)
                    Select Case ex.SqlDbCode
                        Case -308
                            lb_completedUpdate = True
                            io_targetReport.ResetUpdateStatus()
                            lb_modified = False
                            OnError(lo_error)
                        Case Else
                            ' Other database errors attach the failing row's values, read from the
                            ' buffer named in the exception, as comma-separated "col= 'value'"
                            ' pairs with the leading separator cut off. The loop then retries the
                            ' save.
                            Dim ls_columnDetail As String = ""
                            For Each aoDictItem As KeyValuePair(Of String, BaseDataWindowChild) In TargetReport.GetControlObjects(ControlType.Column)
                                ls_columnDetail &= ", " & aoDictItem.Key & "= '" & TargetReport.GetItem(ex.RowNumber, aoDictItem.Key, ex.Buffer) & "'"
                            Next
                            ls_columnDetail = ls_columnDetail.Substring(2)

                            lo_error.ExceptionDetails.Add("Data Values", ls_columnDetail)
                            OnError(lo_error)

                            ' When the failing row is in the delete buffer, that row and every one
                            ' before it are moved back to the front of the primary buffer as
                            ' unmodified, so the retry drops those deletes. The target cursor
                            ' advances by the same count to stay on its row.
                            If ex.Buffer = Sybase.DataWindow.DataBuffer.Delete Then

                                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("About to move rows and set rows status on delete buffer", LOG_SECTION_VERBOSE)
                                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("There are " & io_targetReport.DeletedCount & " rows in the delete buffer", LOG_SECTION_VERBOSE)
                                io_targetReport.RowsMove(1, ex.RowNumber, DataBuffer.Delete, io_targetReport, 1, DataBuffer.Primary)
                                For li_loop As Integer = 1 To ex.RowNumber
                                    io_targetReport.SetRowStatus(li_loop, DataBuffer.Primary, RowStatus.NotModified)
                                    ll_targetRow = ll_targetRow + 1
                                Next
                                Dim x As Integer = ex.RowNumber
                            Else
                                ' For a failing primary-buffer row, the rows from li_start up to
                                ' the failing row are marked unmodified so the retry continues
                                ' after it. li_start remembers where the next failure's range
                                ' begins.
                                For li_loop As Integer = li_start To ex.RowNumber
                                    io_targetReport.SetRowStatus(li_loop, DataBuffer.Primary, RowStatus.NotModified)
                                Next
                                li_start = ex.RowNumber + 1
                                ' On the first primary-buffer failure in a call, the remaining
                                ' delete-buffer rows are also moved back to the front as
                                ' unmodified, which cancels those deletes. The target cursor
                                ' shifts by the same count.
                                If lb_completedDeletedBuffer = False Then
                                    If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("About to move rows and set rows status on delete buffer", LOG_SECTION_VERBOSE)
                                    If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("There are " & io_targetReport.DeletedCount & " rows in the delete buffer", LOG_SECTION_VERBOSE)
                                    Dim li_deletedCount As Integer = io_targetReport.DeletedCount
                                    If li_deletedCount > 0 Then


                                        io_targetReport.RowsMove(1, li_deletedCount, DataBuffer.Delete, io_targetReport, 1, DataBuffer.Primary)
                                        For li_loop As Integer = 1 To li_deletedCount
                                            io_targetReport.SetRowStatus(li_loop, DataBuffer.Primary, RowStatus.NotModified)
                                            ll_targetRow += 1
                                        Next

                                        lb_completedDeletedBuffer = True
                                    End If

                                End If

                            End If
                    End Select
                Catch ex As Exception
                    ' Any other exception rolls back, drops the pending changes and ends the save
                    ' loop.
                    OnError(ex)
                    RollbackTargetChanges()
                    lb_completedUpdate = True
                    io_targetReport.ResetUpdateStatus()
                    lb_modified = False
                End Try
            End While
            PerformUpdateReleaseTransaction()
        End If

        ' ab_finished empties both reports. RunImport passes it only on its last save, and a stop
        ' request sets it inside this call.
        If ab_finished Then
            io_sourceReport.Reset()
            io_targetReport.Reset()
        Else
            ' Otherwise, once a cursor passes the threshold, the rows before each cursor are moved
            ' into that report's delete buffer with the update status reset. Only unprocessed rows
            ' stay in the primary buffer, and both cursors start again at 1.
            If ll_sourceRow > Me.UpdateBlockSize Or ll_targetRow > Me.UpdateBlockSize Then
                ' Move the processed rows to the delete buffer
                If ll_sourceRow > 1 Then
                    io_sourceReport.RowsMove(1, ll_sourceRow - 1, DataBuffer.Primary, io_sourceReport, 1, DataBuffer.Delete)
                    io_sourceReport.ResetUpdateStatus()
                    ll_sourceRow = 1
                End If
                If ll_targetRow > 1 Then
                    io_targetReport.RowsMove(1, ll_targetRow - 1, DataBuffer.Primary, io_targetReport, 1, DataBuffer.Delete)
                    io_targetReport.ResetUpdateStatus()
                    ll_targetRow = 1
                End If
            End If
        End If
    End Sub
#End Region

#Region "OneToMany"

    ''' <summary>
    ''' Merge variant in which one source row can match many target rows. On equal keys only the
    ''' target cursor advances, so the same source row is compared with each following target row.
    ''' It tests the ImportProperties flags directly instead of CanInsertRow, CanUpdateRow and
    ''' CanDeleteRow, so catalogue priority checks do not apply.
    ''' </summary>
    Public Overridable Function RunImport_OneToMany() As Long
        Dim ll_sourceRow As Long = 1
        Dim ll_targetRow As Long = 1
        Dim lb_modified As Boolean
        Dim lo_cancelEvent As New System.ComponentModel.CancelEventArgs()
        Dim li_loadedSourceChunk As Integer = 0
        Dim li_loadedTargetChunk As Integer = 0

        OnStatusChanged(New StatusChangedEventArgs("Preparing Import..."))

        If PreImportValidation() < 1 Then
            ' May have already occured
            ' We need to fire an OnError.. The ONERROR should be traceable
            ' back to the main output even though it's executed using a thread
            OnStatusChanged(New StatusChangedEventArgs("Failed Pre Import Validation."))
        End If
        OnImportStarting(lo_cancelEvent)
        If lo_cancelEvent.Cancel Then
            ' possibly return further information here.
            Return -1
        End If

        ii_errors = 0
        ii_deletes = 0
        ii_inserts = 0
        ii_updates = 0
        ii_processed = 0

        If LoadData() < 0 Then
            Me.OnImportFinished()
            Return (-102)
        End If

        ' Releases the source transaction's lock once the data is loaded, before the merge starts
        ' writing to the target.
        If SourceReport.Transaction IsNot Nothing AndAlso SourceReport.Transaction.IsConnected Then
            SourceReport.Transaction.ReleaseLock()
        End If
        OnStatusChanged(New StatusChangedEventArgs("Preparing Import..."))

        '-----------------------------------------------------------------
        ' Determine which columns in the source datawindow exists in the
        ' target datawindow and save those column names to a list
        '-----------------------------------------------------------------
        GetImportColumns()

        '-----------------------------------------------------------------
        ' If we come here it means that we have at least one target report
        ' to update
        '-----------------------------------------------------------------
        Try
            OnStatusChanged(New StatusChangedEventArgs("Performing Import, Please wait..."))

            Do While ((ll_sourceRow <= Me.SourceReport.RowCount) Or (ll_targetRow <= Me.TargetReport.RowCount) Or (Me.ii_targetChunks > li_loadedTargetChunk) Or (Me.ii_sourceChunks > li_loadedSourceChunk))

                ii_processed += 1


                If ii_sourceChunks > 0 Then
                    OnSourceRetrieved("Block " & li_loadedSourceChunk & " of " & ii_sourceChunks & ": " & (SourceReport.RowCount - ll_sourceRow))
                Else
                    OnSourceRetrieved(SourceReport.RowCount - ll_sourceRow)
                End If

                If ii_targetChunks > 0 Then
                    OnTargetRetrieved("Block " & li_loadedTargetChunk & " of " & ii_targetChunks & ": " & (TargetReport.RowCount - ll_targetRow))
                Else
                    OnTargetRetrieved(TargetReport.RowCount - ll_targetRow)
                End If

                If io_sourceReport.RowCount < ll_sourceRow Then
                    'Need to load in the next block?

                    If li_loadedSourceChunk < ii_sourceChunks Then
                        li_loadedSourceChunk = li_loadedSourceChunk + 1
                        If Me.SourceRetrievalMethod = RetrievalMethod.DataTableBlocks Then
                            Using loDataStoreMethd As New DataStoreDataTableService(Me.SourceReport)
                                loDataStoreMethd.RetrieveUsingBlock(GetBlockFilePath("source", li_loadedSourceChunk, ib_sourceSorted), GetTitleForFileOutput(), io_sourceBlocks(0), io_sourceBlocks(li_loadedSourceChunk))
                            End Using
                        Else
                            LoadSourceChunk(li_loadedSourceChunk, ib_sourceSorted)
                            Me.SourceReport.ResetUpdateStatus()
                        End If
                    End If
                End If
                If io_targetReport.RowCount < ll_targetRow Then
                    If li_loadedTargetChunk < ii_targetChunks Then
                        li_loadedTargetChunk = li_loadedTargetChunk + 1

                        PerformUpdate(lb_modified, ll_sourceRow, ll_targetRow, False, True)
                        If Me.TargetRetrievalMethod = RetrievalMethod.DataTableBlocks Then
                            Using loTargetDwMethod As New DataStoreDataTableService(Me.TargetReport)
                                loTargetDwMethod.RetrieveUsingBlock(GetBlockFilePath("target", li_loadedTargetChunk, ib_targetSorted), GetTitleForFileOutput(), io_targetBlocks(0), io_targetBlocks(li_loadedTargetChunk))
                            End Using
                        Else
                            LoadTargetChunk(li_loadedTargetChunk, ib_targetSorted)
                            Me.TargetReport.ResetUpdateStatus()
                        End If
                    End If
                End If

                If Not ScheduleItem Is Nothing AndAlso ScheduleItem.StopRequested Then
                    Return -1
                End If

                If ll_sourceRow <= io_sourceReport.RowCount Then
                    If ll_targetRow > io_targetReport.RowCount Then

                        ' Tests whether the Insert bit is set in the derived flags: OR-ing in a
                        ' bit that is already present leaves the value unchanged.
                        If Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Insert) Then

                            ll_targetRow = io_targetReport.InsertRow(ll_targetRow)
                            lb_modified = True
                            ii_inserts += 1

                            UpdateTargetRow(ll_sourceRow, ll_targetRow)
                            ll_targetRow += 1
                        End If
                        ll_sourceRow += 1
                    Else
                        Select Case ComparePrimaryKey(ll_sourceRow, ll_targetRow)
                            Case ImportProperties.Insert
                                ' Check to see if it's ok to insert the row
                                If Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Insert) Then
                                    ll_targetRow = io_targetReport.InsertRow(ll_targetRow)
                                    lb_modified = True
                                    ii_inserts += 1

                                    UpdateTargetRow(ll_sourceRow, ll_targetRow)
                                    ll_targetRow += 1
                                End If

                                ll_sourceRow += 1
                            Case ImportProperties.Update

                                ' The update is counted only when UpdateTargetRow reports a
                                ' change.
                                If Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Update) Then
                                    If UpdateTargetRow(ll_sourceRow, ll_targetRow) > 0 Then
                                        lb_modified = True
                                        ii_updates += 1
                                    End If
                                End If
                                ' Unlike RunImport, the source cursor stays put on a match, so
                                ' every target row sharing the source key is updated in turn until
                                ' the keys differ.
                                ll_targetRow += 1

                            Case ImportProperties.Delete

                                If Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Delete) Then
                                    ' Calls DeleteRow directly rather than DeleteTargetRow, so
                                    ' subclass overrides of DeleteTargetRow are bypassed. As in
                                    ' RunImport, the cursor then points at the next row.
                                    io_targetReport.DeleteRow(ll_targetRow)
                                    lb_modified = True
                                    ii_deletes += 1
                                Else
                                    ll_targetRow += 1
                                End If
                        End Select
                    End If
                Else
                    If Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Delete) Then
                        io_targetReport.DeleteRow(ll_targetRow)
                        lb_modified = True
                        ii_deletes += 1
                    Else
                        ll_targetRow += 1
                    End If
                End If
                PerformUpdate(lb_modified, ll_sourceRow, ll_targetRow, False, False)
            Loop

            ' The final save is forced rather than finished, so, unlike in RunImport, the reports
            ' are not reset here; CleanupImport disposes them later.
            PerformUpdate(lb_modified, ll_sourceRow, ll_targetRow, False, True)

        Catch ex As Exception
            OnError(ex)

            Me.TargetReport.ResetUpdateStatus()
        End Try
        OnSourceRowFocusChanged(New DataWindow.RowFocusChangedEventArgs(Me.SourceReport.RowCount))
        OnTargetRowFocusChanged(New DataWindow.RowFocusChangedEventArgs(Me.TargetReport.RowCount))

        OnSourceRetrieved("Finished")
        OnTargetRetrieved("Finished")
        OnStatusChanged(New StatusChangedEventArgs("Import Complete"))
        Me.OnImportFinished()
        DeleteTempChunkFiles()
    End Function
#End Region


#Region "LoadLists"

    ''' <summary>
    ''' Binds the source report to the connection's transaction, replaces its selection criteria
    ''' with the settings' where clause when there is one, retrieves, and then disconnects and
    ''' disposes the source connection. Returns the retrieved row count, or the number of blocks for
    ''' DataTableBlocks.
    ''' </summary>
    Public Overridable Function LoadSource() As Long
        OnSourceRetrieved("Loading Source...")

        io_sourceReport.SetTransaction(Me.GetSourceConnection(False).GetTransactionObject())
        io_sourceReport.FixedTransaction = True
        If Not GetImportItemSettings.GetSourceWhereClause Is Nothing Then
            ' The criteria are reset to the report's original SQL before the clause is added, so
            ' repeated loads do not stack where clauses.
            io_sourceReport.ResetOriginalSqlSelectCriteria()
            io_sourceReport.AddSelectCriteria(GetImportItemSettings.GetSourceWhereClause)
        End If

        Dim li_rows As Long
        If Me.SourceRetrievalMethod = RetrievalMethod.DataTableBlocks Then
            ' Blocks are sorted on the target's key columns and column types, so the source report
            ' must have columns with those names.
            Dim llsortsort As List(Of Database.SortSetting) = ConvertListToSortDirection(io_targetReport, io_targetPrimaryKeys)
            Using loDataStoreMethod As New DataStoreDataTableService(Me.SourceReport)
                io_sourceBlocks = loDataStoreMethod.RetrieveIntoBlocks(Me.BlockSize, GetBlockFilePath("source"), GetTitleForFileOutput(), llsortsort, GetSourceArgs())
            End Using
            ' The block list holds one more element than there are blocks.
            ii_sourceChunks = io_sourceBlocks.Count - 1
            li_rows = Me.ii_sourceChunks
        Else
            ' During this retrieve the RowRetrieved and EndRetrieve handlers spill rows into block
            ' files, so the report can be almost empty when the call returns.
            li_rows = io_sourceReport.RetrieveArgsByArray(GetSourceArgs())
        End If



        Dim lo_transaction As ConnectionManager
        lo_transaction = GetSourceConnection(False)
        If Not lo_transaction Is Nothing Then
            ' The source connection is closed as soon as the load ends. The retrieved rows or
            ' block files remain.
            lo_transaction.Disconnect()
            lo_transaction.Dispose()
            lo_transaction = Nothing
        End If

        Return li_rows
    End Function

    ''' <summary>
    ''' Same steps as LoadSource on the target side, except that it reads io_targetConnection
    ''' directly rather than through GetTargetConnection and does not set FixedTransaction.
    ''' </summary>
    Public Overridable Function LoadTarget() As Long
        OnTargetRetrieved("Loading Target...")

        io_targetReport.SetTransaction(io_targetConnection.GetTransactionObject)

        If Not GetImportItemSettings.GetTargetWhereClause Is Nothing Then
            io_targetReport.ResetOriginalSqlSelectCriteria()
            io_targetReport.AddSelectCriteria(GetImportItemSettings.GetTargetWhereClause)
        End If

        Dim li_rows As Long
        If Me.TargetRetrievalMethod = RetrievalMethod.DataTableBlocks Then
            Dim llsortsort As List(Of Database.SortSetting) = ConvertListToSortDirection(io_targetReport, io_targetPrimaryKeys)
            Using loDataStoreMethod As New DataStoreDataTableService(Me.TargetReport)
                io_targetBlocks = loDataStoreMethod.RetrieveIntoBlocks(Me.BlockSize, GetBlockFilePath("target"), GetTitleForFileOutput(), llsortsort, GetTargetArgs())
            End Using
            ii_targetChunks = io_targetBlocks.Count - 1
            li_rows = Me.ii_targetChunks
        Else
            li_rows = io_targetReport.RetrieveArgsByArray(GetTargetArgs())
        End If

        Dim lo_transaction As ConnectionManager
        lo_transaction = GetTargetConnection(False)
        If Not lo_transaction Is Nothing Then
            lo_transaction.Disconnect()
            lo_transaction.Dispose()
            lo_transaction = Nothing
        End If

        Return li_rows
    End Function

    ''' <summary>
    ''' Builds one SortSetting per key column, in key order. String columns get the Numeric sort
    ''' key, and other types keep the SortSetting default. Each key must name a DWColumn in the
    ''' given report.
    ''' </summary>
    Private Function ConvertListToSortDirection(ao_dataWindowBase As DataWindow.DataStore, ao_pks As String()) As List(Of WeldaVan.Database.SortSetting)
        Dim llSortOrder As New List(Of Database.SortSetting)
        Dim lo_sortsetting As Database.SortSetting
        For Each ls_pk As String In ao_pks
            Dim loColumn As DWColumn = ao_dataWindowBase.GetControlObject(Of DWColumn)(ls_pk)
            lo_sortsetting = New Database.SortSetting(ls_pk)
            Select Case loColumn.DataType
                Case Sybase.DataWindow.DataType.StringTypeCode
                    lo_sortsetting.SortKey = Database.SortKey.Numeric
            End Select
            llSortOrder.Add(lo_sortsetting)
        Next

        Return llSortOrder
    End Function

#End Region

#Region "ComparePrimaryKey"
    ''' <summary>
    ''' Provides a centralised mechanism for varying the way the import
    ''' compares source and target rows.  It's required because it gives a consistent method
    ''' of what to do when blocks have been loaded 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CompareMethod() As System.StringComparison
        ' ComparePrimaryKey uses this for every key column, so the order the data was sorted in
        ' must agree with it. The default compares character codes after case folding.
        Return StringComparison.OrdinalIgnoreCase
    End Function

    ''' <summary>
    ''' With multi-table updates, a column counts as a key when any update table lists its database
    ''' name among its key columns, compared case-insensitively. Otherwise the column's own Key flag
    ''' decides.
    ''' </summary>
    Private Function IsColumnInPk(ByVal column As WeldaVan.DataWindow.DWColumn) As Boolean

        If io_targetReport.Table.PerformMultiTableUpdates Then
            For Each loValue As KeyValuePair(Of String, UpdateCharacteristics) In io_targetReport.Table.MultiTableUpdateService.UpdateCharacteristics
                If loValue.Value.KeyColumns.FirstOrDefault(Function(x) LCase(x) = LCase(column.DBName)) IsNot Nothing Then
                    Return True
                End If
            Next
            Return False
        End If

        Return column.Key
    End Function

#End Region

#Region "Import Column processing"

    ''' <summary>
    ''' Builds the column lists used by UpdateTargetRow. A source column or computed field is used
    ''' only when a same-named target column exists that is not the opco field, is updateable (or
    ''' multi-table updates are on), visible and a DWColumn, is not in the exclusion list, and is
    ''' not the catalogue code column while catalogue checks are on.
    ''' </summary>
    Private Sub ConfigureImport()
        If is_updateTable = "" Then
            ' Taken from the target report only when it has not already been set.
            is_updateTable = LCase(io_targetReport.Describe("Datawindow.Table.UpdateTable"))
            If Left(is_updateTable, 4) = "dba." Then
                is_updateTable = Mid(is_updateTable, 5)
            End If
        End If

        '============================================
        'Build a list of column data type information
        '============================================
        io_columnDataTypeInfo = New Dictionary(Of String, ImportItem.ColumnInfo)
        Dim loTargetColumnDictionary As New Dictionary(Of String, WeldaVan.DataWindow.DWColumn)
        For Each aoDictItem As KeyValuePair(Of String, BaseDataWindowChild) In Me.TargetReport.GetControlObjects(ControlType.Column)
            loTargetColumnDictionary.Add(aoDictItem.Key, aoDictItem.Value)
        Next

        Me.is_importExclusionList = LCase(Me.GetImportExclusionList())
        Me.io_excludedFields = New HashSet(Of String)

        '==============================================
        'Next, iterate through the source columns, displaying a warning message
        'for any column which is not present in the destination table.
        '==============================================
        io_columnsToCopy = New List(Of KeyValuePair(Of String, DataWindow.BaseDataWindowChild))
        io_columnsToInsert = New List(Of KeyValuePair(Of String, DataWindow.BaseDataWindowChild))
        ' Computed fields in the source can feed real target columns of the same name.
        For Each aoDictItem As KeyValuePair(Of String, BaseDataWindowChild) In Me.SourceReport.GetControlObjects(ControlType.Column Or ControlType.Compute)
            If loTargetColumnDictionary.ContainsKey(aoDictItem.Key) And aoDictItem.Key <> is_opcoFieldName Then
                If ((loTargetColumnDictionary(aoDictItem.Key)).Updateable Or io_targetReport.Table.PerformMultiTableUpdates) AndAlso loTargetColumnDictionary(aoDictItem.Key).Visible AndAlso TypeOf loTargetColumnDictionary(aoDictItem.Key) Is DWColumn Then
                    'Check for any excluded fields here
                    Dim loDWColumn As DWColumn = loTargetColumnDictionary(aoDictItem.Key)
                    Dim columnName As String = LCase(loDWColumn.DBName.Replace(".", "_"))

                    ' A substring test: a column is excluded when its lower-cased database name,
                    ' with dots turned into underscores, appears anywhere in the option text. For
                    ' example "stk.desc" becomes "stk_desc", which also matches an option holding
                    ' "stk_description".
                    If InStr(is_importExclusionList, columnName) > 0 Then
                        If Not io_excludedFields.Contains(columnName) Then
                            io_excludedFields.Add(columnName)
                        End If
                    Else
                        ' While catalogue checks are on, the catalogue code column is skipped here
                        ' and is written by the stamping at the end of UpdateTargetRow instead.
                        If Not Me.PerformCataloguePriorityChecks OrElse aoDictItem.Key.ToLower <> Me.GetCatalogueCodeColumnName.ToLower Then
                            io_columnsToInsert.Add(aoDictItem)
                            ' Key columns go only into the insert list, so they are filled for new
                            ' rows but left alone on matched rows.
                            If Not IsColumnInPk(loDWColumn) Then
                                io_columnsToCopy.Add(aoDictItem)
                            End If
                            ' The type information comes from the target column, so values are
                            ' shaped to fit the target.
                            io_columnDataTypeInfo.Add(aoDictItem.Key, New ImportItem.ColumnInfo(Me.TargetReport, aoDictItem.Key))
                        End If
                    End If
                End If
            End If
        Next

        ' All excluded fields are reported together in one message.
        If io_excludedFields.Count > 0 Then
            Dim lsMessage As String = "The following fields have been excluded: "
            For Each aoExclude As String In io_excludedFields
                lsMessage += vbNewLine & "- " & aoExclude
            Next
            OnMessage(lsMessage)
        End If
    End Sub

    ''' <summary>
    ''' Values are read as trimmed strings. Overriding these methods changes what UpdateTargetRow
    ''' compares and writes.
    ''' </summary>
    Protected Overridable Function GetSourceColumnValue(ByVal ai_sourceRow As Integer, ByVal as_column As String) As String
        Return Trim(io_sourceReport.GetItem(ai_sourceRow, as_column))
    End Function

    Protected Overridable Function GetTargetColumnValue(ByVal ai_targetRow As Integer, ByVal as_column As String) As String
        Return Trim(io_targetReport.GetItem(ai_targetRow, as_column))
    End Function

    ''' <summary>
    ''' When FoxPro dates are enabled, a date equal to this value, or any text that is not a date,
    ''' counts as empty.
    ''' </summary>
    Private Shared FOXPRO_NULLDATE As Date = CType("1899-12-30", Date)
    Private Function IsFoxProValueNull(ByVal as_value As String) As Boolean
        If Not IsDate(as_value) OrElse CType(as_value, Date) = FOXPRO_NULLDATE Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies source values into one target row and returns 1 if anything changed, 0 otherwise. New
    ''' rows use the insert list, keys included; existing rows use the copy list without keys. Each
    ''' value is shaped by the target column's type, compared as text with the current target value
    ''' and written only when the two differ; the catalogue code and opco columns are stamped
    ''' afterwards.
    ''' </summary>
    Protected Overridable Function UpdateTargetRow(ByVal ai_sourceRow As Integer, ByVal ai_targetRow As Integer) As Long
        Dim lb_modified As Boolean = False
        Dim lb_setNull As Boolean = False
        Dim ls_sourceColumn As String
        Dim ls_targetColumn As String
        Dim ls_newValue As String
        Dim ls_fieldValue As String
        Dim loColumnInfo As ImportItem.ColumnInfo

        If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Updating the row data, source=" & ai_sourceRow & ", target=" & ai_targetRow)

        Dim llColumnList As List(Of KeyValuePair(Of String, WeldaVan.DataWindow.BaseDataWindowChild))
        ' The row status decides the list, so rows from InsertRow get their keys filled while
        ' loaded or retrieved rows keep theirs.
        Select Case Me.TargetReport.GetRowStatus(ai_targetRow, DataBuffer.Primary)
            Case RowStatus.New, RowStatus.NewModified
                llColumnList = io_columnsToInsert
                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Column list = 'INSERT'")
            Case Else
                llColumnList = io_columnsToCopy
                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Column list = 'UPDATE'")
        End Select

        For Each aoKeyValuePair As KeyValuePair(Of String, BaseDataWindowChild) In llColumnList
            ls_sourceColumn = aoKeyValuePair.Key
            Try
                ls_fieldValue = GetSourceColumnValue(ai_sourceRow, ls_sourceColumn)
                ls_newValue = GetTargetColumnValue(ai_targetRow, ls_sourceColumn)
            Catch ex As Exception When LOGGING_VERBOSE
                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Failed to get the row data, column=" & ls_sourceColumn)
                Throw
            End Try

            Try
                lb_setNull = False
                ' The value written is ls_targetColumn, the trimmed source text as read. The
                ' shaping below changes only ls_fieldValue, the value compared, except where a
                ' null write is chosen.
                ls_targetColumn = ls_fieldValue

                loColumnInfo = io_columnDataTypeInfo(ls_sourceColumn)
                Select Case loColumnInfo.DataType
                    Case Sybase.DataWindow.DataType.StringTypeCode
                        ' With Precision 5, for example, "ABCDEFG" is compared as "ABCDE".
                        ls_fieldValue = Left(ls_fieldValue, loColumnInfo.Precision)

                    Case Sybase.DataWindow.DataType.DateTimeTypeCode, Sybase.DataWindow.DataType.DateTypeCode, Sybase.DataWindow.DataType.TimeTypeCode
                        ' AndAlso binds tighter than OrElse, so "00:00:00" is treated as empty
                        ' whether or not FoxPro dates are on.
                        If ib_useFoxProDates AndAlso Me.IsFoxProValueNull(ls_fieldValue) OrElse ls_fieldValue = "00:00:00" Then
                            'Use a unique guid to update the source field
                            Dim lu_guid As System.Guid = System.Guid.NewGuid
                            ' The empty value becomes a fresh GUID string that cannot match any
                            ' date text. If the target is already null, the compare value is set
                            ' to the same GUID so nothing is written; otherwise the target is set
                            ' to null.
                            ls_fieldValue = lu_guid.ToString
                            If Me.TargetReport.IsItemNull(ai_targetRow, ls_sourceColumn) Then
                                ls_newValue = ls_fieldValue
                            Else
                                lb_setNull = True
                                ls_targetColumn = ""
                            End If
                        Else
                            ' Date-only columns are compared on the yyyy-MM-dd form of both sides,
                            ' so a time part on either side does not count as a change.
                            If loColumnInfo.DataType = Sybase.DataWindow.DataType.DateTypeCode Then
                                If ls_fieldValue IsNot Nothing AndAlso IsDate(ls_fieldValue) Then
                                    Dim ldt As Date = ls_fieldValue
                                    ls_fieldValue = ldt.ToString("yyyy-MM-dd")
                                End If
                                If ls_newValue IsNot Nothing AndAlso IsDate(ls_newValue) Then
                                    Dim ldt As Date = ls_newValue
                                    ls_newValue = ldt.ToString("yyyy-MM-dd")
                                End If
                            End If
                        End If

                    Case Sybase.DataWindow.DataType.LongTypeCode, Sybase.DataWindow.DataType.DecimalTypeCode
                        ' Nothing becomes a null write and non-numeric text is compared as 0.
                        ' Numeric text is rounded to Precision decimals, so "3.14159" with
                        ' Precision 2 is compared as 3.14.
                        If ls_fieldValue Is Nothing Then
                            lb_setNull = True
                            ls_targetColumn = ""
                        ElseIf Not IsNumeric(ls_fieldValue) Then
                            ls_fieldValue = 0
                        Else
                            ls_fieldValue = Math.Round(CDec(ls_fieldValue), loColumnInfo.Precision)
                        End If
                End Select

                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Source column=" & ls_sourceColumn & ", value=" & ls_fieldValue)
                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Target column=" & ls_sourceColumn & ", value=" & ls_newValue)
                If LOGGING_VERBOSE AndAlso ls_fieldValue <> ls_newValue Then
                    AppObject.GetLogger.WriteLine("Field to update on row " & ai_sourceRow & ", column=" & ls_sourceColumn & ", Source Value='" & ls_fieldValue & "', Target Value='" & ls_newValue & "'")
                End If

                ' performing the update
                If ls_newValue <> ls_fieldValue Then
                    If lb_setNull Then
                        ' An item that is already null is not counted as a change.
                        If Not io_targetReport.IsItemNull(ai_targetRow, ls_sourceColumn) Then
                            io_targetReport.SetItemNull(ai_targetRow, ls_sourceColumn)
                            lb_modified = True
                        End If
                    Else
                        ' Empty text is written as null when the column's edit style has NilIsNull
                        ' set to "yes", and Continue For then skips the normal SetItem.
                        If ls_targetColumn = "" AndAlso io_targetReport.Describe(ls_sourceColumn & ".Edit.NilIsNull") = "yes" Then
                            io_targetReport.SetItemNull(ai_targetRow, ls_sourceColumn)
                            lb_modified = True
                            Continue For
                        End If

                        If LOGGING_VERBOSE AndAlso ls_fieldValue <> ls_newValue Then
                            AppObject.GetLogger.WriteLine("About to update " & ai_sourceRow & ", column=" & ls_sourceColumn & ", Source Value='" & ls_fieldValue & "', Target Value='" & ls_newValue & "'")
                        End If
                        io_targetReport.SetItem(ai_targetRow, ls_sourceColumn, ls_targetColumn)
                        lb_modified = True
                    End If
                End If
            Catch ex As Exception When LOGGING_VERBOSE
                If LOGGING_VERBOSE Then AppObject.GetLogger.WriteLine("Failed to set the row data, column=" & ls_sourceColumn & ", sourcevalue=" & ls_fieldValue & ", targetvalue=" & ls_newValue)
                Throw
            End Try
        Next

        ' With catalogue checks on, every row written through here is stamped with this item's
        ' catalogue code, which CanUpdateRow and CanDeleteRow test on later runs.
        If PerformCataloguePriorityChecks Then
            ' Update the catalogue code fields
            ls_fieldValue = Me.TargetReport.GetItem(ai_targetRow, Me.GetCatalogueCodeColumnName)
            If ls_fieldValue <> Me.GetCatalogueCode Then
                Me.TargetReport.SetItem(ai_targetRow, Me.GetCatalogueCodeColumnName, Me.GetCatalogueCode)
                lb_modified = True
            End If
        End If

        If ib_hasOpco Then
            ' The opco column is set to the upper-cased operating company when it is null or
            ' differs from it ignoring case.
            If io_targetReport.IsItemNull(ai_targetRow, is_opcoFieldName) OrElse UCase(io_targetReport.GetItemString(ai_targetRow, is_opcoFieldName)) <> UCase(Me.OperatingCompany) Then
                io_targetReport.SetItemString(ai_targetRow, is_opcoFieldName, UCase(Me.OperatingCompany))
                lb_modified = True
            End If
        End If

        If lb_modified Then
            Return (1)
        Else
            Return (0)
        End If
    End Function

    ''' <summary>
    ''' Moves the row to the delete buffer and returns 1. The ByRef row number is left unchanged, so
    ''' the merge cursor then points at the row that followed.
    ''' </summary>
    Protected Overridable Function DeleteTargetRow(ByRef al_targetRow As Long) As Long
        io_targetReport.DeleteRow(al_targetRow)
        Return (1)
    End Function

#End Region

#Region "End Import"

    ''' <summary>
    ''' Releases what Start created: the reports, the per-side applications, the datastore
    ''' factories, the connections and the catalogue report. It then raises CleanupStarting and
    ''' clears the error list. Reports, applications, factories and the catalogue report have their
    ''' fields set to Nothing, so a later call skips them.
    ''' </summary>
    Public Overridable Sub CleanupImport()
        If Not io_sourceReport Is Nothing Then
            ' ShareDataOff runs before disposal so the report no longer shares its data with any
            ' other DataWindow.
            io_sourceReport.ShareDataOff()
            io_sourceReport.Dispose()
            io_sourceReport = Nothing
        End If
        If Not io_targetReport Is Nothing Then
            io_targetReport.ShareDataOff()
            io_targetReport.Dispose()
            io_targetReport = Nothing
        End If
        If Not io_sourceApp Is Nothing Then
            io_sourceApp.Dispose()
            io_sourceApp = Nothing
        End If
        If Not io_targetApp Is Nothing Then
            io_targetApp.Dispose()
            io_targetApp = Nothing
        End If

        If Not io_dataStoreFactory Is Nothing Then
            io_dataStoreFactory.Dispose()
            io_dataStoreFactory = Nothing
        End If
        If Not io_sourceDataStoreFactory Is Nothing Then
            io_sourceDataStoreFactory.Dispose()
            io_sourceDataStoreFactory = Nothing
        End If
        If Not io_targetDataStoreFactory Is Nothing Then
            io_targetDataStoreFactory.Dispose()
            io_targetDataStoreFactory = Nothing
        End If

        Dim lo_transaction As ConnectionManager
        lo_transaction = GetSourceConnection(False)
        If Not lo_transaction Is Nothing Then
            lo_transaction.Disconnect()
            lo_transaction.Dispose()
            lo_transaction = Nothing
        End If
        lo_transaction = GetTargetConnection(False)
        If Not lo_transaction Is Nothing Then
            lo_transaction.Disconnect()
            lo_transaction.Dispose()
            lo_transaction = Nothing
        End If

        If Not io_catalogueCodeReport Is Nothing Then
            io_catalogueCodeReport.Dispose()
            io_catalogueCodeReport = Nothing
        End If

        ' Raise event for cleanup.
        OnCleanupStarting()

        ' Listeners of CleanupStarting run after the reports and connections are released but
        ' before the error list is emptied.
        If Not io_errors Is Nothing Then
            io_errors.Clear()
        End If

        GC.Collect()
    End Sub

    Public ReadOnly Property ErrorLoading() As Boolean
        Get
            Return ib_errorLoading
        End Get
    End Property


#End Region

#Region "Work Checks"

    ''' <summary>
    ''' Compares the key values of one source row and one target row column by column and stops at
    ''' the first difference. Source lower means Insert, equal means Update and higher means Delete.
    ''' The target key list must be at least as long as the source list, because it is indexed by
    ''' the source position.
    ''' </summary>
    Protected Overridable Function ComparePrimaryKey(ByVal ai_sourceRow As Integer, ByVal ai_targetRow As Integer) As ImportProperties
        Dim li_stringDifference As Long = 0

        Dim lsa_sourcePrimaryKeyValues As List(Of String)
        Dim lsa_targetPrimaryKeyValues As List(Of String)
        Dim li_count As Integer = 0

        'Here the target key is lesser than the source key.
        ' This means that the next comparison should be that the source key is lessthan equal to or greather than
        ' the target key

        lsa_sourcePrimaryKeyValues = GetPrimaryKeyValues(io_sourceReport, io_sourcePrimaryKeys, ai_sourceRow)
        lsa_targetPrimaryKeyValues = GetPrimaryKeyValues(io_targetReport, io_targetPrimaryKeys, ai_targetRow)

        ' For example, keys ("A","10") against ("A","9") are equal on the first column, and on the
        ' second "10" is lower, so the result is Insert.
        Do

            ' With the default ordinal comparison, digits compare as characters: "10" sorts before
            ' "9" because '1' is lower than '9'.
            li_stringDifference = String.Compare(lsa_sourcePrimaryKeyValues(li_count), lsa_targetPrimaryKeyValues(li_count), CompareMethod())

            li_count = li_count + 1
        Loop Until li_count > lsa_sourcePrimaryKeyValues.Count - 1 Or li_stringDifference <> 0


        If LOGGING_VERBOSE Then
            Dim ls_result As String
            If li_stringDifference < 0 Then
                ls_result = "COMPARE: " & FormatArrayValues(lsa_sourcePrimaryKeyValues) & " < " & FormatArrayValues(lsa_targetPrimaryKeyValues)
                AppObject.GetLogger.WriteLine(ls_result)

            ElseIf li_stringDifference = 0 Then
                ls_result = "COMPARE: " & FormatArrayValues(lsa_sourcePrimaryKeyValues) & " = " & FormatArrayValues(lsa_targetPrimaryKeyValues)
                AppObject.GetLogger.WriteLine(ls_result)
            Else
                ls_result = "COMPARE: " & FormatArrayValues(lsa_sourcePrimaryKeyValues) & " > " & FormatArrayValues(lsa_targetPrimaryKeyValues)
                AppObject.GetLogger.WriteLine(ls_result)
            End If
        End If


        ' The sign of the last comparison alone decides the result, and only the first differing
        ' column can make it non-zero.
        If li_stringDifference < 0 Then
            Return (ImportProperties.Insert)
        ElseIf li_stringDifference = 0 Then
            Return (ImportProperties.Update)
        Else
            Return (ImportProperties.Delete)
        End If
    End Function

    ''' <summary>
    ''' For example, the values "A" and "1" give "|A|1|".
    ''' </summary>
    Private Function FormatArrayValues(ByVal ao_values As List(Of String)) As String
        Dim ls_output As String = "|"
        For Each ls_value As String In ao_values
            ls_output = ls_output & ls_value & "|"
        Next

        Return ls_output
    End Function

    ''' <summary>
    ''' Returns the trimmed text of each key column in key order, so trailing spaces do not create a
    ''' difference.
    ''' </summary>
    Protected Overridable Function GetPrimaryKeyValues(ByVal ao_report As DataWindow.DataStore, ByVal ao_primaryKey As String(), ByVal ai_row As Integer) As List(Of String)
        Dim loValues As New List(Of String)
        For li_level As Integer = 0 To ao_primaryKey.Count - 1
            loValues.Add(Trim(ao_report.GetItem(ai_row, ao_primaryKey(li_level))))
        Next
        Return loValues
    End Function

#End Region

#Region "Import Exclusions"

    ''' <summary>
    ''' Returns the names of source columns and computed fields that also exist as target columns.
    ''' RunImport_OneToMany calls it but does not use the result.
    ''' </summary>
    Protected Overridable Function GetImportColumns() As List(Of String)
        Dim asColumns As New List(Of String)

        For Each aoDictItem As KeyValuePair(Of String, BaseDataWindowChild) In io_sourceReport.GetControlObjects(ControlType.Column Or ControlType.Compute)
            If io_targetReport.GetControlObjects(ControlType.Column).ContainsKey(aoDictItem.Key) Then
                asColumns.Add(aoDictItem.Key)
            End If
        Next

        Return asColumns
    End Function

    ''' <summary>
    ''' Exclusion text comes from a system option for the operating company, and ConfigureImport
    ''' lower-cases it before searching.
    ''' </summary>
    Protected Overridable Function GetImportExclusionList() As String
        Using loSystem As New PsSystem
            Return loSystem.GetSystemOption("accounts import exclusions", OperatingCompany)
        End Using
    End Function

#End Region

#Region "Misc methods"

    ''' <summary>
    ''' Returns the base class settings typed as ImportItemSettings. GetNewIntegrationItemSettings
    ''' above creates that type.
    ''' </summary>
    Public Overridable Function GetImportItemSettings() As ImportItemSettings
        Return GetIntegrationItemSettings()
    End Function

#End Region

#Region "Visual Components"

    ''' <summary>
    ''' The ImportItem shows data 
    ''' </summary>
    ''' <returns>Import Item Control instance.</returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetNewVisualComponent() As IntegrationItemControl
        Return New ImportItemControl
    End Function


#End Region

#Region "Import Types - Updates"

    ''' <summary>
    ''' Has the user set the insert bit in import flags
    ''' </summary>
    ''' <param name="ai_sourceRow">
    ''' In case we need to make the imports more selective based on source row
    ''' i.e., country of origin, date of birth etc.
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function CanInsertRow(ai_sourceRow As Integer) As Boolean
        ' True when the Insert bit is in the derived flags, which INSERT_ONLY keeps. The source
        ' row parameter lets subclasses filter individual rows.
        Return Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Insert)
    End Function

    ''' <summary>
    ''' IsImportPropertySet determines whether or not a particular component of
    ''' the ImportProperties is set.
    ''' </summary>
    ''' <param name="ao_importProperty">Import property to check against</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsImportPropertySet(ByVal ao_importProperty As ImportProperties) As Boolean
        ' True only when every bit of the argument is set in the derived flags, because only then
        ' does OR-ing it in leave the value unchanged.
        Return Me.ImportProperties = (Me.ImportProperties Or ao_importProperty)
    End Function

    ''' <summary>
    ''' Determines whether or not to apply an update across to an existing row.
    ''' </summary>
    ''' <param name="ai_sourceRow"></param>
    ''' <param name="ai_targetRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function CanUpdateRow(ai_sourceRow As Integer, ai_targetRow As Integer) As Boolean
        ' A blank target code counts as "system". The row can be updated only when its code is in
        ' the list running from this item's catalogue code onward; for example, with item code
        ' SYSTEM at sequence 2, a row coded with a sequence 1 code is refused.
        If Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Update) Then
            If Not Me.PerformCataloguePriorityChecks Then
                ' If no catalogue priority checks are to be performed then the update is applied
                Return True
            Else
                ' If we are performing catalogue priority checks, then check the catalogue
                ' code of the target row
                Dim ls_catalogCode As String = Me.TargetReport.GetItem(ai_targetRow, Me.GetCatalogueCodeColumnName).ToLower
                ' if the catalogue code is blank then set it to system
                If ls_catalogCode = "" Then
                    ' Only CanUpdateRow maps a blank code to "system"; CanDeleteRow compares the
                    ' raw code.
                    ls_catalogCode = "system"
                End If

                'Determine if the catalogue appears in the hash table
                If Me.io_listOfUpdateableCatalogueCodes.ContainsKey(ls_catalogCode) Then
                    Return True
                Else
                    Return False
                End If
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' With catalogue checks on, only rows whose code equals this item's code, ignoring case, may
    ''' be deleted. Rows stamped by items with other codes are skipped by the merge.
    ''' </summary>
    Protected Overridable Function CanDeleteRow(ai_targetRow As Integer) As Boolean
        Dim lb_response As Boolean = Me.ImportProperties = (Me.ImportProperties Or ImportProperties.Delete)
        If lb_response AndAlso Me.PerformCataloguePriorityChecks Then
            If Me.TargetReport.GetItem(ai_targetRow, Me.GetCatalogueCodeColumnName).ToLower = Me.GetCatalogueCode.ToLower Then
                Return True
            Else
                Return False
            End If
        Else
            Return lb_response
        End If
    End Function

    ''' <summary>
    ''' Returning true skips both the block sort and the in-memory sort for that side, so the data
    ''' must already arrive in key order for the merge.
    ''' </summary>
    Protected Overridable ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overridable ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Integration Events"

    Protected Sub OnCleanupStarting()
        ' Skipped once the instance is disposed. Dispose calls CleanupImport before setting
        ' disposedValue, so the event still fires during disposal.
        If Not disposedValue Then
            RaiseEvent CleanupStarting(Me, New EventArgs())
        End If
    End Sub

    Protected Sub OnSourceReportInitialised()
        RaiseEvent SourceReportInitialised(Me, New EventArgs())
    End Sub

    Protected Sub OnTargetReportInitialised()
        RaiseEvent TargetReportInitialised(Me, New EventArgs())
    End Sub

    Protected Sub OnStatusChanged(ByVal e As StatusChangedEventArgs)
        RaiseEvent StatusUpdate(Me, e)
    End Sub

    Protected Sub OnSourceRowFocusChanged(ByVal e As DataWindow.RowFocusChangedEventArgs)
        RaiseEvent SourceRowFocusChanged(Me, e)
    End Sub

    Protected Sub OnTargetRowFocusChanged(ByVal e As DataWindow.RowFocusChangedEventArgs)
        RaiseEvent TargetRowFocusChanged(Me, e)
    End Sub

    Protected Sub OnSourceRetrieved(as_message As String)
        OnSourceRetrieved(New StatusChangedEventArgs(as_message))
    End Sub

    Protected Sub OnSourceRetrieved(e As StatusChangedEventArgs)
        ' Only the source status goes to the verbose log; target status is raised without logging.
        AppObject.GetLogger.WriteLine("OnSourceRetrieved: " & e.StatusText, LOG_SECTION_VERBOSE)
        RaiseEvent SourceRetrieved(Me, e)
    End Sub

    Protected Sub OnTargetRetrieved(as_message As String)
        OnTargetRetrieved(New StatusChangedEventArgs(as_message))
    End Sub

    Protected Sub OnTargetRetrieved(e As StatusChangedEventArgs)
        RaiseEvent TargetRetrieved(Me, e)
    End Sub

    Protected Sub OnLoaded()
        RaiseEvent Loaded(Me, New EventArgs())
    End Sub

    Protected Sub OnSourceRowRetrieved(ai_row As Integer)
        OnSourceRowRetrieved(New RowRetrievedEventArgs(ai_row))
    End Sub

    Protected Sub OnSourceRowRetrieved(e As RowRetrievedEventArgs)
        OnSourceRowRetrieved(Me, e)
    End Sub

    ''' <summary>
    ''' Runs for each retrieved source row, so blocks are spilled inside the retrieve. An exception
    ''' is reported and flags the load as failed, and the handler does not rethrow it.
    ''' </summary>
    Protected Sub OnSourceRowRetrieved(sender As Object, e As RowRetrievedEventArgs)
        Try
            ProcessSourceReportIntoBatches(False, False)
            RaiseEvent SourceRowRetrieved(sender, e)
        Catch ex As Exception
            OnError(ex)
            Me.SetErrorLoading()
        End Try
    End Sub

    Protected Sub OnSourceEndRetrieved(ai_rowCount As Integer)
        OnSourceEndRetrieved(New EndRetrieveEventArgs(ai_rowCount))
    End Sub
    Protected Sub OnSourceEndRetrieved(e As EndRetrieveEventArgs)
        OnSourceEndRetrieved(Me, e)
    End Sub
    ''' <summary>
    ''' The end-retrieve call writes the final partial block for the source.
    ''' </summary>
    Protected Sub OnSourceEndRetrieved(sender As Object, e As EndRetrieveEventArgs)
        Try
            ProcessSourceReportIntoBatches(True, False)
        Catch ex As Exception
            OnError(ex)
            Me.SetErrorLoading()
        End Try
    End Sub

    Protected Sub OnTargetEndRetrieved(sender As Object, e As EndRetrieveEventArgs)
        Try
            ProcessTargetReportIntoBatches(True, False)
        Catch ex As Exception
            OnError(ex)
            Me.SetErrorLoading()
        End Try
    End Sub

    Protected Sub OnTargetRowRetrieved(e As RowRetrievedEventArgs)
        OnTargetRowRetrieved(Me, e)
    End Sub

    Protected Sub OnTargetRowRetrieved(sender As Object, e As RowRetrievedEventArgs)
        Try
            ProcessTargetReportIntoBatches(False, False)
            RaiseEvent TargetRowRetrieved(sender, e)
        Catch ex As Exception
            OnError(ex)
            Me.SetErrorLoading()
        End Try
    End Sub

    ''' <summary>
    ''' Commits on the report's transaction, which PerformUpdateSetTargetTransaction fixed on it
    ''' before the save loop.
    ''' </summary>
    Protected Overridable Function CommitTargetChanges() As Long
        io_targetReport.Transaction.Commit()
        Return 1
    End Function

    Protected Sub OnImportStarting(ByVal e As CancelEventArgs)
        RaiseEvent ImportStarting(Me, e)
    End Sub

    Protected Sub OnImportFinished()
        RaiseEvent ImportFinished(Me, New EventArgs)
    End Sub


#End Region

#Region "Destructors"

    Protected Overrides Sub OnFinished(ByVal e As EventArgs)
        ' Reports the run's counters as one message before the base class finishes.
        OnMessage("The following updates were made to " & Me.GetTitle() & ":" & Chr(13) & Chr(10) & "Processed : " & ii_processed & Chr(13) & Chr(10) & "Inserts: " & ii_inserts & Chr(13) & Chr(10) & "Updates: " & ii_updates & Chr(13) & Chr(10) & "Deletes: " & ii_deletes & Chr(13) & Chr(10))
        MyBase.OnFinished(e)
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Disposing calls CleanupImport first, then the catalogue list and the error list are dropped.
    ''' disposedValue prevents repeat work and stops OnCleanupStarting from raising its event
    ''' afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose of other disposable objects contained in this instance:
                CleanupImport()
            End If

            ' Release references to unmanaged and shared resources:

            io_listOfUpdateableCatalogueCodes = Nothing
            io_errors = Nothing

            ' Free your own state (unmanaged objects)
            ' Set large fields to null
        End If
        Me.disposedValue = True

        ' Dispose of inherited state (via MyBase.Dispose())
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
