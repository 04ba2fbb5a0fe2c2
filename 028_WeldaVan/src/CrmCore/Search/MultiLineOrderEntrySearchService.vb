' Adds multi-line order entry to the product search dialog used when adding lines to a quote.
' Initialise builds the extra buttons and wires DataWindow events. Once the results DataWindow has
' been created and can take quantities, EnableMLOE makes the quantity, price and description
' columns editable. On OK or Add Items, AddItems reads every row with a positive quantity into a
' concurrent queue. A background task and a progress form both drain that queue, under one lock,
' into a single XML document passed to a stored procedure. Editable flags, the quote number and
' the report viewer are shared across these steps, and SetQuoteNo must be called before
' Initialise.
Imports System.Xml
Imports System.ComponentModel
Imports Sybase.DataWindow
Imports System.Drawing
Imports System.Threading
Imports System.Collections.Concurrent
Imports System.Threading.Tasks

Namespace CrmCore.Search
''' <summary>
''' The three GUIDs are the COM class, interface and event IDs, in the order ComClassAttribute takes
''' them.
''' </summary>
<Microsoft.VisualBasic.ComClass("9ADB59D6-691E-4BB8-AE2D-B00919B76D85", "9C78E8FE-FBC8-4D8D-BAC4-297F76AF9D0E", "284D48DB-6DCC-44DD-9202-3AEA11FCF6A3")>
Public Class MultiLineOrderEntrySearchService
    Inherits WeldaVan.UI.CRM.Search.SearchService

    Private ReadOnly LOG_SECTION As String = Configuration.FileLogger.GetLogSectionClass()

    ''' <summary>
    ''' Column names looked up in the search report; a report without the quantity column cannot use
    ''' multi-line entry.
    ''' </summary>
    Private Const MLOE_QTY_COLNAME As String = "quotelne_qty"
    Private Const MLOE_PRICE_COLNAME As String = "quotelne_price"
    Private Const MLOE_DESC_COLNAME As String = "proditem_proddesc"
    Private Const MLOE_EXTDESC_COLNAME As String = "proditem_memo"
    ''' <summary>
    ''' Key in a column's Tag string, read through GetTags, that fixes where the quantity column
    ''' appears.
    ''' </summary>
    Private Const MLOE_COLPOSTAGNAME As String = "default_position"
    Private Const QOE_TABSEQTAGNAME As String = "tabsequence"
    Private Const QOE_COLPOSSETTING As String = "_qoe_colposition"
    Private Const QOE_COLWIDTHSETTING As String = "_qoe_colwidth"

    Private WithEvents btnAddDescriptionOnlyItem As New WeldaVan.UI.Forms.Button, _
        btnAddItems As New WeldaVan.UI.Forms.Button, _
        chkMultiLineEntry As New WeldaVan.UI.Forms.CheckBox, _
        btnCopyQtys As New WeldaVan.UI.Forms.Button

    Private _client As New WeldaVan.UI.Notifications.Client

    ' Multi-line Order Entry fields
    Private _mloeUIConfigured As Boolean
    Private _standardUIConfigured As Boolean
    ''' <summary>
    ''' These three flags are assigned only in EnableMLOE and only to True. AddItems and
    ''' _AddItemsToQuote_New read them to decide which values go into each queued line.
    ''' </summary>
    Private _editableDescriptions As Boolean = False
    Private _editableExtDescriptions As Boolean = False
    Private _editablePrices As Boolean = False
    ''' <summary>
    ''' Passed as the global retrieval argument in InitialiseMLOE, so it must be set before
    ''' Initialise runs.
    ''' </summary>
    Private _quoteNo As Integer
    Private _detail As New WeldaVan.UI.CRM.Detail.ProditemForSearchDetail
    Private _mloeTabItem As New WeldaVan.UI.CRM.Detail.ProductsSpecialPricingTabItem
    ''' <summary>
    ''' Reset to False on every InitialiseMLOE and set once HandleDwCreated has run. Until it is
    ''' True, the checkbox handler neither enables the mode nor saves the preference.
    ''' </summary>
    Private _dwCreated As Boolean
    ''' <summary>
    ''' True while the grid is in multi-line mode; DwRowFocusChanged only forwards quantities while
    ''' it is set.
    ''' </summary>
    Private _mloeEnabled As Boolean

    Public Sub SetQuoteNo(quoteNo As Integer)
        Me._quoteNo = quoteNo
    End Sub

    Public Function IsEnabled() As Boolean
        Return chkMultiLineEntry.Checked
    End Function

    ''' <summary>
    ''' Runs on every Initialise. It builds the checkbox and button panel only the first time, and
    ''' reattaches the DataWindow handlers each time. Removing before adding keeps one subscription
    ''' per handler when the dialog is initialised again.
    ''' </summary>
    Private Sub InitialiseMLOE(searchDialog As WeldaVan.UI.CRM.Search.ReportDialog)
        Dim searchType As WeldaVan.UI.CRM.Search.Controls.SearchType = searchDialog.GetSearchControl.GetSelectedSearchType
        _dwCreated = False
        searchDialog.GetSearchControl.SetGlobalArgs(New Object() {_quoteNo})
        searchDialog.SetDetail(_detail)

        If searchType IsNot Nothing Then
            _mloeEnabled = False

            Dim rv As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()

            If rv IsNot Nothing Then
                If _mloeUIConfigured Then
                    RemoveHandler rv.DataWindowControl.DataWindowCreated, AddressOf HandleDwCreated
                    RemoveHandler rv.DataWindowControl.EditChanged, AddressOf DwItemChanged
                    RemoveHandler rv.DataWindowControl.RowFocusChanged, AddressOf DwRowFocusChanged
                    RemoveHandler rv.DataWindowControl.Click, AddressOf DwClicked
                    RemoveHandler rv.DataWindowControl.DrillDown, AddressOf DwDrillDown
                Else
                    'Button text replacement
                    chkMultiLineEntry.Text = "Enable Multi-Line Entry"
                    ' Fixed size for the checkbox in place of AutoSize, so the flow panel lays it
                    ' out at a known width.
                    chkMultiLineEntry.AutoSize = False
                    chkMultiLineEntry.Width = 140
                    chkMultiLineEntry.Height = 20
                    btnAddItems.Text = "Add Items"
                    btnAddItems.Margin = Padding.Empty
                    btnAddItems.UseVisualStyleBackColor = True
                    btnCopyQtys.Text = "Copy Quantities"
                    btnCopyQtys.Margin = Padding.Empty
                    btnCopyQtys.UseVisualStyleBackColor = True

                    'Container panel
                    Dim pnlContainerQoeButtons As New Panel()
                    ' A 30-pixel right margin separates the button panel from the checkbox that
                    ' follows it in the flow panel.
                    pnlContainerQoeButtons.Margin = New Padding(pnlContainerQoeButtons.Margin.Left, pnlContainerQoeButtons.Margin.Top, 30, pnlContainerQoeButtons.Margin.Bottom)
                    pnlContainerQoeButtons.Padding = Padding.Empty
                    pnlContainerQoeButtons.Width = 200
                    pnlContainerQoeButtons.Height = btnAddItems.PreferredSize.Height - 1

                    'Shoehorn buttons into containing panel
                    pnlContainerQoeButtons.Controls.Add(btnAddItems)
                    ' Both buttons sit in one 200-pixel panel. Moving Add Items to x=115 leaves
                    ' Copy Quantities at the left, widened by 30 pixels.
                    pnlContainerQoeButtons.Controls.Add(btnCopyQtys)

                    'Adjust control positioning
                    btnAddItems.Location = New Point(115, btnAddItems.Location.Y)
                    btnCopyQtys.Width += 30

                    ShowHideMloeButtons(False)

                    'If last used preference was MLOE then set initial state
                    Using profile As New AppProfile(app.SharedInstance)
                        ' Setting Checked here raises CheckedChanged. Because _dwCreated was just
                        ' reset to False, that handler does nothing, and HandleDwCreated applies
                        ' the mode once the grid exists.
                        If profile.GetProfileSetting("Multilineorderentry\settings", "Enabled", "0") = "1" Then
                            chkMultiLineEntry.Checked = True
                        End If
                    End Using

                    'Add our MLOE button
                    searchDialog.flpButtons.Controls.Add(pnlContainerQoeButtons)
                    searchDialog.flpButtons.Controls.Add(chkMultiLineEntry)
                    _mloeUIConfigured = True
                End If

                ' DrillDown and Click stay attached whether or not the mode is on. EditChanged and
                ' RowFocusChanged feed live quantities to the special pricing tab.
                AddHandler rv.DataWindowControl.DataWindowCreated, AddressOf HandleDwCreated
                AddHandler rv.DataWindowControl.EditChanged, AddressOf DwItemChanged
                AddHandler rv.DataWindowControl.RowFocusChanged, AddressOf DwRowFocusChanged
                AddHandler rv.DataWindowControl.Click, AddressOf DwClicked
                AddHandler rv.DataWindowControl.DrillDown, AddressOf DwDrillDown
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hidden from COM so that only the shown members are exposed through the COM interface.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overrides Sub Initialise(searchDialog As WeldaVan.UI.CRM.Search.ReportDialog)
        Try
            ' Set before MyBase.Initialise so the base search logic sees this compatibility name.
            searchDialog.CompatibilityName = "w_response_select_proditem_forquote"

            MyBase.Initialise(searchDialog)

            InitialiseMLOE(searchDialog)

            ' Standard UI
            If Not _standardUIConfigured Then
                ' Done once per instance. The select-buttons panel is cleared and then holds only
                ' the Description Only button.
                _standardUIConfigured = True

                'Add new buttons
                btnAddDescriptionOnlyItem.Text = "Description Only"
                btnAddDescriptionOnlyItem.Margin = New Padding(3, 0, 3, 0)
                btnAddDescriptionOnlyItem.Width = 120
                btnAddDescriptionOnlyItem.UseVisualStyleBackColor = True

                'Add into outer container pane
                searchDialog.flpSelectButtons.Controls.Clear()
                searchDialog.flpSelectButtons.Visible = True
                searchDialog.flpSelectButtons.Controls.Add(btnAddDescriptionOnlyItem)
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Add Items follows the mode. Copy Quantities also needs at least one copyqty column. Because
    ''' VB's And does not short-circuit, GetCopyColumns is evaluated even when hiding.
    ''' </summary>
    Private Sub ShowHideMloeButtons(show As Boolean)
        btnAddItems.Enabled = show
        btnCopyQtys.Enabled = show And GetCopyColumns().Length > 0
    End Sub

    ''' <summary>
    ''' Returns control names that start with "copyqty", ignoring case. It returns an empty array
    ''' when the DataWindow was neither created nor built from syntax, so no copy columns are
    ''' offered.
    ''' </summary>
    Private Function GetCopyColumns() As String()
        Dim rv As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()
        Dim dwControl As WeldaVan.UI.DataWindow.DataWindowControl = rv.DataWindowControl

        If dwControl.Created = False And dwControl.CreatedFromSyntax = False Then
            Return New String() {}
        End If

        Dim columns As String() = dwControl.GetControls()

        Return (From x In columns Where LCase(x).StartsWith("copyqty")).ToArray()
    End Function

    ''' <summary>
    ''' Same case-insensitive "copyqty" prefix match as GetCopyColumns, but over column and compute
    ''' objects, returning the objects so the selection form can show them.
    ''' </summary>
    Private Function GetCopyColumnObjects() As List(Of WeldaVan.DataWindow.BaseDataWindowChild)
        Dim copyColumnObjects As New List(Of WeldaVan.DataWindow.BaseDataWindowChild)
        Dim dwControl As WeldaVan.UI.DataWindow.DataWindowControl = GetReportViewer().DataWindowControl
        Dim columnObjects As Dictionary(Of String, WeldaVan.DataWindow.BaseDataWindowChild) = dwControl.GetControlObjects(WeldaVan.DataWindow.ControlType.Column Or WeldaVan.DataWindow.ControlType.Compute)

        For Each columnName As KeyValuePair(Of String, WeldaVan.DataWindow.BaseDataWindowChild) In (From x In columnObjects Where LCase(x.Key).StartsWith("copyqty"))
            copyColumnObjects.Add(columnName.Value)
        Next

        Return copyColumnObjects
    End Function

    ''' <summary>
    ''' Clicking a detail-band cell whose tag names a copyqtycolumn copies that column's value into
    ''' the row's quantity. For example, a cell tagged copyqtycolumn=copy_001 sets quotelne_qty from
    ''' copy_001 on the clicked row.
    ''' </summary>
    Private Sub DwClicked(sender As Object, e As EventArgs)
        Try
            Dim dwControl As WeldaVan.UI.DataWindow.DataWindowControl = GetReportViewer().DataWindowControl
            Dim obj As ObjectAtPointer = dwControl.ObjectUnderMouse
            Dim objName As String = obj.Gob.Name
            Dim rowNo As Integer = obj.RowNumber

            ' Clicks outside a real row, for example on empty space below the last row, carry a
            ' row number outside 1..RowCount and are ignored.
            If rowNo < 1 OrElse rowNo > dwControl.RowCount Then
                Exit Sub
            End If

            If obj.Band.Type <> BandType.Detail Then
                Exit Sub
            End If

            If LCase(objName) = "datawindow" Then
                Exit Sub
            End If

            Dim dwControlObjects As Dictionary(Of String, WeldaVan.DataWindow.BaseDataWindowChild) = dwControl.GetControlObjects(WeldaVan.DataWindow.ControlType.Column Or WeldaVan.DataWindow.ControlType.Compute)
            Dim dwObj As WeldaVan.DataWindow.BaseDataWindowChild = dwControlObjects(objName)
            Dim copyQtyColumnName As String = WeldaVan.UI.DataWindow.TooltipTagService.GetTagValue(dwControl.GetTooltipTagService.GetTags(dwObj), "copyqtycolumn")
            ' The copy only happens when the tag value is non-blank and names a control that
            ' actually exists in the DataWindow.
            If Trim(copyQtyColumnName) <> "" AndAlso dwControl.GetControls().Contains(copyQtyColumnName) Then
                dwControl.SetItem(rowNo, MLOE_QTY_COLNAME, dwControl.GetItem(rowNo, copyQtyColumnName))
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fires the additem.before event with the quote number, product reference and whether the add
    ''' came from multi-line entry. It returns False when a handler set cancel to "1".
    ''' </summary>
    Private Function TriggerEventAddItemBefore(prodref As String, fromMloe As Boolean) As Boolean
        Return TriggerEvent("additem.before", True,
            New Dictionary(Of String, String) From {{"quoteno", _quoteNo}, {"prodref", prodref}, {"mloe", fromMloe.ToString}})
    End Function

    ''' <summary>
    ''' The returned cancel flag is not used here, so drilling down proceeds whatever the handler
    ''' answers.
    ''' </summary>
    Private Sub DwDrillDown(sender As Object, e As EventArgs)
        Dim rv As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()
        If rv IsNot Nothing Then
            Dim prodRef As String = rv.GetItem(rv.CurrentRow, "proditem_prodref")
            TriggerEventAddItemBefore(prodRef, False)
        End If
    End Sub

    ''' <summary>
    ''' EditChanged fires while the user types, so the pricing tab sees each numeric intermediate
    ''' value. Non-numeric text such as "1." followed by a letter is simply not forwarded.
    ''' </summary>
    Private Sub DwItemChanged(sender As Object, e As Sybase.DataWindow.EditChangedEventArgs)
        Try
            If e.ColumnName = MLOE_QTY_COLNAME And IsNumeric(e.Data) Then
                NotifyQtyChanged(CDec(e.Data))
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When focus moves to another row in multi-line mode, the pricing tab is told that row's
    ''' current quantity.
    ''' </summary>
    Private Sub DwRowFocusChanged(sender As Object, e As RowFocusChangedEventArgs)
        Try
            If _mloeEnabled AndAlso GetReportViewer.CurrentRow > 0 Then
                Dim qty As String = GetReportViewer().GetItem(GetReportViewer.CurrentRow, MLOE_QTY_COLNAME)

                If IsNumeric(qty) Then
                    NotifyQtyChanged(CDec(qty))
                End If
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The drill-down ObjectId is split into a one-character type and the rest as the id, so "P123"
    ''' becomes type "P" and id "123". An empty ObjectId would make Substring throw, and the
    ''' caller's handler would report it.
    ''' </summary>
    Private Sub NotifyQtyChanged(qty As Decimal)
        Dim drillDownValue As WeldaVan.UI.DataWindow.DrillDownService.DrillDownValue = GetReportViewer.DrillDownService.GetDrillDownValue(GetReportViewer.CurrentRow)
        If drillDownValue IsNot Nothing Then
            Dim type As String = drillDownValue.ObjectId.Substring(0, 1)
            Dim id As String = drillDownValue.ObjectId.Substring(1)

            Dim e As New WeldaVan.UI.CRM.Detail.ProductSpecialPricingQuantityChangedEventArgs(_quoteNo, type, id, qty)
            _mloeTabItem.OnMloeQuantityChanged(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Runs when the results DataWindow is built. It enables the mode at most once per
    ''' InitialiseMLOE, then detaches itself. When validation fails it exits before detaching, so it
    ''' runs again on the next creation.
    ''' </summary>
    Private Sub HandleDwCreated(sender As Object, e As DataWindowCreatedEventArgs)
        Try
            If Not ValidateIfReportCanDoMloe() Then
                Exit Sub
            End If

            Dim rv As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()

            If Not _dwCreated Then
                _dwCreated = True
                If chkMultiLineEntry.Checked AndAlso rv IsNot Nothing Then
                    EnableMLOE(rv)
                End If
            End If

            RemoveHandler rv.DataWindowControl.DataWindowCreated, AddressOf HandleDwCreated
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the two report-based search type controls give a viewer; any other selected search type
    ''' yields Nothing.
    ''' </summary>
    Private Function GetReportViewer() As WeldaVan.UI.DataWindow.ReportViewer
        ' HACK
        Dim searchType As WeldaVan.UI.CRM.Search.Controls.SearchType = MyBase.Dialog.GetSearchControl.GetSelectedSearchType()
        Dim searchTypeControl As WeldaVan.UI.CRM.Search.Controls.SearchTypeControl = searchType.GetSearchTypeControl(True)

        If TypeOf searchTypeControl Is WeldaVan.UI.CRM.Search.Controls.BasicReportSearchTypeControl Then
            Return DirectCast(searchTypeControl, WeldaVan.UI.CRM.Search.Controls.BasicReportSearchTypeControl).GetResultsReportViewer()
        ElseIf TypeOf searchTypeControl Is WeldaVan.UI.CRM.Search.Controls.ReportWithArgsSearchTypeControl Then
            Return DirectCast(searchTypeControl, WeldaVan.UI.CRM.Search.Controls.ReportWithArgsSearchTypeControl).GetResultsReportViewer()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' One queued quote line, built by AddItems from a grid row and written out by
    ''' _AddItemsToQuote_New.
    ''' </summary>
    Private Class ItemToAdd
        Public Property ProdRef As String
        Public Property Qty As Decimal
        Public Property Price As Decimal
        Public Property Description As String
        Public Property ExtendedDescrition As String
    End Class

    Private Event ItemsAddedToQueue As EventHandler
    ''' <summary>
    ''' Concurrent because AddItems enqueues on the UI thread while _AddItemsToQuote may drain it on
    ''' a thread-pool thread.
    ''' </summary>
    Private _itemsToAdd As New ConcurrentQueue(Of ItemToAdd)

    ''' <summary>
    ''' Cancel still flushes the queue: raising the event starts a background drain, and the
    ''' progress form runs another. Each dequeued item is written by only one of them.
    ''' </summary>
    Public Overrides Sub OnCancelClicked(e As CancelEventArgs)
        OnItemAddedToQueue()
        Dim progressForm As New WeldaVan.UI.Forms.ProgressForm
        progressForm.SetAction(Sub(obj)
                                   _AddItemsToQuote()
                               End Sub, "Preparing quote", Nothing)
        ' Shown modally, so the dialog does not carry on until the progress form's action returns.
        progressForm.ShowDialog(WeldaVan.UI.Config.ParentForm)
    End Sub

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overrides Sub OnOkClicked(e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnOkClicked(e)

            ' In multi-line mode the dialog result is set to Cancel, so the caller does not also
            ' treat a single selected row as a product to add. All rows with quantities are queued
            ' and written instead.
            If chkMultiLineEntry.Checked Then
                e.Cancel = True
                Dialog.DialogResult = DialogResult.Cancel
                ' AddItems raises ItemsAddedToQueue, starting a background drain, before the
                ' progress form runs its own drain. The SyncLock makes the two run one after the
                ' other.
                AddItems()
                Dim progressForm As New WeldaVan.UI.Forms.ProgressForm
                progressForm.SetAction(Sub(obj)
                                           _AddItemsToQuote()
                                       End Sub, "Adding items to quote", Nothing)
                progressForm.ShowDialog(WeldaVan.UI.Config.ParentForm)
            Else
                Dim reportViewer As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()

                If reportViewer Is Nothing Then
                    Exit Sub
                End If

                Dim prodRef As String = reportViewer.GetItem(reportViewer.CurrentRow, "proditem_prodref")
                ' In single-selection mode a cancelling additem.before handler keeps the dialog
                ' open by cancelling the OK.
                If Not TriggerEventAddItemBefore(prodRef, False) Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    'Special pricing stuff
    Private Function TriggerEvent(eventId As String, cancellable As Boolean, props As Dictionary(Of String, String)) As Boolean
        ' The message is filled and the event processed only when the event ID is registered with
        ' the host. The cancel flag is read from the message under the dialog's full name plus
        ' ".cancel" either way, and only the value "1" counts as cancelled. Non-cancellable calls
        ' always return True.
        Dim m As New XmlApi.EventMessage
        m.ClearData()
        Dim fullId = "w_sheet_list_proditem_forquote." & eventId
        If UI.CrmHostForm.Instance.GetEventManager.IsRegisteredEvent(fullId) Then
            m.SetEventID(fullId)
            Dialog.PopulateEventDetails()
            For Each sp In props
                m.SetDataString(fullId & "." & sp.Key, sp.Value)
            Next
            UI.CrmHostForm.Instance.GetEventManager.ProcessEvent(fullId)
        End If
        If cancellable Then
            Return Not (m.GetDataValueString(Dialog.FullName & ".cancel") = "1")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Ignored until the grid exists. After that, each toggle applies or removes the mode and
    ''' stores "1" or "0" as the preference read back in InitialiseMLOE.
    ''' </summary>
    Private Sub chkMultiLineEntry_CheckedChanged(sender As Object, e As EventArgs) Handles chkMultiLineEntry.CheckedChanged
        Try
            If _dwCreated Then
                Dim rv As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()
                If chkMultiLineEntry.Checked Then
                    EnableMLOE(rv)
                Else
                    DisableMLOE(rv)
                End If
                Using profile As New AppProfile(app.SharedInstance)
                    profile.SetProfileSetting("Multilineorderentry\settings", "Enabled", If(chkMultiLineEntry.Checked, "1", "0"))
                End Using
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also enables or disables the checkbox as a side effect, so the user can only turn the mode
    ''' on for reports with a suitable quantity column.
    ''' </summary>
    Private Function ValidateIfReportCanDoMloe() As Boolean
        App.SharedInstance.GetLogger.WriteLine("ValidateIfReportCanDoMloe", LOG_SECTION)

        ' Check if the report contains a quantity column
        If GetReportViewer().GetControls().Contains(MLOE_QTY_COLNAME) Then
            ' Check the qty column is not a text column
            Dim reportType As String = LCase(GetReportViewer().Describe(MLOE_QTY_COLNAME & ".type"))
            ' Describe returns the object type. A compute or column passes; anything else, such as
            ' a text object with the same name, fails.
            App.SharedInstance.GetLogger.WriteLine("Type: " & reportType, LOG_SECTION)

            If reportType = "compute" Or reportType = "column" Then
                chkMultiLineEntry.Enabled = True
                Return True
            Else
                chkMultiLineEntry.Enabled = False
                Return False
            End If
        Else
            chkMultiLineEntry.Enabled = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Parses a Tag string of semicolon-separated key=value pairs. Keys are trimmed and
    ''' lower-cased, values are trimmed, and pairs without "=" are skipped. For example,
    ''' "Default_Position = 3; x" gives {"default_position": "3"}. Only the part after the first "="
    ''' is kept, and a repeated key makes Dictionary.Add throw.
    ''' </summary>
    Private Function GetTags(tag As String) As Dictionary(Of String, String)
        Dim tags As New Dictionary(Of String, String)
        Dim parts As String() = Split(tag, ";")
        For Each t In (From x In parts Where Trim(x) <> "")
            Dim l() As String = Split(t, "=")
            If l.Count >= 2 Then
                tags.Add(LCase(Trim(l(0))), Trim(l(1)))
            End If
        Next
        Return tags
    End Function

    'This is for mapping columns to column names VERY specific to QOE
    Private Function GetQtyColumnPosition(reportViewer As WeldaVan.UI.DataWindow.ReportViewer) As Integer
        ' Get a default position
        Dim colTag As String = reportViewer.GetControlObject(Of WeldaVan.DataWindow.DWColumn)(MLOE_QTY_COLNAME).Tag
        ' Returns a 1-based position among visible columns ordered by X. A positive
        ' default_position tag wins, for example "default_position=2" gives 2.
        Dim tags As Dictionary(Of String, String) = GetTags(colTag)
        Dim defaultPosition As String

        If Not tags.ContainsKey(MLOE_COLPOSTAGNAME) Then
            ' Assigning -1 to the String stores "-1". It is numeric but not positive, so the
            ' search below is used.
            defaultPosition = -1
        Else
            defaultPosition = tags(MLOE_COLPOSTAGNAME)
        End If

        ' Check for setting first
        If IsNumeric(defaultPosition) AndAlso CInt(defaultPosition) > 0 Then
            App.SharedInstance.GetLogger.WriteLine("Default Qty Position: " & defaultPosition, LOG_SECTION)

            Return CInt(defaultPosition)
        End If

        ' The fallback is the quantity column's own rank among visible columns by X. With visible
        ' columns at x=0, 100 and 200 and quantity at x=100, the result is 2. If quantity is
        ' hidden, the result is -1.
        Dim visibleColumns = (From col In reportViewer.GetControlObjects(WeldaVan.DataWindow.ControlType.Column)
                                    Where col.Value.Visible Order By col.Value.Location.X)

        App.SharedInstance.GetLogger.WriteLine("Items to check position on: " & visibleColumns.Count, LOG_SECTION)

        For i As Integer = 0 To visibleColumns.Count - 1
            App.SharedInstance.GetLogger.WriteLine("Checking item: " & visibleColumns(i).Key, LOG_SECTION)

            If visibleColumns(i).Key = MLOE_QTY_COLNAME Then
                App.SharedInstance.GetLogger.WriteLine("Found qty column: " & (i + 1), LOG_SECTION)

                Return i + 1
            End If
        Next

        App.SharedInstance.GetLogger.WriteLine("Did not find column, return -1", LOG_SECTION)

        Return -1
    End Function

    ''' <summary>
    ''' Walks the visible columns left to right, hiding and re-showing each. When the counter
    ''' reaches the quantity position, quantity (and, if prices are editable, price) are made
    ''' visible in that same pass. Tab sequences start at 10 and step by 10.
    ''' </summary>
    Private Sub ReOrderColumnsWithVisibleFields(reportViewer As WeldaVan.UI.DataWindow.ReportViewer)
        App.SharedInstance.GetLogger.WriteLine("ReOrderColumnsWithVisibleFields", LOG_SECTION)

        Dim qtyPosition As Integer = GetQtyColumnPosition(reportViewer)
        App.SharedInstance.GetLogger.WriteLine("qty position: " & qtyPosition, LOG_SECTION)

        Dim colCount As Integer = 0
        Dim qtyColAdded As Boolean = False
        Dim hideDesc As Boolean = Not _editableDescriptions
        Dim hideExtDesc As Boolean = Not _editableExtDescriptions
        Dim colTabPos As Integer = 10

        Dim visibleColumns = (From col In reportViewer.GetControlObjects(WeldaVan.DataWindow.ControlType.Column)
                                    Where col.Value.Visible Order By col.Value.Location.X)

        For Each c In visibleColumns
            App.SharedInstance.GetLogger.WriteLine("column: " & c.Key, LOG_SECTION)

            colCount += 1
            c.Value.Visible = False

            'Add inserted column first on its own
            Select Case colCount
                ' qtyColAdded is always False here, so Not gives -1 (all bits set) and the And
                ' leaves qtyPosition unchanged. The case therefore matches when colCount equals
                ' qtyPosition. With a position of -1 it never matches.
                Case qtyPosition And Not qtyColAdded
                    Dim qtyColumn As WeldaVan.DataWindow.DWColumn = reportViewer.GetControlObject(Of WeldaVan.DataWindow.DWColumn)(MLOE_QTY_COLNAME)
                    qtyColumn.TabSequence = colTabPos
                    App.SharedInstance.GetLogger.WriteLine("Qty Tab Sequence: " & colTabPos, LOG_SECTION)
                    colTabPos += 10
                    qtyColumn.Visible = True

                    ' Price goes directly after quantity in tab order. For example, quantity at 10
                    ' gives price 20, and the next editable description 30.
                    If _editablePrices AndAlso reportViewer.GetControls.Contains(MLOE_PRICE_COLNAME) Then
                        Dim priceColumn As WeldaVan.DataWindow.DWColumn = reportViewer.GetControlObject(Of WeldaVan.DataWindow.DWColumn)(MLOE_PRICE_COLNAME)
                        priceColumn.TabSequence = colTabPos
                        App.SharedInstance.GetLogger.WriteLine("Price Tab Sequence: " & colTabPos, LOG_SECTION)
                        colTabPos += 10
                        priceColumn.Visible = True
                    End If
                ' The If yields colCount when this is an editable description column, which makes
                ' the case match. Otherwise it yields 0, which a counter starting at 1 never
                ' equals. Because the first matching Case wins, a description at the quantity
                ' position gets no tab sequence.
                Case If(c.Key = MLOE_DESC_COLNAME And Not hideDesc, colCount, 0)
                    Dim descColumn As WeldaVan.DataWindow.DWColumn = reportViewer.GetControlObject(Of WeldaVan.DataWindow.DWColumn)(MLOE_DESC_COLNAME)
                    App.SharedInstance.GetLogger.WriteLine("Desc Tab Sequence: " & colTabPos, LOG_SECTION)
                    descColumn.TabSequence = colTabPos
                    colTabPos += 10
                ' Same matching trick as the description case, for the extended description
                ' column.
                Case If(c.Key = MLOE_EXTDESC_COLNAME And Not hideExtDesc, colCount, 0)
                    Dim extDescColumn As WeldaVan.DataWindow.DWColumn = reportViewer.GetControlObject(Of WeldaVan.DataWindow.DWColumn)(MLOE_EXTDESC_COLNAME)
                    App.SharedInstance.GetLogger.WriteLine("Extended Desc Tab Sequence: " & colTabPos, LOG_SECTION)
                    extDescColumn.TabSequence = colTabPos
                    colTabPos += 10
            End Select

            c.Value.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' In multi-line mode, Enter moves to the next row rather than drilling down, so quantities can
    ''' be keyed down the grid.
    ''' </summary>
    Private Sub ReportViewerKeyPress(sender As Object, e As KeyPressEventArgs)
        Dim rv As WeldaVan.UI.DataWindow.ReportViewer = CType(sender, WeldaVan.UI.DataWindow.ReportViewer)

        If e.KeyChar = Convert.ToChar(Keys.Enter) Then
            e.Handled = True

            rv.SelectRow(rv.CurrentRow + 1, True)
        End If
    End Sub

    ''' <summary>
    ''' Buttons are shown and _mloeEnabled set before validation. Key handling, option reading and
    ''' column layout only happen for a report that passes.
    ''' </summary>
    Private Sub EnableMLOE(reportViewer As WeldaVan.UI.DataWindow.ReportViewer)
        App.SharedInstance.GetLogger.WriteLine("Enable MLOE", LOG_SECTION)

        reportViewer.DataWindowControl.DrillDownOnEnterKeyPress = False
        ShowHideMloeButtons(True)

        _mloeEnabled = True

        ' Check if report can do MLOE
        If ValidateIfReportCanDoMloe() Then
            ' Removing first keeps a single KeyPress subscription however many times the mode is
            ' enabled.
            RemoveHandler reportViewer.KeyPress, AddressOf ReportViewerKeyPress
            AddHandler reportViewer.KeyPress, AddressOf ReportViewerKeyPress

            ' Check allowed to enter descriptions
            Dim editableDescriptions As String = app.SharedInstance.GetPsSystem().GetSystemOption("mloe editable descriptions")
            App.SharedInstance.GetLogger.WriteLine("mloe editable descriptions: " & editableDescriptions, LOG_SECTION)

            If editableDescriptions = "1" OrElse editableDescriptions = "3" Then
                _editableDescriptions = True
            End If

            If editableDescriptions = "2" OrElse editableDescriptions = "3" Then
                _editableExtDescriptions = True
            End If

            ' Check allowed to enter prices
            editableDescriptions = app.SharedInstance.GetPsSystem().GetSystemOption("mloe editable prices")
            ' Reuses the same variable for the "mloe editable prices" option, where only "1"
            ' allows price entry.
            App.SharedInstance.GetLogger.WriteLine("mloe editable prices" & editableDescriptions, LOG_SECTION)

            If editableDescriptions = "1" Then
                _editablePrices = True
            End If

            ReOrderColumnsWithVisibleFields(reportViewer)
        End If
    End Sub

    ''' <summary>
    ''' Restores Enter-to-drill-down. Quantity and price are hidden through Modify, and the
    ''' description columns get tab sequence 0, which DataWindows treat as not editable.
    ''' </summary>
    Private Sub DisableMLOE(reportViewer As WeldaVan.UI.DataWindow.ReportViewer)
        reportViewer.DataWindowControl.DrillDownOnEnterKeyPress = True
        RemoveHandler reportViewer.KeyPress, AddressOf ReportViewerKeyPress

        App.SharedInstance.GetLogger.WriteLine("DisableMLOE", LOG_SECTION)
        _mloeEnabled = False
        ShowHideMloeButtons(False)

        If GetReportViewer().GetControls().Contains(MLOE_QTY_COLNAME) Then
            reportViewer.Modify(MLOE_QTY_COLNAME & ".Visible=0")
        End If

        If GetReportViewer().GetControls().Contains(MLOE_PRICE_COLNAME) Then
            reportViewer.Modify(MLOE_PRICE_COLNAME & ".Visible=0")
        End If

        If GetReportViewer().GetControls().Contains(MLOE_DESC_COLNAME) Then
            reportViewer.Modify(MLOE_DESC_COLNAME & ".TabSequence=0")
        End If

        If GetReportViewer().GetControls().Contains(MLOE_EXTDESC_COLNAME) Then
            reportViewer.Modify(MLOE_EXTDESC_COLNAME & ".TabSequence=0")
        End If
    End Sub

    Protected Sub OnItemAddedToQueue()
        RaiseEvent ItemsAddedToQueue(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Writes the queue on a thread-pool task. The continuation runs only on failure, and it is
    ''' scheduled on the UI synchronization context so the error handler runs on the UI thread.
    ''' </summary>
    Private Sub HandleItemAddedToQueue(sender As System.Object, e As System.EventArgs) Handles Me.ItemsAddedToQueue
        Try
            Task.Run(AddressOf _AddItemsToQuote).ContinueWith(Sub(t) WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(t.Exception.GetBaseException()), CancellationToken.None, TaskContinuationOptions.OnlyOnFaulted, TaskScheduler.FromCurrentSynchronizationContext())
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drains everything queued into one XML document and makes a single stored procedure call with
    ''' the quote number. For example, ProdRef "A1" with Qty 2.5 and Price 0 gives
    ''' &lt;addlines&gt;&lt;line&gt;&lt;prodref&gt;A1&lt;/prodref&gt;&lt;qty&gt;2.5&lt;/qty&gt;&lt;/line&gt;&lt;/addlines&gt;.
    ''' An empty queue still makes the call, with an empty addlines element.
    ''' </summary>
    Private Sub _AddItemsToQuote_New()
        Dim itemToAdd As ItemToAdd = Nothing
        Dim result As Integer = 0

        ' The lock serialises the background drain and the progress-form drain, so their lines
        ' reach the database in separate calls rather than interleaving.
        SyncLock _itemsToAdd
            Dim doc As New XmlDocument
            Dim rootNode As XmlNode = doc.AppendChild(doc.CreateElement("addlines"))
            Dim lineNode As XmlNode = Nothing

            Do While _itemsToAdd.TryDequeue(itemToAdd)
                result += 1
                lineNode = rootNode.AppendChild(doc.CreateElement("line"))
                lineNode.AppendChild(doc.CreateElement("prodref")).InnerText = itemToAdd.ProdRef

                ' A price of 0 means none was entered, so the element is left out.
                If itemToAdd.Price > 0 Then
                    lineNode.AppendChild(doc.CreateElement("price")).InnerText = itemToAdd.Price.ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If

                If _editableDescriptions Then
                    Dim description As String = itemToAdd.Description

                    If Not String.IsNullOrEmpty(description) Then
                        lineNode.AppendChild(doc.CreateElement("desc")).InnerText = description
                    End If
                End If

                ' Unlike desc, extendeddesc is written whenever extended descriptions are
                ' editable, even when the value is empty.
                If _editableExtDescriptions Then
                    Dim extendedDescrition As String = itemToAdd.ExtendedDescrition
                    lineNode.AppendChild(doc.CreateElement("extendeddesc")).InnerText = extendedDescrition
                End If

                ' Invariant culture keeps "." as the decimal separator in the XML, whatever the
                ' user's locale.
                lineNode.AppendChild(doc.CreateElement("qty")).InnerText = itemToAdd.Qty.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Loop

            Dim sql As String = "CALL dba.api_business_quotehdr_addlines(?, ?)"
            App.SharedInstance.GetConnectionFactory().GetConnectionManager.ExecuteScalar(sql, _quoteNo, doc.OuterXml)
        End SyncLock
    End Sub

    Private Sub _AddItemsToQuote()
        _AddItemsToQuote_New()
    End Sub

    ''' <summary>
    ''' Turns grid rows into queued lines. Quantity "3" is queued; "0" and "-1" are skipped
    ''' silently; blank is skipped; "abc" is reported and skipped. Rows with an empty product
    ''' reference are reported and skipped.
    ''' </summary>
    Private Sub AddItems()
        Dim reportViewer As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()

        If reportViewer Is Nothing Then
            Exit Sub
        End If

        For i As Integer = 1 To reportViewer.RowCount
            Dim prodRef As String = reportViewer.GetItem(i, "proditem_prodref")

            If String.IsNullOrEmpty(prodRef) Then
                MessageBox.Show("Invalid or unknown product reference on line " & i.ToString() & ". This entry will be ignored, please check the custom search report.", WeldaVan.UI.Config.ApplicationTitle)

                Continue For

            End If

            Dim qty As String = reportViewer.GetItem(i, MLOE_QTY_COLNAME)

            If IsNumeric(qty) Then
                If Not (CDec(qty) > 0) Then
                    Continue For
                End If
            Else
                If Trim(qty) = "" Then
                    Continue For
                Else
                    MessageBox.Show("Unable to add the product " & prodRef & " because the quantity '" & qty & "' is not valid.", WeldaVan.UI.Config.ApplicationTitle, MessageBoxButtons.OK)

                    Continue For
                End If
            End If

            Dim newItem As New ItemToAdd

            newItem.ProdRef = prodRef
            newItem.Qty = CDec(qty)

            If _editableDescriptions Then
                Dim description As String = reportViewer.GetItem(i, MLOE_DESC_COLNAME)

                If description.Length > 0 Then
                    newItem.Description = description
                End If
            End If

            If _editableExtDescriptions Then
                Dim extendedDescrition As String = reportViewer.GetItem(i, MLOE_EXTDESC_COLNAME)
                newItem.ExtendedDescrition = extendedDescrition
            End If

            ' A price is taken only when the column exists, the cell is not null, and the value is
            ' numeric and positive. Otherwise Price stays 0 and the server chooses it.
            If reportViewer.DataWindowControl.GetControls().Contains(MLOE_PRICE_COLNAME) AndAlso Not reportViewer.IsItemNull(i, MLOE_PRICE_COLNAME) Then
                Dim price As String = reportViewer.GetItem(i, MLOE_PRICE_COLNAME)

                If IsNumeric(price) AndAlso CDec(price) > 0 Then
                    newItem.Price = CDec(price)
                End If
            End If

            ' Each line passes through additem.before, with mloe set to True, before it is queued.
            ' A cancelling handler drops just that row.
            If TriggerEventAddItemBefore(prodRef, True) Then
                _itemsToAdd.Enqueue(newItem)
            End If
        Next

        ' Raised once after the loop, even if no rows were queued.
        OnItemAddedToQueue()
    End Sub

    ''' <summary>
    ''' Per-row alternative to AddItems that builds, validates and saves each quote line through the
    ''' XmlApi objects, with before and after events around each save.
    ''' </summary>
    Private Sub AddItems_old()
        Dim reportViewer As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()

        If reportViewer Is Nothing Then
            Exit Sub
        End If

        reportViewer.AcceptText()

        Dim result As Integer = 0

        Using newQuote As New XmlApi.QuoteLine(App.SharedInstance)
            For i As Integer = 1 To reportViewer.RowCount
                Dim prodRef As String = reportViewer.GetItem(i, "proditem_prodref")

                If String.IsNullOrEmpty(prodRef) Then
                    MessageBox.Show("Invalid or unknown product reference on line " & i.ToString() & ". This entry will be ignored, please check the custom search report.", WeldaVan.UI.Config.ApplicationTitle)
                    Continue For
                End If

                Dim qty As String = reportViewer.GetItem(i, MLOE_QTY_COLNAME)

                If IsNumeric(qty) Then
                    If Not (CDec(qty) > 0) Then
                        Continue For
                    End If
                Else
                    If Trim(qty) = "" Then
                        Continue For
                    Else
                        MessageBox.Show("Unable to add the product " & prodRef & " because the quantity '" & qty & "' is not valid.", WeldaVan.UI.Config.ApplicationTitle, MessageBoxButtons.OK)
                        Continue For
                    End If
                End If

                ' Create the line now
                newQuote.NewRecord()
                ' Each line is built in row 1 of the QuoteLine object. Defaults come from the
                ' quote and product, then the grid's quantity, price and descriptions override
                ' them.
                newQuote.SetItemNumber(1, "quotelne_quoteno", _quoteNo)
                newQuote.SetItem(1, "quotelne_cn_ref", prodRef)

                If Not (newQuote.CalculateDefaults(1) = 1) Then
                    MessageBox.Show("Failed to set defaults for product '" & prodRef & "'. This entry will be ignored, please check the product details.", WeldaVan.UI.Config.ApplicationTitle)

                    Continue For

                End If

                newQuote.SetItemQuantity(1, "quotelne_qty", qty, Enumerations.QuantityFormatStyle.Standard, Enumerations.RoundingStyle.Nearest)
                newQuote.CalculatePrice(1)
                newQuote.CalculateDiscount(1)

                If reportViewer.DataWindowControl.GetControls().Contains(MLOE_PRICE_COLNAME) AndAlso Not reportViewer.IsItemNull(i, MLOE_PRICE_COLNAME) Then
                    Dim price As String = reportViewer.GetItem(i, MLOE_PRICE_COLNAME)

                    ' Only positive numeric grid prices override the calculated price.
                    If IsNumeric(price) AndAlso CDec(price) > 0 Then
                        ' Set the price properly
                        newQuote.SetItemCurrency(i, MLOE_PRICE_COLNAME, price)
                    End If
                End If

                Dim quotehdr_opco As String

                Using ph As New XmlApi.Quote(App.SharedInstance)
                    ph.Load(_quoteNo)
                    quotehdr_opco = ph.GetItem(1, "quotehdr_opco_code")
                End Using

                Using prodItem As New XmlApi.ProductItem(App.SharedInstance)
                    prodItem.Load(quotehdr_opco, prodRef)

                    Dim errmsg As String() = {}

                    ' Validate the quote line
                    If newQuote.Validate(errmsg, False) = -1 Then
                        ' When validation returns -1 and the superseded warning option is "1", the
                        ' supersede chain is followed to its end, and the user is asked whether to
                        ' replace the product.
                        If reportViewer.GetDataStore().GetAppObject().GetPsSystem().GetSystemOption("warn adding superseded product") = "1" Then
                            Dim proceedWithSupersede As Boolean = True
                            Dim originalProdRef = prodRef
                            Dim listOfPickedProducts As New List(Of String)
                            Dim strSupersededBy = ""
                            listOfPickedProducts.Add(originalProdRef)

                            ' The visited list stops cycles. For A superseded by B, B by C, and C
                            ' by B, the loop visits A, B and C, stops when B repeats, and offers
                            ' C.
                            While (proceedWithSupersede)
                                prodItem.ClearData()
                                prodItem.Load(quotehdr_opco, originalProdRef)
                                strSupersededBy = prodItem.GetItem(1, "proditem_defaultsupersededby")

                                If String.IsNullOrEmpty(strSupersededBy) Then
                                    strSupersededBy = ""
                                End If

                                If Len(strSupersededBy) > 0 Then

                                    For Each name As String In listOfPickedProducts
                                        If name = strSupersededBy Then
                                            proceedWithSupersede = False
                                        End If
                                    Next

                                    If proceedWithSupersede Then
                                        originalProdRef = strSupersededBy
                                        listOfPickedProducts.Add(originalProdRef)
                                    End If
                                Else
                                    proceedWithSupersede = False
                                End If
                            End While

                            ' Only Yes sets result to 1, which revalidates with the replace flag
                            ' True. No or Cancel leave result as it was.
                            If MessageBox.Show("Product " & prodRef & " has been superseded by product " & originalProdRef & "." & vbCrLf & vbCrLf & "Do you want to replace it?", WeldaVan.UI.Config.ApplicationTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = DialogResult.Yes Then
                                result = 1
                            End If
                        Else
                            result = 1
                        End If

                        If result = 1 Then
                            result = newQuote.Validate(errmsg, True)
                        ElseIf result = 3 Then
                            Continue For
                        End If

                    End If

                    ' -2 from validation means the line cannot be fixed automatically, and the row
                    ' is skipped with the validation messages shown.
                    If result = -2 Then
                        MessageBox.Show("Unable to automatically validate product " & prodRef & ". This entry will be ignored, please check the superseded product settings." & vbCrLf & String.Join(", ", errmsg), WeldaVan.UI.Config.ApplicationTitle)
                        Continue For
                    End If

                End Using

                If _editableDescriptions Then
                    Dim description As String = reportViewer.GetItem(i, MLOE_DESC_COLNAME)

                    If description.Length > 0 Then
                        newQuote.SetItem(1, "quotelne_desc", description)
                    End If
                End If

                If _editableExtDescriptions Then
                    Dim extendedDescrition As String = reportViewer.GetItem(i, MLOE_EXTDESC_COLNAME)
                    newQuote.SetItem(1, "quotelne_qtlnmemo", extendedDescrition)
                End If

                'VERY EXPENSIVE CALL
                Dim qtyDecimal As Integer = CInt(newQuote.GetItem(1, "quotelne_qtydecimal"))

                ' The quantity must fit an Integer once scaled by its decimal places. With 2
                ' decimals the limit is 2147483647 / 100 = 21474836.47, so 30000000 is rejected.
                If CDbl(CDec(qty)) > (Integer.MaxValue / (10 ^ qtyDecimal)) Then
                    MessageBox.Show("Quantity too large for product " & prodRef & ". This entry will be ignored, please choose a smaller quantity Or try using the standard quote line entry window.", WeldaVan.UI.Config.ApplicationTitle)
                ElseIf TriggerEvent("createquoteline.before", True,
                            New Dictionary(Of String, String) From {{"quoteno", _quoteNo}, {"quoteline.xml", newQuote.GetXml}}) Then
                    ' The line is saved only if createquoteline.before is not cancelled. A Save
                    ' result below 1 is reported, while success fires createquoteline.after with
                    ' the new line ID.
                    Dim errorCode As Integer = newQuote.Save(True)
                    If errorCode < 1 Then
                        MessageBox.Show("A problem occurred adding product '" & prodRef & "'. This entry will be ignored, please check the product details.", WeldaVan.UI.Config.ApplicationTitle)
                    Else
                        TriggerEvent("createquoteline.after", False,
                            New Dictionary(Of String, String) From {{"quoteno", _quoteNo},
                            {"lineid", newQuote.GetItem(1, "quotelne_lineid")},
                            {"quoteline.xml", newQuote.GetXml}})
                    End If
                End If
            Next
        End Using
    End Sub

    Private Sub btnAddItems_Click(sender As Object, e As EventArgs) Handles btnAddItems.Click
        ' Disabling the button blocks repeat clicks while items are queued and the report is
        ' re-retrieved.
        If btnAddItems.Enabled Then
            btnAddItems.Enabled = False

            Try
                AddItems()

                Dim reportViewer As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()
                If reportViewer IsNot Nothing Then
                    reportViewer.Retrieve()
                End If
            Catch ex As Exception
                WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Finally
                ' Re-enabled one second later on the UI thread, whether or not adding failed.
                Task.Delay(1000).ContinueWith(Sub(t) btnAddItems.Enabled = True, TaskScheduler.FromCurrentSynchronizationContext())
            End Try
        End If
    End Sub

    Private Sub btnCopyQtys_Click(sender As Object, e As EventArgs) Handles btnCopyQtys.Click
        Try
            'Get a list of columns we need to view...
            'Check tags (set tag Copyqtycolumn=copy_001 on qty_001)
            Dim form As New SelectCopyColumnForm
            form.SetColumns(GetReportViewer.DataWindowControl, GetCopyColumnObjects)

            If form.ShowDialog(WeldaVan.UI.Config.ParentForm) = DialogResult.OK Then
                Dim rv As WeldaVan.UI.DataWindow.ReportViewer = GetReportViewer()
                Dim copyColName As String = form.SelectedColumnName

                ' Overwrites the quantity on every row with the chosen copy column's value,
                ' including blank or zero values, which AddItems then skips.
                For i As Integer = 1 To rv.RowCount
                    rv.SetItem(i, MLOE_QTY_COLNAME, rv.GetItem(i, copyColName))
                Next
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the drill-down selection to the single ID "**DESCRIPTION**" of type proditem, then
    ''' closes the dialog with OK so that selection is what the dialog ends with.
    ''' </summary>
    Private Sub btnAddDescriptionOnlyItem_Click(sender As Object, e As EventArgs) Handles btnAddDescriptionOnlyItem.Click
        Try
            Dim df As WeldaVan.UI.CRM.Search.SearchFormDrilldown = CType(GetReportViewer.DataWindowControl.DrillDownService, WeldaVan.UI.CRM.Search.SearchFormDrilldown)

            df.SelectedIDs = New List(Of String) From {"**DESCRIPTION**"}
            df.SelectedType = "proditem"
            Dialog.DialogResult = DialogResult.OK
            Dialog.Close()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
End Namespace
