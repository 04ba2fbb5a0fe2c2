' Provides the abstract base for a CRM detail record, backed by a main DataStore report, an
' optional second report and an ancestor chain. SetObjectId with loading clears the two tab-item
' bit strings, then LoadDetail starts four background loaders (ancestor, main report, second
' report, tab-item bits) and joins them; loader errors are caught and only set the shared
' load-failed flag. CreateNew first checks account-manager restrictions, then disposes cached
' objects and builds a report holding one NewModified row. Save applies client state, assigns keys
' when row 1 is new, saves, and raises the record-created event on the host form's thread.
' PerformAction matches a ribbon button's action code against a static table of custom handlers.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration
Imports WeldaVan.Configuration.CacheManager

Namespace CRM.Detail
    Public MustInherit Class BaseDetail
        Inherits CrmDetail(Of DataStore)

        ''' <summary>
        ''' Maps an action code (the text after the first colon of a ribbon button's Action) to its
        ''' handler. Built once for the type and shared by every instance; PerformAction only reads
        ''' it.
        ''' </summary>
        Private Shared _customActions As Dictionary(Of String, Func(Of BaseDetail, Boolean))

        ''' <summary>
        ''' Runs once before the type is first used; Dictionary.Add throws on a duplicate key, so
        ''' each code can be registered only once.
        ''' </summary>
        Shared Sub New()
            'v6
            _customActions = New Dictionary(Of String, Func(Of BaseDetail, Boolean))

            _customActions.Add("ue_changeparent", AddressOf DetailActions.ChangeParentAction.Run)
            _customActions.Add("ue_detailaction_recalculate", AddressOf RecalculateDetailAction.Run)
        End Sub

        Public Event PerformDetailAction As EventHandler
        ''' <summary>
        ''' Raised from the ancestor loader's background thread, so handlers run off the UI thread
        ''' and the other reports may still be loading.
        ''' </summary>
        Public Event AncestorLoaded As EventHandler
        ''' <summary>
        ''' Exposes whatever main report is current, so it is Nothing until a load or CreateNew has
        ''' built one.
        ''' </summary>
        Protected Overrides ReadOnly Property DataSource As DataStore
            Get
                Return _detailReport
            End Get
        End Property

        Protected Friend Const LOG_SECTION_ACTIONS = "detail_actions"
        ''' <summary>
        ''' The three placeholders are filled in order by GetDetailTabItems.
        ''' </summary>
        Protected Const SQL_TABITEMS As String = "select dba.detail_tabitems(?,?,?)"

        ''' <summary>
        ''' Created lazily by GetDetailObject and disposed by CleanupCachedObjects.
        ''' </summary>
        Protected _detailObject As DetailObject
        ''' <summary>
        ''' Owned by this instance: it is disposed whenever it is replaced or cleaned up.
        ''' </summary>
        Protected _detailReport As DataStore
        Protected _detail2Report As DataStore
        ''' <summary>
        ''' Owned ancestor chain; it is disposed before each reload and on cleanup, and CreateNew
        ''' takes ownership of the ancestor passed to it.
        ''' </summary>
        Protected _ancestor As XmlApi.Ancestor
        Private _detailName As String
        Private _objectId As String
        ''' <summary>
        ''' Access level set by CanCreateRecord, by the main loader from the report, or by
        ''' SetUserRestriction; SetObjectId compares it against NoAccess.
        ''' </summary>
        Private _userRestriction As Integer
        ''' <summary>
        ''' First half of the tab-item string, split on '-'; reset to empty before each load and on
        ''' cleanup.
        ''' </summary>
        Private _isValidBits As String
        Private _recordsExistBits As String
        Private _editMode As DetailEditMode
        ''' <summary>
        ''' Used by the main and second report loaders and by the cache parameters; the tab-item
        ''' query always uses the SYSTEM connection.
        ''' </summary>
        Private _connectionName As String = "SYSTEM"

        ''' <summary>
        ''' LoadDetail resets it to False, and loaders only ever set it to True, so one failing
        ''' thread marks the whole load as failed.
        ''' </summary>
        Private _loadFailed As Boolean
        Private Const DEFAULT_WINDOW_NAME_PREFIX = "w_sheet_detail_"

        Protected MustOverride Function GetNewDetailObject() As DetailObject
        Protected MustOverride Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
        Protected MustOverride Function GetDependantSections() As IEnumerable(Of String)
        Protected MustOverride Sub SetPrimaryKeys()

        ''' <summary>
        ''' PerformAction is used as the message id that SendMessageToCrm sends to PBWindowHandle.
        ''' </summary>
        Friend Enum CrmMessage
            PBM_CUSTOM = 1023
            PerformAction = PBM_CUSTOM + 10
        End Enum

        ''' <summary>
        ''' Builds the objecttype-to-objectid map synchronously from the ancestor table and wraps it
        ''' in a completed task. An ancestor must already be loaded or supplied by CreateNew, and
        ''' Dictionary.Add throws if two rows share an object type.
        ''' </summary>
        Public Overrides Function GetAncestorKeysAsync() As Task(Of Dictionary(Of String, String))
            Dim result As New Dictionary(Of String, String)
            Dim dt = GetAncestor().GetDataTable()
            For Each row As DataRow In dt.Rows
                result.Add(row("objecttype"), row("objectid"))
            Next


            Return Task.FromResult(Of Dictionary(Of String, String))(result)
        End Function

        ''' <summary>
        ''' By default the only argument is the current object id.
        ''' </summary>
        Public Overridable Function GetArgs() As Object()
            Return New Object() {_objectId}
        End Function

        Protected Sub SetLoadFailed(failed As Boolean)
            _loadFailed = failed
        End Sub

        Public Function GetLoadFailed() As Boolean
            Return _loadFailed
        End Function

        ''' <summary>
        ''' For example, detail name "contact" gives "w_sheet_detail_contact".
        ''' </summary>
        Public Overridable Function GetV6DetailWindowName() As String
            Return DEFAULT_WINDOW_NAME_PREFIX & DetailName
        End Function

        ''' <summary>
        ''' Native window handle that FindRootWindow and SendMessageToCrm start from.
        ''' </summary>
        Public Property PBWindowHandle() As IntPtr


        ''' <summary>
        ''' Creates the detail object on first use; after CleanupCachedObjects the next call builds
        ''' a fresh one.
        ''' </summary>
        Public Function GetDetailObject() As DetailObject
            If (_detailObject Is Nothing) Then
                _detailObject = GetNewDetailObject()
            End If

            Return _detailObject
        End Function

        ''' <summary>
        ''' Disposes the previous report before storing the new one, so the caller hands ownership
        ''' of the report to this detail.
        ''' </summary>
        Protected Overloads Sub SetDetailReport(report As DataStore)
            If (Not _detailReport Is Nothing) Then
                _detailReport.Dispose()
                _detailReport = Nothing
            End If

            _detailReport = report
        End Sub

        ''' <summary>
        ''' Same ownership rule as SetDetailReport, applied to the second report.
        ''' </summary>
        Protected Sub SetDetail2Report(report As DataStore)
            If (Not _detail2Report Is Nothing) Then
                _detail2Report.Dispose()
                _detail2Report = Nothing
            End If

            _detail2Report = report
        End Sub

        Public Overrides ReadOnly Property DataSourceName() As String
            Get
                Return GetDataWindowObjectName()
            End Get
        End Property

        ''' <summary>
        ''' Rewrites the ".AddressId" suffix to "_addrno" and lowercases the name. The first column
        ''' of the main report whose name ends with that text is then read from row 1 of the given
        ''' data source. For example, "Contact.AddressId" becomes "contact_addrno".
        ''' </summary>
        Protected Overrides Function GetPropertyAsync(dataSource As DataStore, name As String) As Task(Of Object)
            name = name.Replace(".AddressId", "_addrno")
            Return Task.FromResult(Of Object)(dataSource.GetItem(1, _detailReport.GetColumnsEndingIn(name.ToLower()).FirstOrDefault()))
        End Function

        ' GetDataWindowObjectName
        ' ------------------------------------------------------------------------------
        ' Description   : Returns the name of the primary detail report (usually 5x
        '                 data window object name).
        ' Return Value  : String

        Public Overridable Function GetDataWindowObjectName() As String
            ' Creates the detail object if it doesn't exist yet.
            Return GetDetailObject().GetDataWindowObjectName
        End Function

        ' GetDetailLibrary
        ' ------------------------------------------------------------------------------
        ' Description   : Returns the powerbuilder library where the associated 
        '                 datawindow object/source file is located
        ' Return Value  : String

        Public Overridable Function GetDetailLibrary() As String
            Return ""
        End Function

        ' SetConnectionName
        ' ------------------------------------------------------------------------------
        ' Description   : Sets the connection name that will be used to load the detail
        Public Overridable Sub SetConnectionName(connectionName As String)
            ' Affects only later loads, because each loader fetches a connection manager by this
            ' name when it retrieves.
            _connectionName = connectionName
            AppObject.GetLogger().WriteLine("Setting Connection Name: " & connectionName)
        End Sub

        ' CreateNew
        ' ------------------------------------------------------------------------------
        ' Description   : responsible for instantiating a new detail report object and 
        '                 creating a row of data (factory method)
        '                 this is called each time the user requests to add a row of 
        '                 data
        ' Parameters    : - ParentAncestorDataStore : is a ancestorDataStore containing
        '                 the parent details objects (used only when creating a new 
        '                 detail object)
        ' 
        Public Overridable Sub CreateNew(ByVal parentAncestorDataStore As XmlApi.Ancestor)
            AppObject.GetLogger().WriteLine("Creating new record: " & DetailName, LOG_SECTION)

            ' The permission check runs before anything is disposed, so a refused create leaves
            ' the current record untouched.
            If Not CanCreateRecord(parentAncestorDataStore) Then
                Throw New UnauthorizedAccessException("User is not authorised to create a record of type " & DetailName)
            End If

            ' Disposes both reports, the ancestor and the detail object, and clears the object id
            ' and bits, so nothing from the previous record survives.
            CleanupCachedObjects()

            _detailReport = GetNewDetailReport()

            ' Row 1 is marked NewModified; Save reads this status to recognise a new record and
            ' call SetPrimaryKeys.
            _detailReport.InsertRow()
            _detailReport.SetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary, Sybase.DataWindow.RowStatus.NewModified)
            ' Runs after the row exists, so derived classes can write the parent ids into row 1.
            SetParentRecordIds(parentAncestorDataStore)
            ' Cleanup has already cleared _ancestor, so this only disposes one that
            ' SetParentRecordIds may have assigned. The passed ancestor is then owned, and later
            ' disposed, by this detail.
            If Not _ancestor Is Nothing Then
                _ancestor.Dispose()
                _ancestor = Nothing
            End If

            _ancestor = parentAncestorDataStore
        End Sub

        ''' <summary>
        ''' Always sets _userRestriction to AllowNewRecords as a side effect. "company" and unlisted
        ''' detail names are allowed at once. Otherwise an account manager id is looked up from the
        ''' ancestors and checked with UserRestriction; only AllowNewRecords counts as permission.
        ''' For example, for "quote" with the option off, a blank company desc3 and contact desc4,
        ''' and no inventory ancestor, the check runs with a blank id.
        ''' </summary>
        Protected Function CanCreateRecord(parentAncestorDataStore As XmlApi.Ancestor) As Boolean
            'Check the user restrictions - if they can create a record here then good - otherwise no.
            _userRestriction = XmlApi.UserRestriction.UserRestrictionAccessLevel.AllowNewRecords
            Dim accountmanagerid As String
            Select Case DetailName
                Case "company" : Return True
                Case "division"
                    accountmanagerid = parentAncestorDataStore.GetAncestorValue("company", "desc3")
                Case "contact", "lead", "problem", "quote", "document"
                    If AppObject.GetPsSystem().GetSystemOption("account manager by division") = "1" Then
                        accountmanagerid = parentAncestorDataStore.GetAncestorValue("division", "desc3")
                    Else
                        accountmanagerid = parentAncestorDataStore.GetAncestorValue("company", "desc3")
                    End If
                    ' if last step by contact failed, try notes on the contact
                    If Trim(accountmanagerid) = "" Then
                        accountmanagerid = parentAncestorDataStore.GetAncestorValue("contact", "desc4")
                    End If
                    ' if last step by contact failed try by inventory
                    If Trim(accountmanagerid) = "" Then
                        ' Any inventory ancestor allows creation without an account-manager check.
                        If parentAncestorDataStore.GetAncestorObjectIdByObjectType("inventory") <> "" Then Return True
                    End If
                Case Else : Return True
            End Select

            ' Using disposes the checker on both return paths.
            Using userRestrictions = New XmlApi.UserRestriction(AppObject)
                If userRestrictions.GetAccessStatus(accountmanagerid, DetailName) = XmlApi.UserRestriction.UserRestrictionAccessLevel.AllowNewRecords Then Return True
                Return False
            End Using
        End Function


        ''' <summary>
        ''' Default is no filter; derived details override this per drop-down name.
        ''' </summary>
        Protected Overridable Function GetDropDownFilter(name As String) As String 'QTM-5039
            Return ""
        End Function

        ''' <summary>
        ''' The cleared fields are rebuilt lazily by their getters or by the next load. _tabItems,
        ''' _userRestriction and _loadFailed are not reset here.
        ''' </summary>
        Private Sub CleanupCachedObjects()
            If Not _detailReport Is Nothing Then
                _detailReport.Dispose()
                _detailReport = Nothing
            End If

            If Not _detail2Report Is Nothing Then
                _detail2Report.Dispose()
                _detail2Report = Nothing
            End If

            If Not _ancestor Is Nothing Then
                _ancestor.Dispose()
                _ancestor = Nothing
            End If

            If Not _detailObject Is Nothing Then
                _detailObject.Dispose()
                _detailObject = Nothing
            End If

            _isValidBits = ""
            _recordsExistBits = ""
            _objectId = ""
        End Sub

        ''' <summary>
        ''' Hook that runs after SetPrimaryKeys and before the report is saved, on the same report
        ''' instance.
        ''' </summary>
        Protected Overridable Sub BeforeSave(detail As DataStore)
        End Sub

        ''' <summary>
        ''' Cleared at the start of every Save; it is protected so derived code can fill it in.
        ''' </summary>
        Protected _saveErrorText As String
        Public Function GetSaveErrorText() As String
            Return _saveErrorText
        End Function

        ''' <summary>
        ''' Only fullStates(0) is applied, so the array needs at least one element, and a main
        ''' report must already be loaded or created. The created event depends only on row 1's
        ''' status before the save, not on rc.
        ''' </summary>
        Public Overridable Function Save(fullStates() As Sybase.DataWindow.DataWindowFullState) As Integer
            Dim bCreatedNew As Boolean = False
            Dim rc As Integer
            _saveErrorText = ""

            Dim detail As DataStore = GetDetailReport()
            detail.SetFullState(fullStates(0))

            If detail.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
                bCreatedNew = True
                SetPrimaryKeys()
            End If

            BeforeSave(detail)
            rc = detail.Save(True)
            If bCreatedNew Then
                FireRecordCreatedAfterEvent(detail)
            End If

            AppObject.GetLogger().WriteLine("Save returned: " & rc, LOG_SECTION)
            Return rc
        End Function

        ''' <summary>
        ''' The same key is used both for the registration check and for ProcessEvent.
        ''' </summary>
        Private Shared ReadOnly EVENT_RECORD_CREATED_AFTER As String = "record.created.after"

        Private Sub FireRecordCreatedAfterEvent(detail As DataStore)
            Dim eventManager = Config.GetCrmEventManager().GetCrmEventManager()
            ' The event is only raised when a handler is registered. Invoke runs it on the thread
            ' that owns the host form's control and blocks until it returns; without a host form
            ' it runs on this thread.
            If (eventManager.IsRegisteredEvent(EVENT_RECORD_CREATED_AFTER)) Then

                Dim window = FindRootWindow()
                ' FromChildHandle walks up the parent chain to the managed control, so the host
                ' form's window maps to its control.
                Dim hostControl = Control.FromChildHandle(window)
                If hostControl Is Nothing Then
                    _FireRecordCreatedAfterEvent(detail)
                Else
                    hostControl.Invoke(
                        Sub()
                            _FireRecordCreatedAfterEvent(detail)
                        End Sub)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes the top-level root of the PB window and accepts it only if it carries the
        ''' "PSCRMHostForm" window property with value 1; otherwise it returns IntPtr.Zero.
        ''' </summary>
        Private Function FindRootWindow() As IntPtr
            Dim parent As IntPtr = UI.Native.NativeMethods.GetAncestor(Me.PBWindowHandle(), UI.Native.NativeMethods.GetAncestorFlags.GetRoot)
            If UI.Native.NativeMethods.GetProp(parent, "PSCRMHostForm") = New IntPtr(1) Then
                Return parent
            Else
                Return IntPtr.Zero
            End If
        End Function

        ''' <summary>
        ''' Exceptions are passed to HandleError rather than thrown, so they don't escape through
        ''' Invoke or out of Save after the record has already been saved.
        ''' </summary>
        Private Sub _FireRecordCreatedAfterEvent(detail As DataStore)
            Try
                Dim eventManager = Config.GetCrmEventManager().GetCrmEventManager()

                Dim data As New XmlApi.EventMessage()

                data.ClearData()
                data.SetDataString("record.created.after.dataobject", detail.FullStateDwName)
                data.SetDataString("record.created.after.xml", detail.XML)
                data.SetDataString("record.created.after.selectedrow", detail.CurrentRow.ToString())

                eventManager.ProcessEvent(EVENT_RECORD_CREATED_AFTER)
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Default retrieval uses the object id alone; override this for reports that take more
        ''' arguments.
        ''' </summary>
        Protected Overridable Function GetRetrievalArguments() As IEnumerable(Of Object)
            Return {_objectId}
        End Function

        ''' <summary>
        ''' The second report reuses the main report's arguments unless overridden.
        ''' </summary>
        Protected Overridable Function GetDetail2RetrievalArguments() As IEnumerable(Of Object)
            Return GetRetrievalArguments()
        End Function
        Public Function GetDetailReport() As DataStore
            Return _detailReport
        End Function

        Public Function GetAncestor() As XmlApi.Ancestor
            Return _ancestor
        End Function

        ''' <summary>
        ''' Because GetNewDetail2Report returns Nothing by default, details without a second report
        ''' get Nothing here, and creation is retried on each call.
        ''' </summary>
        Public Function GetDetail2Report() As DataStore
            If (_detail2Report Is Nothing) Then
                _detail2Report = GetNewDetail2Report()
            End If

            Return _detail2Report
        End Function

        ''' <summary>
        ''' The name drives the window names, the tab-item query, the ancestor load and the
        ''' CanCreateRecord cases.
        ''' </summary>
        Public Sub New(detailName As String)
            _detailName = detailName
        End Sub

        Public Overrides ReadOnly Property DetailName() As String
            Get
                Return _detailName
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectId() As String
            Get
                Return GetObjectId()
            End Get
        End Property

        '  SetObjectId()
        '  ---------------------------------------------------------------------------
        '  Description : This method will set the object ID and must be called first.
        '                Any internal variables can be 'setup' here as well.
        '  Parameters  : String - a valid object id
        '                Boolean - to indicate whether the records are to be loaded
        '  Returns     : (none)
        '
        Public Sub SetObjectId(objectId As String)
            SetObjectId(objectId, True)
        End Sub
        ''' <summary>
        ''' Order matters here. Both bit strings are cleared before loading so a failed tab-item query
        ''' does not leave the previous record's flags. OnObjectIdChanged runs only after all
        ''' loaders have finished. Zero rows gives KeyNotFoundException and NoAccess gives
        ''' UnauthorizedAccessException. When the main report was never created no exception is
        ''' raised, so callers check GetLoadFailed.
        ''' </summary>
        Public Sub SetObjectId(objectId As String, loadRecord As Boolean)
            ' Stored before LoadDetail because every loader thread reads _objectId for its query.
            _objectId = objectId
            AppObject.GetLogger().WriteLine("Object ID Set: " & _objectId & ", Load Record: " & loadRecord, LOG_SECTION)
            ' With loadRecord False only the id changes; the reports, ancestor and bits still hold
            ' the previous record's data.
            If loadRecord Then
                _isValidBits = ""
                _recordsExistBits = ""
                LoadDetail()
                OnObjectIdChanged()
                If Not _detailReport Is Nothing Then
                    If _detailReport.RowCount < 1 Then
                        AppObject.GetLogger().WriteLine("Detail Row Count less than 1: " & _detailReport.RowCount, LOG_SECTION)
                        Throw New System.Collections.Generic.KeyNotFoundException()
                    Else
                        ' The restriction comes from the main loader's userrestriction_status
                        ' column and is checked only when a row exists.
                        If _userRestriction = XmlApi.UserRestriction.UserRestrictionAccessLevel.NoAccess Then _
                        Throw New System.UnauthorizedAccessException("User restriction rules apply: " & _userRestriction)
                    End If
                End If
            End If
        End Sub

        Protected Sub SetUserRestriction(userRestriction As XmlApi.UserRestriction.UserRestrictionAccessLevel)
            _userRestriction = userRestriction
        End Sub

        Public Function GetUserRestriction() As Integer
            Return _userRestriction
        End Function


        '  GetObjectId()
        '  ---------------------------------------------------------------------------
        '  Description : This method will return the _objectId value.
        '  Parameters  : (none)
        '  Returns     : String
        '
        Public Function GetObjectId() As String
            Return _objectId
        End Function


        '  Reload()
        '  ---------------------------------------------------------------------------
        '  Description : This method reloads the detail
        '  Parameters  : (none)
        '  Returns     : (none)
        '
        Public Sub Reload()
            ' Reruns the full load with the current id, so a failed or timed-out load raises here
            ' just as it does in SetObjectId.
            SetObjectId(GetObjectId(), True)
        End Sub

        ' LoadDetail
        ' ------------------------------------------------------------------------------
        ' Description   : Handles the threading request for retrieving the detail report

        Protected Sub LoadDetail()
            ' Reset before any thread starts, so a later success clears an earlier failure.
            SetLoadFailed(False)
            Dim threads As New List(Of Thread)

            ' The stack trace is built only when the section is enabled, which avoids its cost
            ' otherwise.
            If AppObject.GetLogger().IsLogSectionEnabled(LOG_SECTION) Then
                AppObject.GetLogger().WriteLine("Loading detail via:" & vbNewLine & My.Application.Info.StackTrace, LOG_SECTION)
            End If
            threads.Add(StartThread(AddressOf _loadAncestor))
            threads.Add(StartThread(AddressOf _loadMainDetail))
            threads.Add(StartThread(AddressOf _loadDetail2Report))
            threads.Add(StartThread(AddressOf _loadDetailTabItems))

            For Each thread In threads
                ' Under a debugger there is no time limit, so pausing at a breakpoint inside a
                ' loader doesn't trip the timeout.
                If Debugger.IsAttached Then
                    thread.Join()
                Else
                    If Not thread.Join(20000) Then
                        AppObject.GetLogger().WriteLine("Failed to load detail within 20 seconds... ", LOG_SECTION)
                        Throw New ApplicationException("Failed to load detail... one or more threads took longer than 20 seconds to retrieve")
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the first half of the tab-item string, or empty before loading or after that
        ''' loader failed.
        ''' </summary>
        Public Overridable Function GetIsValid() As String
            AppObject.GetLogger().WriteLine("GetIsValid:" & _isValidBits, LOG_SECTION)
            Return _isValidBits
        End Function

        ''' <summary>
        ''' Always runs on the SYSTEM connection. The placeholders take the _detailName field,
        ''' requestType and the current object id, in that order.
        ''' </summary>
        Protected Function GetDetailTabItems(detailName As String, requestType As Integer) As String
            Dim cm As Database.ConnectionManager = _appObject.GetConnectionFactory().GetConnectionManager("SYSTEM")
            If cm Is Nothing Then
                Throw New ArgumentException("The connection manager could not be loaded for 'SYSTEM'")
            End If

            Return cm.ExecuteScalar(SQL_TABITEMS, _detailName, requestType, _objectId)
        End Function

        ''' <summary>
        ''' Returns the second half of the tab-item string, with the same empty cases as GetIsValid.
        ''' </summary>
        Public Overridable Function GetRecordsExist() As String
            AppObject.GetLogger().WriteLine("GetRecordsExist:" & _recordsExistBits, LOG_SECTION)
            Return _recordsExistBits
        End Function

        ' GetNewDetailReport
        ' ------------------------------------------------------------------------------
        ' Description   : Responsible for instantiating a new detail report object via
        '                 the datawindow factory.

        Protected Overridable Function GetNewDetailReport() As DataStore

            Using df As New UI.DataWindow.DataWindowFactory
                Dim sections As New List(Of String)

                Dim overrideSections = GetDependantSections()
                If (Not overrideSections Is Nothing) Then sections.AddRange(overrideSections)

                sections.AddRange({
                                "datavalues\system_dwlayout",
                                "datavalues\system_dwcolumn",
                                "datavalues\system_dwcolumndef",
                                "datavalues\system_tabledef",
                                "datavalues\system_columndef"
                            })

                Dim parameters As New CacheManager.LoadCachedReportParameters()
                With parameters
                    .ReportName = GetDataWindowObjectName()
                    .DependantSections = sections
                    .RetrievalArguments = New Object() {-1, -1, -1, -1, -1} '5x detail does not use the field
                    .ConnectionName = _connectionName

                    .NewDataStoreFunction = AddressOf df.GetReport
                End With

                Return GetNewDetailReport(parameters)

            End Using
        End Function

        ''' <summary>
        ''' A separate overload, so derived classes can change how a report is obtained while
        ''' keeping the parameter set-up.
        ''' </summary>
        Protected Overridable Function GetNewDetailReport(parameters As CacheManager.LoadCachedReportParameters) As DataStore
            Return GetCacheManager().LoadCachedReport(parameters)
        End Function

        ''' <summary>
        ''' Nothing means this detail has no second report, and _loadDetail2Report then skips
        ''' retrieval.
        ''' </summary>
        Protected Overridable Function GetNewDetail2Report() As DataStore
            Return Nothing
        End Function

        ' SetEditMode
        ' ------------------------------------------------------------------------------
        ' Parameters    : DetailEditMode - Either Edit or View

        Public Sub SetEditMode(editMode As DetailEditMode)
            If _editMode <> editMode Then
                _editMode = editMode
                Select Case editMode
                    Case DetailEditMode.Edit
                        OnBeginModify()
                    Case Else
                        OnEndModify()
                End Select
            End If
        End Sub

        Public ReadOnly Property EditMode() As DetailEditMode
            Get
                Return _editMode
            End Get
        End Property


        ' PerformAction
        ' ------------------------------------------------------------------------------
        ' Description   : Find and run the action associated with the ribbonbutton on
        '                 the detail.Ribbon tab.
        ' Parameters    : String - key name of the ribbon button to run.

        Public Overloads Overrides Sub PerformAction(buttonName As String)
            If Buttons.ContainsKey(buttonName) Then
                Dim button As RibbonButton = Buttons(buttonName)
                Dim actioner As Func(Of BaseDetail, Boolean) = Nothing
                Dim customCode = button.Action.Split({":"c}, 2).Last()
                If _customActions.ContainsKey(customCode) Then
                    actioner = _customActions(customCode)
                End If
                button.Run(Me, actioner)
            Else
                AppObject.GetLogger().WriteLine("The detail action for '" & buttonName & "' does not exist.", LOG_SECTION)
            End If
        End Sub

        ' SendMessageToCrm
        ' ------------------------------------------------------------------------------
        ' Description   : Sends a message referring to PBM_CUSTOM started from 1023
        '                 1033 being the value so that we can use the Message Window
        '                 processor to route the call to the appropriate button on the
        '                 selected tab.

        Private Function SendMessageToCrm() As Integer

            Native.NativeMethods.SendMessage(Me.PBWindowHandle(), CrmMessage.PerformAction, New IntPtr(1), IntPtr.Zero)
            Return 1

        End Function

        ''' <summary>
        ''' Empty hook for derived details.
        ''' </summary>
        Public Overridable Sub Initialise(opco As String, connected As Boolean)
        End Sub

        ''' <summary>
        ''' Threads are background threads, so they don't keep the process alive. Each is named
        ''' after the base definition of its method, so an override still shows the base name, for
        ''' example "_loadMainDetail".
        ''' </summary>
        Private Function StartThread(func As ThreadStart) As Thread
            Dim thread As Thread = New Thread(func)
            thread.IsBackground = True
            thread.Name = func.Method.GetBaseDefinition.Name
            thread.Start()
            Return thread
        End Function

        ''' <summary>
        ''' Request type 0 must return exactly one '-'. For example, "abc-def" gives valid bits
        ''' "abc" and exists bits "def", while "a-b-c" gives three parts and fails the load. A
        ''' Nothing result splits into one empty part and fails as well.
        ''' </summary>
        Protected Overridable Sub _loadDetailTabItems()
            Try

                'Retrieve tab item bits.
                Dim tabItemBits As String = GetDetailTabItems(_detailName, 0)

                Dim arrBits As String() = Split(tabItemBits, "-")
                If arrBits.Count <> 2 Then
                    Throw New InvalidOperationException("The _loadDetailTabItems query returned the wrong number of parts: " & arrBits.Count)
                End If

                _isValidBits = arrBits(0)
                _recordsExistBits = arrBits(1)
                AppObject.GetLogger().WriteLine("Records Exist returned: " & _recordsExistBits, LOG_SECTION)
            Catch e As Exception
                SetLoadFailed(True)
                Configuration.Diagnostics.Telemetry.Value.TrackException(e,
                                                                           New Dictionary(Of String, String) From {{"Detail Name", _detailName}, {"Object ID", _objectId}})


                AppObject.GetLogger().WriteLine(New WeldaVan.ErrorHandler.ErrorObject(e).ToString)
            End Try
        End Sub

        ''' <summary>
        ''' An existing report is reused, so only retrieval runs again. The library list is read
        ''' before retrieval so it can be logged if retrieval fails. The connection manager is set
        ''' again on every load, which picks up SetConnectionName.
        ''' </summary>
        Protected Overridable Sub _loadMainDetail()
            Dim libraryList = "Not Set"
            Try
                If (_detailReport Is Nothing) Then
                    AppObject.GetLogger().WriteLine("Getting New Detail Report", LOG_SECTION)
                    _detailReport = GetNewDetailReport()
                    AppObject.GetLogger().WriteLine("Created New Detail Report", LOG_SECTION)
                End If
                libraryList = _detailReport.LibraryList  ' Get the library list NOW so it appears in the log file before the report retrieve

                Dim args = GetRetrievalArguments().ToArray()
                For Each o In args
                    If o Is Nothing Then
                        AppObject.GetLogger().WriteLine("DetailReport, Arg is null", LOG_SECTION)
                    Else
                        AppObject.GetLogger().WriteLine("DetailReport, Arg: " & o.ToString, LOG_SECTION)

                    End If
                Next
                AppObject.GetLogger().WriteLine("Detail Connection Name: " & _connectionName, LOG_SECTION)
                _detailReport.SetConnectionManager(AppObject.GetConnectionFactory().GetConnectionManager(_connectionName))

                Dim retVal As Integer = _detailReport.RetrieveArgsByArray(args)
                AppObject.GetLogger().WriteLine("Detail Retrieve: " & retVal, LOG_SECTION)

                ' No rows or a failed retrieve leaves AllowNewRecords. Otherwise row 1's
                ' userrestriction_status is used when numeric: for example, "3" gives 3, and a
                ' non-numeric value falls back to AllowNewRecords.
                If retVal < 1 Then
                    _userRestriction = XmlApi.UserRestriction.UserRestrictionAccessLevel.AllowNewRecords
                Else
                    'Obtain the User Restriction value - can return ("1"), ("2") or ("3")
                    Dim restriction As String = _detailReport.GetItem(1, "userrestriction_status")
                    If IsNumeric(restriction) Then
                        _userRestriction = CType(restriction, Integer)
                    Else
                        _userRestriction = XmlApi.UserRestriction.UserRestrictionAccessLevel.AllowNewRecords
                    End If
                End If
            Catch e As Exception
                SetLoadFailed(True)
                Configuration.Diagnostics.Telemetry.Value.TrackException(e,
                                                                           New Dictionary(Of String, String) From {{"Detail Name", _detailName}, {"Object ID", _objectId}})

                AppObject.GetLogger().WriteLine(New WeldaVan.ErrorHandler.ErrorObject(e).ToString & vbCrLf & vbCrLf & "Library List: " & libraryList)
            End Try
        End Sub

        ''' <summary>
        ''' The second report is created on first load and then reused; it uses the same connection
        ''' name as the main report.
        ''' </summary>
        Protected Overridable Sub _loadDetail2Report()
            Try

                If (_detail2Report Is Nothing) Then
                    AppObject.GetLogger().WriteLine("DetailReport2 report was not created, about to create", LOG_SECTION)
                    _detail2Report = GetNewDetail2Report()
                    AppObject.GetLogger().WriteLine("DetailReport2 created", LOG_SECTION)
                End If

                If (Not _detail2Report Is Nothing) Then

                    Dim args = GetDetail2RetrievalArguments().ToArray()
                    For Each o In args
                        If o Is Nothing Then
                            AppObject.GetLogger().WriteLine("DetailReport2, Arg is null", LOG_SECTION)
                        Else
                            AppObject.GetLogger().WriteLine("DetailReport2, Arg: " & o.ToString, LOG_SECTION)

                        End If
                    Next
                    AppObject.GetLogger().WriteLine("Detail2 Connection Name: " & _connectionName, LOG_SECTION)
                    _detail2Report.SetConnectionManager(AppObject.GetConnectionFactory().GetConnectionManager(_connectionName))
                    Dim retVal As Integer = _detail2Report.RetrieveArgsByArray(args)
                    AppObject.GetLogger().WriteLine("DetailReport2 retrieve: " & retVal, LOG_SECTION)
                End If
            Catch e As Exception
                SetLoadFailed(True)

                Configuration.Diagnostics.Telemetry.Value.TrackException(e,
                                                                           New Dictionary(Of String, String) From {{"Detail Name", _detailName}, {"Object ID", _objectId}})
                AppObject.GetLogger().WriteLine(New WeldaVan.ErrorHandler.ErrorObject(e).ToString)
            End Try
        End Sub

        ''' <summary>
        ''' The previous ancestor is disposed before the new one is loaded, so no stale chain is
        ''' left if loading throws.
        ''' </summary>
        Protected Overridable Sub _loadAncestor()
            Try
                If Not _ancestor Is Nothing Then
                    _ancestor.Dispose()
                    _ancestor = Nothing
                End If

                _ancestor = New XmlApi.Ancestor(AppObject)
                Dim retVal As Integer = _ancestor.Load(_detailName, _objectId)

                ' Raised once the ancestor is loaded, possibly before the other loaders finish.
                RaiseEvent AncestorLoaded(Me, EventArgs.Empty)
            Catch e As Exception
                SetLoadFailed(True)

                Configuration.Diagnostics.Telemetry.Value.TrackException(e, New Dictionary(Of String, String) From {{"Detail Name", _detailName}, {"Object ID", _objectId}})

                AppObject.GetLogger().WriteLine(New WeldaVan.ErrorHandler.ErrorObject(e).ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Built once per instance and not cleared by CleanupCachedObjects, so it survives
        ''' CreateNew and reloads; each item is initialised exactly once.
        ''' </summary>
        Private _tabItems As List(Of BaseDetailTabItem)
        Public Function GetTabItems() As List(Of BaseDetailTabItem)
            If _tabItems Is Nothing Then
                _tabItems = GetNewTabItems()


                For Each tabItem In _tabItems
                    tabItem.Initialise(Me)
                Next
            End If

            Return _tabItems
        End Function

        Protected Overridable Function GetNewTabItems() As List(Of BaseDetailTabItem)
            Return New List(Of BaseDetailTabItem)
        End Function


        ''' <summary>
        ''' Rebuilt on every call, with no caching. Rows whose windowname equals
        ''' GetXtraTabWindowName are copied in filtered order using the 1-based DataWindow row
        ''' numbers. Every item gets the SYSTEM connection, and the lite store is disposed when the
        ''' Using block ends.
        ''' </summary>
        Public Overridable Function GetXtraTabItems() As List(Of BaseDetailXtraTabItem)
            Dim tabItems As New List(Of BaseDetailXtraTabItem)
            Dim tabItem As BaseDetailXtraTabItem
            Dim parameters As New CacheManager.LoadCachedDataStoreLiteParameters
            With parameters
                .Name = "dsl_list_usertabs_by_user"

                .ResourceManager = My.Resources.Resources.ResourceManager

                .DependantSections = {"datavalues\system_usertabs",
                    "datavalues\modules"}
            End With


            Using dsl = App.SharedInstance.GetCacheManager().GetDataStoreLite(parameters)
                dsl.SetFilter("windowname = '" & GetXtraTabWindowName() & "'")
                Dim count = dsl.RowCount()
                For i = 1 To count

                    tabItem = New BaseDetailXtraTabItem()
                    With tabItem
                        .TabName = dsl.GetItem(i, "tabname")
                        .TabPosition = dsl.GetItem(i, "tabposition")
                        .CreateObjectType = dsl.GetItem(i, "createobjecttype")
                        .Filter = dsl.GetItem(i, "filter")
                        .ConnectionName = "SYSTEM"
                        .IncrementFields = dsl.GetItem(i, "incrementfields")
                        .PkColumns = dsl.GetItem(i, "pkcolumns")
                        .PluginDependency = dsl.GetItem(i, "plugindependency")
                        .ReportName = dsl.GetItem(i, "reportname")
                        .TabType = dsl.GetItem(i, "tabtype")
                        .UpdateTable = dsl.GetItem(i, "updatetable")

                    End With

                    tabItems.Add(tabItem)
                Next
            End Using

            Return tabItems
        End Function

        ''' <summary>
        ''' For example, "contact" gives "contact_xtra".
        ''' </summary>
        Protected Overridable Function GetXtraTabWindowName() As String
            Return DetailName & "_xtra"
        End Function

        ''' <summary>
        ''' The owned reports, ancestor and detail object are released only on an explicit Dispose,
        ''' not on the finaliser path.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)


            If disposing Then

                CleanupCachedObjects()
            End If
        End Sub

    End Class
End Namespace
