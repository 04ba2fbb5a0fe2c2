' Wraps a Sybase DataWindowControl inside a container control and exposes it through the
' IDataWindow and IControl interfaces. ResetReportViewer builds the inner control, docks it and
' routes its row inserts back through this class; later calls throw the old one away and build it
' again. Most members just forward to that inner instance, so io_dataWindowControl must exist
' before they are called. The inner control's events are raised again from here inside Try blocks
' that pass exceptions to ExceptionManager, and clicks go through a cancellable
' ClickedBefore/ClickedAfter pair. Child objects of the DataWindow are found lazily from
' Describe("DataWindow.Objects") and cached by name, and the viewer registers itself with its host
' form or base user control whenever it is given a parent.
Imports System.ComponentModel
Imports System.IO
Imports WeldaVan.Core
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Forms
Imports WeldaVan.XmlApi
Imports Sybase.DataWindow

Namespace DataWindow

    Partial Public Class ReportViewer
        Implements IDataWindow, IControl

        ''' <summary>
        ''' Raised with this viewer as sender, not the inner control; see OnRowFocusChanged at the
        ''' end of the class.
        ''' </summary>
        Public Event RowFocusChanged As System.EventHandler(Of Sybase.DataWindow.RowFocusChangedEventArgs)
        Public Event DrillDown As System.EventHandler
        ''' <summary>
        ''' EndRetrieve, FailedRetrieve, ItemChanged and ItemFocusChanged are raised with the inner
        ''' DataWindowControl as sender, because the forwarding handlers below pass the sender they
        ''' received.
        ''' </summary>
        Public Event EndRetrieve As System.EventHandler(Of EndRetrieveEventArgs)
        Public Event FailedRetrieve As System.EventHandler(Of System.IO.ErrorEventArgs)
        Public Event ItemChanged As System.EventHandler(Of ItemChangedEventArgs)
        Public Event ItemFocusChanged As System.EventHandler(Of ItemFocusChangedEventArgs)

        ''' <summary>
        ''' Replaced by ResetReportViewer, so any outside reference held to it becomes a disposed
        ''' control after a reset.
        ''' </summary>
        Protected Friend WithEvents io_dataWindowControl As DataWindowControl
        Protected WithEvents io_contextMenu As ContextMenuStrip

        ''' <summary>
        ''' Cached object names from GetControls; a single empty entry counts as not loaded yet.
        ''' </summary>
        Private _controls As String()
        ''' <summary>
        ''' Child wrappers keyed by object name, filled by LoadControls the first time a lookup
        ''' finds the dictionary empty.
        ''' </summary>
        Private _controlObjects As New Dictionary(Of String, Object)
        Private _appObject As App

#Region "Clicked"
        Public Event ClickedBefore As CancelEventHandler Implements IControl.ClickedBefore
        Public Event ClickedAfter As EventHandler Implements IControl.ClickedAfter
        Private _eventHandler As PsReportViewerEventHandler

        ''' <summary>
        ''' A ClickedBefore handler that sets Cancel stops both the base Click event and
        ''' ClickedAfter; otherwise both run in that order.
        ''' </summary>
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Dim args = New CancelEventArgs()

            OnClickBefore(args)

            If Not args.Cancel Then
                MyBase.OnClick(e)
                OnClickAfter(EventArgs.Empty)
            End If
        End Sub

        Protected Overridable Sub OnClickBefore(ByVal e As CancelEventArgs)
            RaiseEvent ClickedBefore(Me, e)
        End Sub

        Protected Overridable Sub OnClickAfter(ByVal e As EventArgs)
            RaiseEvent ClickedAfter(Me, e)
        End Sub
#End Region


        Private _customisationVisible As Boolean = True
        Private _visible As Boolean = True

        ''' <summary>
        ''' _visible keeps the visibility the caller asked for, and the control is shown only when
        ''' customisation also allows it. For example, Visible = True with _customisationVisible =
        ''' False passes False to the base.
        ''' </summary>
        Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
            _visible = value

            MyBase.SetVisibleCore(_visible And _customisationVisible)
        End Sub

        ''' <summary>
        ''' Saves and restores _visible around the SetVisibleCore call so that changing the
        ''' customisation flag never changes the caller's own requested visibility; only the
        ''' effective shown state is recalculated.
        ''' </summary>
        Public Sub SetCustomisationVisible(ByVal value As Boolean) Implements IControl.SetCustomisationVisible
            Dim visible = _visible
            _customisationVisible = value

            SetVisibleCore(_visible)
            _visible = visible
        End Sub

        Public Function GetCustomisationVisible() As Boolean Implements IControl.GetCustomisationVisible
            Return _customisationVisible
        End Function

        Public Sub New()
            InitializeComponent()
            ' Must run after InitializeComponent, because it adds the inner DataWindowControl to
            ' the Controls collection that InitializeComponent sets up.
            ResetReportViewer()

            _eventHandler = New PsReportViewerEventHandler(Me)
        End Sub

        ''' <summary>
        ''' Skipped in the designer. At run time the viewer registers with a BaseForm parent form if
        ''' there is one, and otherwise with the root ancestor when that is a base UserControl.
        ''' Exceptions are reported, not thrown, so a failed registration does not break the layout.
        ''' </summary>
        Private Sub ReportViewer_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged
            If Not Me.DesignMode And Not LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
                Try
                    Dim parentForm = TryCast(Me.ParentForm, BaseForm)

                    If parentForm IsNot Nothing Then
                        parentForm.AddReportViewer(Me)
                    Else
                        Dim parentUserControl = GetBaseControl()

                        parentUserControl?.AddReportViewer(Me)
                    End If
                Catch ex As Exception
                    ExceptionManager.HandleError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Climbs to the root ancestor, the one whose Parent is Nothing, and returns it only when
        ''' it is a UserControl flagged IsBaseControl. For example, viewer -&gt; Panel -&gt; base
        ''' UserControl returns the UserControl. Returns Nothing when the viewer has no parent or
        ''' the root is anything else.
        ''' </summary>
        Private Function GetBaseControl() As UserControl
            Dim currentParent = Me.Parent

            While currentParent IsNot Nothing AndAlso
                currentParent.Parent IsNot Nothing

                currentParent = currentParent.Parent
            End While

            Dim parentUserControl = TryCast(currentParent, UserControl)

            If parentUserControl IsNot Nothing AndAlso parentUserControl.IsBaseControl Then
                Return parentUserControl
            End If

            Return Nothing
        End Function

        Public ReadOnly Property PsControlEventHandler As PsControlEventHandler
            Get
                Return _eventHandler
            End Get
        End Property

#Region "CompatibilityName"
        Private _compatibilityName As String

        Public Property CompatibilityName As String Implements IControl.CompatibilityName
            Get
                Return _compatibilityName
            End Get
            Set(ByVal value As String)
                _compatibilityName = value
            End Set
        End Property
#End Region

#Region "FullName"
        Private _fullName As String

        ''' <summary>
        ''' Generated on the first read while empty and cached afterwards; setting it to Nothing or
        ''' "" makes the next read generate it again.
        ''' </summary>
        Public Property FullName As String Implements IControl.FullName
            Get
                If String.IsNullOrEmpty(_fullName) Then
                    _fullName = PsControlEventHandler.GenerateFullName(Me)
                End If

                Return _fullName
            End Get
            Set(ByVal value As String)
                _fullName = value
            End Set
        End Property
#End Region

        Public Sub HandleGeneralEventFeedback() Implements IControl.HandleGeneralEventFeedback

        End Sub

        ''' <summary>
        ''' Writes the viewer's state into the shared event message under keys prefixed by FullName.
        ''' For example, FullName "w_main.dw_list" produces "w_main.dw_list.selectedrow", and so on.
        ''' </summary>
        Public Sub PopulateEventDetails() Implements IControl.PopulateEventDetails
            With PsControlEventHandler.EventMessage
                .SetDataString(FullName & ".dataobject", DataWindowControl.GetDataWindowName)
                .SetDataString(FullName & ".xml", GetCorrectXml)
                .SetDataString(FullName & ".xmlfilename", "")
                .SetDataString(FullName & ".selectedrow", DataWindowControl.CurrentRow)
                .SetDataString(FullName & ".selectedcolumn", DataWindowControl.GetColumnName())
                ' Updateable is "true" when an update table name is set or multi-table updates are
                ' enabled, and "false" when neither is.
                .SetDataString(FullName & ".updateable", IIf(Not DataWindowControl.Table.UpdateTable = "" OrElse DataWindowControl.Table.PerformMultiTableUpdates, "true", "false"))
                .SetDataString(FullName & ".handle", Handle.ToString)
            End With
        End Sub

        ''' <summary>
        ''' When no DataWindowObject is set (blank after Trim), the generic data element names in
        ''' the XML are renamed after the DataWindow. For example, with name "dw_orders",
        ''' "&lt;data&gt;&lt;data_row&gt;&lt;data_id&gt;" becomes
        ''' "&lt;dw_orders&gt;&lt;dw_orders_row&gt;&lt;dw_orders_id&gt;". The root and row tags are
        ''' replaced first, then column tags that directly follow another tag's "&gt;". Otherwise
        ''' the XML is returned unchanged.
        ''' </summary>
        Private Function GetCorrectXml() As String
            Dim xml As String

            xml = DataWindowControl.XML

            If Trim(DataWindowControl.DataWindowObject) = "" Then
                xml = Replace(xml, "<data>", "<" & DataWindowControl.GetDataWindowName & ">")
                xml = Replace(xml, "<data_row>", "<" & DataWindowControl.GetDataWindowName & "_row>")
                xml = Replace(xml, "</data>", "</" & DataWindowControl.GetDataWindowName & ">")
                xml = Replace(xml, "</data_row>", "</" & DataWindowControl.GetDataWindowName & "_row>")
                xml = Replace(xml, "><data_", "><" & DataWindowControl.GetDataWindowName & "_")
                xml = Replace(xml, "></data_", "></" & DataWindowControl.GetDataWindowName & "_")
            Else
            End If

            Return xml
        End Function

        ''' <summary>
        ''' Moves the call onto the UI thread when needed, then disposes the current inner control
        ''' and its context menu before creating and docking a fresh one. Calling it twice in a row
        ''' is fine because the Nothing check covers the first build.
        ''' </summary>
        Public Sub ResetReportViewer()
            If InvokeRequired Then
                Invoke(New EventHandler(Sub() ResetReportViewer()))

                Exit Sub
            End If

            If io_dataWindowControl IsNot Nothing Then
                Controls.Remove(io_dataWindowControl)
                io_dataWindowControl.Dispose()
                ' Disposed from the reference saved at the previous reset rather than read from
                ' the control being disposed.
                io_contextMenu.Dispose()

                io_dataWindowControl = Nothing
            End If

            io_dataWindowControl = New DataWindowControl()
            LoadDataWindowControl()

            ' Inserts coming from inside the DataWindowControl are routed through this class's
            ' overridable InsertRow, so subclasses that override it also catch those inserts.
            io_dataWindowControl.SetInsertRowDelegate(New InsertRowDelegate(Function(ai_number As Integer) InsertRow(ai_number)))

            'saving a reference to the window's context menu so it can be disposed of later
            io_contextMenu = io_dataWindowControl.ContextMenuStrip
        End Sub

        Public Sub SetSortString(sortString As String) Implements IDataWindow.SetSortString
            io_dataWindowControl.SetSortString(sortString)
        End Sub

        Public Function Describe(syntax As String) As String Implements IDataWindow.Describe
            Describe = io_dataWindowControl.Describe(syntax)
        End Function

        Public Overloads Sub Modify(syntax As String) Implements IDataWindow.Modify
            io_dataWindowControl.Modify(syntax)
        End Sub

        ''' <summary>
        ''' The first lookup on an empty cache loads every child object. An objectName that is not
        ''' in the cache makes the Dictionary indexer throw KeyNotFoundException.
        ''' </summary>
        Public Function GetControlObject(Of T)(ByVal objectName As String) As T Implements IDataWindow.GetControlObject
            If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then LoadControls()

            Return _controlObjects(objectName)
        End Function

        Public Function GetChildControls() As Dictionary(Of String, Object) Implements IDataWindow.GetChildControls
            If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then LoadControls()

            Return _controlObjects
        End Function

        ''' <summary>
        ''' Filters the cached child wrappers by type. Each Case combines flag with one ControlType
        ''' using And, so a control is kept when flag includes its type. For example, flag = Button
        ''' Or Text keeps buttons and text objects. Keys stay the object names.
        ''' </summary>
        Public Function GetControlObjects([flag] As ControlType) As Dictionary(Of String, BaseDataWindowChild) Implements IDataWindow.GetControlObjects
            Dim controlsCol As New Dictionary(Of String, BaseDataWindowChild)
            Dim control As BaseDataWindowChild

            If _controlObjects Is Nothing OrElse _controlObjects.Count = 0 Then LoadControls()

            For Each kvp In _controlObjects.ToList
                control = CType(kvp.Value, BaseDataWindowChild)
                Select Case control.GetControlType

                    Case [flag] And ControlType.Button
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Bitmap
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Column
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Compute
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Graph
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.GroupBox
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Line
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Ellipse
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Rectangle
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Report
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.RoundRectangle
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.TableBlob
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.Text
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case [flag] And ControlType.DataWindow
                        controlsCol.Add(kvp.Key, CType(kvp.Value, BaseDataWindowChild))

                    Case Else
                End Select
            Next

            Return controlsCol
        End Function

        ''' <summary>
        ''' Rebuilds the cache from the object name list. Names the factory turns into Nothing are
        ''' skipped, and when two wrappers share a Name the first one wins, so duplicates never
        ''' throw.
        ''' </summary>
        Private Sub LoadControls()
            Dim i As Integer
            Dim controlVariable As BaseDataWindowChild

            _controlObjects.Clear()

            _controls = GetControls()

            For i = 1 To _controls.Length
                controlVariable = DWControlFactory.InitialiseControl(Me, _controls(i - 1))

                If controlVariable IsNot Nothing AndAlso Not _controlObjects.ContainsKey(controlVariable.Name) Then _controlObjects.Add(controlVariable.Name, controlVariable)
            Next
        End Sub

        Public Function GetControls() As String() Implements IDataWindow.GetControls
            ' Splitting an empty Describe result yields one empty string, which is why that case
            ' is treated as not loaded and asked for again. For example, a result of "b_ok" &
            ' vbTab & "t_title" gives {"b_ok", "t_title"}.
            If _controls Is Nothing OrElse (_controls.Length = 1 AndAlso _controls(0) = "") Then _controls = Split(Describe("DataWindow.Objects"), vbTab)

            Return _controls
        End Function

        ''' <summary>
        ''' Replaces the cached name list used by the next LoadControls; the already built wrapper
        ''' dictionary is left as it is.
        ''' </summary>
        Public Sub SetControls(controls As String()) Implements IDataWindow.SetControls
            _controls = controls
        End Sub

        ''' <summary>
        ''' Matches the object's Describe ".Type" result without regard to case. An unrecognised or
        ''' empty type returns Nothing, which for an enum is its zero value.
        ''' </summary>
        Public Function GetControlType(columnName As String) As ControlType Implements IDataWindow.GetControlType
            Dim type As String

            type = LCase(Describe(columnName & ".Type"))

            Select Case type

                Case "button"
                    Return ControlType.Button

                Case "bitmap"
                    Return ControlType.Bitmap

                Case "column"
                    Return ControlType.Column

                Case "compute"
                    Return ControlType.Compute

                Case "graph"
                    Return ControlType.Graph

                Case "groupbox"
                    Return ControlType.GroupBox

                Case "line"
                    Return ControlType.Line

                Case "ellipse"
                    Return ControlType.Ellipse

                Case "rectangle"
                    Return ControlType.Rectangle

                Case "report"
                    Return ControlType.Report

                Case "roundrectangle"
                    Return ControlType.RoundRectangle

                Case "tableblob"
                    Return ControlType.TableBlob

                Case "text"
                    Return ControlType.Text

                Case "datawindow"
                    Return ControlType.DataWindow
            End Select

            Return Nothing
        End Function

        Private _table As Table

        ''' <summary>
        ''' Created on first access and reused, so every caller shares the same Table instance bound
        ''' to this viewer.
        ''' </summary>
        Public ReadOnly Property Table As Table Implements IDataWindow.Table
            Get
                If _table Is Nothing Then _table = New Table(Me)

                Return _table
            End Get
        End Property

        Public Function GetItem(ai_row As Integer, as_columnName As String) As String Implements IDataWindow.GetItem
            ' Commits any value still being edited in the DataWindow's edit control, so the read
            ' returns what the user typed and not the last accepted value.
            io_dataWindowControl.AcceptText()

            Return io_dataWindowControl.GetItem(ai_row, as_columnName)
        End Function

        Public Function SetItem(ai_row As Integer, as_columnName As String, as_value As String) As Long Implements IDataWindow.SetItem
            Return io_dataWindowControl.SetItem(ai_row, as_columnName, as_value)
        End Function

        Public Function GetItemDate(ai_row As Integer, ash_column As Short) As Date Implements IDataWindow.GetItemDate
            Return io_dataWindowControl.GetItemDate(ai_row, ash_column)
        End Function

        Public Function GetItemDate(ai_row As Integer, as_column As String) As Date Implements IDataWindow.GetItemDate
            Return io_dataWindowControl.GetItemDate(ai_row, as_column)
        End Function

        Public Function GetItemDecimal(ai_row As Integer, ash_column As Short) As Decimal Implements IDataWindow.GetItemDecimal
            Return io_dataWindowControl.GetItemDecimal(ai_row, ash_column)
        End Function

        Public Function GetItemDecimal(ai_row As Integer, as_column As String) As Decimal Implements IDataWindow.GetItemDecimal
            Return io_dataWindowControl.GetItemDecimal(ai_row, as_column)
        End Function

        Public Function GetItemDateTime(ai_row As Integer, ash_column As Short) As DateTime Implements IDataWindow.GetItemDateTime
            Return io_dataWindowControl.GetItemDateTime(ai_row, ash_column)
        End Function

        Public Function GetItemDateTime(ai_row As Integer, as_column As String) As DateTime Implements IDataWindow.GetItemDateTime
            Return io_dataWindowControl.GetItemDateTime(ai_row, as_column)
        End Function

        Public Function GetItemTime(ai_row As Integer, ash_column As Short) As DateTime Implements IDataWindow.GetItemTime
            Return io_dataWindowControl.GetItemTime(ai_row, ash_column)
        End Function

        Public Function GetItemTime(ai_row As Integer, as_column As String) As DateTime Implements IDataWindow.GetItemTime
            Return io_dataWindowControl.GetItemTime(ai_row, as_column)
        End Function

        Private Sub io_dataWindowControl_BeginRetrieve(sender As Object, e As BeginRetrieveEventArgs) Handles io_dataWindowControl.BeginRetrieve

        End Sub

#Region "Forward DataWindowControl's events through this control"
        ''' <summary>
        ''' The Click from the inner control is sent through this viewer's OnClick, so the
        ''' ClickedBefore cancel step applies to clicks on the grid itself.
        ''' </summary>
        Private Sub io_dataWindowControl_Click(sender As Object, e As EventArgs) Handles io_dataWindowControl.Click
            Try
                OnClick(New EventArgs())
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_DoubleClick(sender As Object, e As EventArgs) Handles io_dataWindowControl.DoubleClick
            Try
                OnDoubleClick(New EventArgs())
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_DrillDown(sender As Object, e As EventArgs) Handles io_dataWindowControl.DrillDown
            Try
                ' Passes False so the drill-down the inner control has just reported is not handed
                ' back to its own OnDrillDown; only this viewer's DrillDown event is raised.
                OnDrillDown(False)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_EndRetrieve(sender As Object, e As EndRetrieveEventArgs) Handles io_dataWindowControl.EndRetrieve
            Try
                ' Handler exceptions are caught here and passed to ExceptionManager rather than
                ' propagating back into the DataWindowControl's event dispatch.
                RaiseEvent EndRetrieve(sender, e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_FailedRetrieve(sender As Object, e As System.IO.ErrorEventArgs) Handles io_dataWindowControl.FailedRetrieve
            Try
                RaiseEvent FailedRetrieve(sender, e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_ItemChanged(sender As Object, e As ItemChangedEventArgs) Handles io_dataWindowControl.ItemChanged
            Try
                RaiseEvent ItemChanged(sender, e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_ItemFocusChanged(sender As Object, e As ItemFocusChangedEventArgs) Handles io_dataWindowControl.ItemFocusChanged
            Try
                RaiseEvent ItemFocusChanged(sender, e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_KeyDown(sender As Object, e As KeyEventArgs) Handles io_dataWindowControl.KeyDown
            Try
                ' Key events are sent through this control's own On methods, so subscribers to the
                ' viewer's KeyDown, KeyPress and KeyUp see keys pressed inside the grid.
                OnKeyDown(e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_KeyPress(sender As Object, e As KeyPressEventArgs) Handles io_dataWindowControl.KeyPress
            Try
                OnKeyPress(e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_KeyUp(sender As Object, e As KeyEventArgs) Handles io_dataWindowControl.KeyUp
            Try
                OnKeyUp(e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub io_dataWindowControl_RowFocusChanged(sender As Object, e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles io_dataWindowControl.RowFocusChanged
            Try
                OnRowFocusChanged(e)
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try
        End Sub

#End Region

        Public Function AddSelectCriteria(as_column As String, as_value As String, ao_searchType As CriteriaMatchType) As Long Implements IDataWindow.AddSelectCriteria
            Return DataWindowControl.AddSelectCriteria(as_column, as_value, ao_searchType)
        End Function

        Public Function AddSelectCriteria(as_whereClause As String) As Long Implements IDataWindow.AddSelectCriteria
            Return DataWindowControl.AddSelectCriteria(as_whereClause)
        End Function

        Public Function AddSelectCriteria(ao_whereClause As WhereClause) As Long Implements IDataWindow.AddSelectCriteria
            Return DataWindowControl.AddSelectCriteria(ao_whereClause)
        End Function

        Public Function ResetOriginalSqlSelectCriteria() As Long Implements IDataWindow.ResetOriginalSqlSelectCriteria
            Return DataWindowControl.ResetOriginalSqlSelectCriteria()
        End Function

        Public Sub SetRetrievalArgs(ParamArray ao_retArgs() As Object) Implements IDataWindow.SetRetrievalArgs
            ' The ParamArray and array overloads both end in the same SetRetrievalArgsByArray call
            ' on the inner control.
            DataWindowControl.SetRetrievalArgsByArray(ao_retArgs)
        End Sub

        Public Sub SetRetrievalArgsByArray(ao_retArgs() As Object) Implements IDataWindow.SetRetrievalArgsByArray
            DataWindowControl.SetRetrievalArgsByArray(ao_retArgs)
        End Sub

        Public Function GetRetrievalArgs() As Object() Implements IDataWindow.GetRetrievalArgs
            ' Returns a fresh array copy of the inner control's argument collection, so changing
            ' it does not change the stored arguments.
            Return DataWindowControl.GetRetrievalArguments.ToArray
        End Function

        Public Overridable Function RetrieveArgsByArray(ao_retArgs() As Object) As Integer Implements IDataWindow.RetrieveArgsByArray
            Return DataWindowControl.RetrieveArgsByArray(ao_retArgs)
        End Function

        Public Function Retrieve(ParamArray values() As Object) As Integer Implements IDataWindow.Retrieve
            Return DataWindowControl.Retrieve(values)
        End Function

        Public ReadOnly Property DrillDownService As DrillDownService
            Get
                Return io_dataWindowControl.DrillDownService()
            End Get
        End Property

        Public ReadOnly Property Syntax As String Implements IDataWindow.Syntax
            Get
                Return DataWindowControl.Syntax
            End Get
        End Property

        Public Function Create(syntax As String) As Integer Implements IDataWindow.Create
            Return DataWindowControl.Create(syntax)
        End Function

        Public Function DeleteRow(rowNumber As Integer) As Integer Implements IDataWindow.DeleteRow
            Return DataWindowControl.DeleteRow(rowNumber)
        End Function

        Public ReadOnly Property DataWindowControl As DataWindowControl Implements IDataWindow.DataWindowControl
            Get
                Return io_dataWindowControl
            End Get
        End Property

        ''' <summary>
        ''' Kept out of debugger variable windows, so inspecting the viewer does not read through to
        ''' the inner control.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property StylesEnabled As Boolean
            Get
                Return io_dataWindowControl.StylesEnabled
            End Get
            Set(ByVal value As Boolean)
                io_dataWindowControl.StylesEnabled = value
            End Set
        End Property

        Public Overridable Function InsertRow() As Integer
            ' Passes row 0 to the overridable overload, so a subclass that overrides
            ' InsertRow(Integer) also catches this call.
            Return InsertRow(0)
        End Function

        Public Overridable Function InsertRow(ai_rowNumber As Integer) As Integer Implements IDataWindow.InsertRow
            Return io_dataWindowControl._InsertRow(ai_rowNumber)
        End Function

        Public Sub SetRedrawOff() Implements IDataWindow.SetRedrawOff
            io_dataWindowControl.SetRedrawOff
        End Sub

        Public Sub SetRedrawOn() Implements IDataWindow.SetRedrawOn
            io_dataWindowControl.SetRedrawOn
        End Sub

        Public Function IsItemNull(ai_row As Integer, as_columnName As String) As Boolean Implements IDataWindow.IsItemNull
            Return io_dataWindowControl.IsItemNull(ai_row, as_columnName)
        End Function

        ''' <summary>
        ''' Reads the DataStore currently held by the inner control; the result depends on what
        ''' SetDataStore last attached.
        ''' </summary>
        Public Function GetDataStore() As Global.WeldaVan.DataWindow.DataStore Implements IDataWindow.GetDataStore
            Return io_dataWindowControl.GetDataStore
        End Function

        ''' <summary>Shows the DataStore's own rows (shared data).</summary>
        Public Sub SetDataStore(ao_report As Global.WeldaVan.DataWindow.DataStore)
            ' Shares data by default; use the two-argument overload with False to choose
            ' otherwise.
            SetDataStore(ao_report, True)
        End Sub

        Public Sub SetDataStore(ao_report As Global.WeldaVan.DataWindow.DataStore, shareData As Boolean) Implements IDataWindow.SetDataStore
            ' Marshals onto the UI thread because the inner DataWindowControl is a window that
            ' must be changed from the thread that created it.
            If InvokeRequired Then
                Invoke(Sub() SetDataStore(ao_report, shareData))

                Exit Sub
            End If

            io_dataWindowControl.SetDataStore(ao_report, shareData)
        End Sub

        Public ReadOnly Property CurrentRow As Integer Implements IDataWindow.CurrentRow
            Get
                Return io_dataWindowControl.CurrentRow
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return io_dataWindowControl.RowCount
            End Get
        End Property

        Public Sub SelectRow(ai_rowNumber As Integer, ab_select As Boolean) Implements IDataWindow.SelectRow
            io_dataWindowControl.SelectRow(ai_rowNumber, ab_select)
        End Sub

        ''' <summary>
        ''' The inner control's Boolean result is only stored locally; callers cannot see whether
        ''' the text was accepted.
        ''' </summary>
        Public Sub AcceptText() Implements IDataWindow.AcceptText
            Dim ret As Boolean

            ret = io_dataWindowControl.AcceptText()
        End Sub

        Public Property DrillDownEnabled As Boolean Implements IDataWindow.DrillDownEnabled
            Get
                Return io_dataWindowControl.DrillDownEnabled
            End Get
            Set(ByVal value As Boolean)
                io_dataWindowControl.DrillDownEnabled = value
            End Set
        End Property

        Public Function GetReadonly() As Boolean Implements IDataWindow.GetReadonly
            Return io_dataWindowControl.GetReadOnly
        End Function

        Public Sub SetReadOnly(value As Boolean) Implements IDataWindow.SetReadOnly
            io_dataWindowControl.SetReadOnly(value)
        End Sub

        Public Function ShowEditColumns() As Long Implements IDataWindow.ShowEditColumns
            Return io_dataWindowControl.ShowEditColumns()
        End Function

        Public Function HideEditColumns() As Long Implements IDataWindow.HideEditColumns
            Return io_dataWindowControl.HideEditColumns()
        End Function

        ''' <summary>
        ''' Returns -2 in design mode or when no inner control exists; otherwise returns whatever
        ''' the inner control's Save returns.
        ''' </summary>
        Public Function Save() As Integer
            If Not Me.DesignMode Then
                If io_dataWindowControl IsNot Nothing Then
                    Return DataWindowControl.Save
                End If
            End If

            Return -2
        End Function

        Public Function Save(autoCommit As Boolean) As Integer
            If Not Me.DesignMode Then
                If io_dataWindowControl IsNot Nothing Then
                    Return DataWindowControl.Save(autoCommit)
                End If
            End If

            Return -2
        End Function

        ''' <summary>
        ''' Alias that forwards to AllowFullRowSelect. The attributes keep it out of IntelliSense
        ''' and out of designer-generated code, so only existing callers reach it.
        ''' </summary>
        <Obsolete("Use the property AllowFullRowSelect")>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property AllowFullRownSelect As Boolean
            Get
                Return AllowFullRowSelect
            End Get
            Set(value As Boolean)
                AllowFullRowSelect = value
            End Set
        End Property

        Public Property AllowFullRowSelect As Boolean Implements IDataWindow.AllowFullRowSelect
            Get
                Return io_dataWindowControl.AllowFullRowSelect
            End Get
            Set(value As Boolean)
                io_dataWindowControl.AllowFullRowSelect = value
            End Set
        End Property

        Public Sub SetDrillDownService(ao_drillDownService As DrillDownService)
            io_dataWindowControl.SetDrillDownService(ao_drillDownService)
        End Sub

        ''' <summary>
        ''' Docks the new inner control to fill the viewer with automatic scroll bars. Always
        ''' returns 1; ResetReportViewer calls it once for each new inner control.
        ''' </summary>
        Private Function LoadDataWindowControl() As Long
            Me.Controls.Add(io_dataWindowControl)
            io_dataWindowControl.Dock = DockStyle.Fill
            io_dataWindowControl.ScrollBars = Sybase.DataWindow.DataWindowScrollBars.AutoHorizontalVertical

            Return 1
        End Function

        Public Overridable Function OnDrillDown() As Long Implements IDataWindow.OnDrillDown
            ' A direct call defaults to also triggering the inner control's own drill-down.
            Return OnDrillDown(True)
        End Function

        ''' <summary>
        ''' The argument is converted with CType, so any value convertible to Boolean is accepted.
        ''' DrillDown is raised with this viewer as sender whatever the argument, and the result is
        ''' always 1.
        ''' </summary>
        Public Overridable Function OnDrillDown(ib_raiseDataWindowEvent As Object) As Long Implements IDataWindow.OnDrillDown
            If CType(ib_raiseDataWindowEvent, Boolean) Then io_dataWindowControl.OnDrillDown()
            RaiseEvent DrillDown(Me, New EventArgs)

            Return 1
        End Function

        ''' <summary>
        ''' Changes the sender to this viewer, unlike the other forwarded events, so RowFocusChanged
        ''' subscribers receive the ReportViewer itself.
        ''' </summary>
        Protected Sub OnRowFocusChanged(e As Sybase.DataWindow.RowFocusChangedEventArgs)
            RaiseEvent RowFocusChanged(Me, e)
        End Sub
    End Class
End Namespace
