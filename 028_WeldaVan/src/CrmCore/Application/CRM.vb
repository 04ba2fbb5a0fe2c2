' Tracks the host's MDI child windows and links them to embedded .NET frames, and exposes a COM
' interface through which the host reports selection, zoom and account state. Initialise
' subclasses the main window and its MDI client. Each child then gets a nested Window object, held
' in a shared dictionary keyed by native handle, created on MDI creation or frame notification and
' dropped on destruction. Actions travel as "type:action" strings: ProcessAction handles some of
' them here. The rest are stored in shared slots and a custom message is sent to the host handle,
' and the host reads the slots back through GetLastAction and GetLastActionType. Window commands
' such as print, export and refresh go to the window's SearchControl frame when one exists;
' otherwise they go out as host messages.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports WeldaVan.Core
Imports WeldaVan.CrmCore.Sheets
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.UI
Imports WeldaVan.UI.CRM
Imports WeldaVan.UI.Native
Imports WeldaVan.UI.CRM.Controls
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.CRM.Search.Controls
Imports WeldaVan.UI.Enumerations
Imports WeldaVan.UI.CRM.Search.Interfaces

Namespace CrmCore.Application

''' <summary>
''' ClassInterfaceType.None generates no class interface, so COM callers reach only the members of
''' _CRM. The Guid attribute reads ClassId, so the registered class identity follows that constant.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
<Guid(CRM.ClassId)> _
Public NotInheritable Class CRM
    Implements _CRM
    ''' <summary>
    ''' ClassId supplies the class Guid above; changing it changes the identity that existing COM
    ''' registrations point to.
    ''' </summary>
    Public Const ClassId As String = "53210ae1-07d5-4189-8ea3-a2edb8800cca"
    Public Const InterfaceId As String = "0cb0eeb3-2156-4eca-9f45-87ce732b5193"
    Public Const EventsId As String = "85cfd300-9e09-4233-85ae-2ef550ab0149"

    ''' <summary>
    ''' Message numbers sent to the host handle through SendMessage and PostMessage. Close has no
    ''' explicit value, so it takes the next number after DoAction: &amp;H402 + 1 = &amp;H403.
    ''' </summary>
    Friend Enum AppMessage
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        PBM_CUSTOM = &H3FF
        DoAction = &H402
        Close
    End Enum

    Friend Delegate Sub WindowOpenedEventHandler(window As Window)
    Friend Delegate Sub WindowClosedEventHandler(window As Window)
    ''' <summary>
    ''' handled is ByRef so a subscriber can mark the request consumed; the flag flows back out
    ''' through _mdiFrameNative_NextRequested to the native wrapper.
    ''' </summary>
    Friend Delegate Sub WindowNavigationRequestedEventHandler(window As Window, direction As Integer, ByRef handled As Boolean)

    ''' <summary>
    ''' Subclasses one MDI child's native handle to watch its text, icon and activation messages,
    ''' and caches its tab page, title bar, detail and embedded .NET frames. PBClassName, set from
    ''' COM, decides which kind of sheet the window is.
    ''' </summary>
    Friend Class Window
        Inherits System.Windows.Forms.NativeWindow
        Implements IDisposable
        ''' <summary>
        ''' Stops PopulateBreadcrumbs from filling the title bar twice; Detail_AncestorLoaded clears
        ''' it so a newly loaded ancestor is shown.
        ''' </summary>
        Private _breadcrumbLoaded As Boolean = False
        Private _text As String
        Private _icon As Image

        Private _tabElement As RadPageViewStripItem
        Private _tabPage As RadPageViewPage
        Private _allowDuplicate As Boolean = False
        Private _allowClose As Boolean = True
        Private _detail As IDetail

        Private _selected As Boolean = False
        Private _pbClassName As String
        Private _hasClosed As Boolean = False

        ''' <summary>
        ''' Weak references keep the window from holding frames alive after they are gone. Dead or
        ''' disposed entries are pruned only in SetZoom; other readers skip them.
        ''' </summary>
        Private _embeddedFrames As New List(Of WeakReference(Of CrmDotNetFrame))
        Private _titleBar As WeldaVan.UI.CRM.Controls.TitleBarControl

        Public Event WindowActivated(sender As Window, handle As IntPtr)
        Public Event TextChanged As EventHandler
        Public Event IconChanged As EventHandler

        ''' <summary>
        ''' The setter is private so that only WndProc updates the text, and every change raises
        ''' TextChanged through OnTextChanged.
        ''' </summary>
        Public Property Text As String
            Get
                Return _text
            End Get
            Private Set(value As String)
                _text = value
                OnTextChanged(EventArgs.Empty)
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as Text: the private setter raises IconChanged through OnIconChanged.
        ''' </summary>
        Public Property Icon As Image
            Get
                Return _icon
            End Get
            Private Set(value As Image)
                _icon = value
                OnIconChanged(EventArgs.Empty)
            End Set
        End Property
        Public ReadOnly Property TabElement As RadPageViewStripItem
            Get
                ' Resolved lazily and cached. The tab page's parent must be a RadPageView with a
                ' strip view element, or the casts throw. First throws if no strip item's Page is
                ' this tab page. SetTabPage does not clear the cache.
                If _tabPage IsNot Nothing AndAlso _tabElement Is Nothing Then
                    Dim tabstrip = DirectCast(DirectCast(Me.TabPage.Parent, RadPageView).ViewElement, RadPageViewStripElement)
                    _tabElement = tabstrip.Children(0).Children(0).Children.OfType(Of RadPageViewStripItem).First(Function(pvi) pvi.Page Is Me.TabPage)
                End If
                Return _tabElement
            End Get
        End Property
        Public ReadOnly Property TabPage As RadPageViewPage
            Get
                Return _tabPage
            End Get
        End Property
        Public ReadOnly Property AllowDuplicate As Boolean
            Get
                Return _allowDuplicate
            End Get
        End Property
        Public ReadOnly Property AllowClose As Boolean
            Get
                Return _allowClose
            End Get
        End Property
        Public ReadOnly Property IsDetail As Boolean
            Get
                ' Case-sensitive prefix test: "w_sheet_detail_x" counts, but "W_Sheet_Detail_x"
                ' does not. Compare the DotNet checks below, which lower-case the name and match
                ' anywhere in it.
                Return PBClassName IsNot Nothing AndAlso PBClassName.StartsWith("w_sheet_detail")
            End Get
        End Property
        Public ReadOnly Property PbDetail As BaseDetail
            Get
                ' Non-Nothing only when the detail given to SetDetail is a BaseDetail; HTML
                ' details come through Detail instead.
                Return TryCast(_detail, BaseDetail)
            End Get
        End Property
        Public ReadOnly Property Detail As IDetail
            Get
                ' Non-detail windows always yield Nothing here, even if SetDetail stored a value.
                If Not Me.IsDetail Then
                    Return Nothing
                End If
                ' When nothing is stored yet, the first frame whose live target is an
                ' HtmlDetailControl is found. Its Detail is cached. If no frame matches, the
                ' null-conditional gives Nothing, the If falls back to False, and the result stays
                ' Nothing so the next read searches again.
                If _detail Is Nothing AndAlso Me.EmbeddedFrames IsNot Nothing Then
                    Dim uctl As CrmDotNetFrame = Nothing
                    If If(Me.EmbeddedFrames.FirstOrDefault(Function(f)
                                                               Dim g As CrmDotNetFrame = Nothing
                                                               If f.TryGetTarget(g) Then
                                                                   Return TypeOf (g) Is HtmlDetailControl
                                                               End If
                                                               Return False
                                                           End Function)?.TryGetTarget(uctl), False) Then
                        _detail = DirectCast(uctl, HtmlDetailControl)?.Detail
                    End If
                End If
                Return _detail
            End Get
        End Property
        Public ReadOnly Property IsList As Boolean
            Get
                Return PBClassName IsNot Nothing AndAlso PBClassName.StartsWith("w_sheet_list")
            End Get
        End Property
        Public ReadOnly Property IsDotNetReport As Boolean
            Get
                ' Lower-cased substring match, so "W_SHEET_DOTNETREPORT_SALES" and
                ' "x_w_sheet_dotnetreport" both count.
                Return PBClassName IsNot Nothing AndAlso PBClassName.ToLower.Contains("w_sheet_dotnetreport")
            End Get
        End Property
        Public ReadOnly Property IsDotNetSearch As Boolean
            Get
                Return PBClassName IsNot Nothing AndAlso PBClassName.ToLower.Contains("w_sheet_dotnetsearch")
            End Get
        End Property
        Public ReadOnly Property IsDotNet As Boolean
            Get
                Return IsDotNetReport OrElse IsDotNetSearch
            End Get
        End Property
        Public Property IsSelected As Boolean
            Get
                Return _selected
            End Get
            Friend Set(value As Boolean)
                _selected = value
            End Set
        End Property
        Public Property PBClassName As String
            Get
                Return _pbClassName
            End Get
            Friend Set(value As String)
                _pbClassName = value
            End Set
        End Property
        Public Property HasClosed As Boolean
            Get
                Return _hasClosed
            End Get
            Friend Set(value As Boolean)
                _hasClosed = value
            End Set
        End Property
        Friend ReadOnly Property Id As String
            Get
                ' Handle in decimal followed by the class name. For example, handle 1234 with
                ' "w_sheet_list_x" gives "1234w_sheet_list_x", so a class name assigned later
                ' yields a new Id for the same handle.
                Return Me.Handle.ToString & Me.PBClassName
            End Get
        End Property
        Friend ReadOnly Property EmbeddedFrames As List(Of WeakReference(Of CrmDotNetFrame))
            Get
                Return _embeddedFrames
            End Get
        End Property
        Public Property TitleBar As WeldaVan.UI.CRM.Controls.TitleBarControl
            Get
                Return _titleBar
            End Get
            Set(value As WeldaVan.UI.CRM.Controls.TitleBarControl)
                _titleBar = value
                AddHandler _titleBar.DuplicateClicked, AddressOf TitleBar_DuplicateClicked
                AddHandler _titleBar.CloseAllClicked, AddressOf TitleBar_CloseAllClicked
                AddHandler _titleBar.CloseOtherClicked, AddressOf TitleBar_CloseOtherClicked
                _titleBar.SetAllowClose(Me.AllowClose)
                _titleBar.SetAllowDuplicate(Me.AllowDuplicate)
                PopulateBreadcrumbs()
            End Set
        End Property
        Public ReadOnly Property HtmlDetail As HtmlDetail
            Get
                ' Nothing for non-detail windows and for details that are not HtmlDetail.
                Return TryCast(Me.Detail, HtmlDetail)
            End Get
        End Property
        Public Sub New(handle As IntPtr)
            ' AssignHandle subclasses the native window so WndProc below sees its messages. Text
            ' and icon are read directly into the fields, so no change events fire during
            ' construction.
            AssignHandle(handle)
            _text = NativeMethods.GetWindowText(handle)
            _icon = NativeMethods.GetWindowIcon(handle)
        End Sub
        Private Sub PopulateBreadcrumbs()
            Try
                ' Runs only for a detail window with a BaseDetail, no breadcrumbs yet, and a title
                ' bar of the more specific UI.TitleBarControl type. Each of SetDetail, the
                ' TitleBar setter and AncestorLoaded calls it, so whichever arrives last does the
                ' work.
                If Me.IsDetail AndAlso Me.PbDetail IsNot Nothing AndAlso Not _breadcrumbLoaded AndAlso TypeOf (_titleBar) Is UI.TitleBarControl Then
                    Dim crmTitleBar = DirectCast(_titleBar, UI.TitleBarControl)
                    Dim ancestor = Me.PbDetail.GetAncestor()
                    ' The loaded flag is set only once an ancestor table exists, so a call made
                    ' before the ancestor loads is retried by a later one.
                    If (ancestor IsNot Nothing) AndAlso (ancestor.GetDataTable IsNot Nothing) Then
                        crmTitleBar.Populate(ancestor.GetDataTable)
                        _breadcrumbLoaded = True
                    End If
                End If
            Catch ex As Exception
                WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Public Sub Close()
            ' Windows that forbid closing ignore the request. Ctrl+W, Escape, CloseAllWindows and
            ' CloseOtherWindows all rely on this check or repeat it.
            If Me.AllowClose Then
                ' SendMessage with message 16 is synchronous, so this returns only after the child
                ' has processed it.
                NativeMethods.SendMessage(Handle, 16, IntPtr.Zero, IntPtr.Zero)
            End If
        End Sub
        Public Sub Refresh()
            ' Priority order: reload the SearchControl frame, else a detail refresh through
            ' ProcessAction, else the title bar's "refresh" button.
            Dim dotNetFrame = GetPrimaryDotNetControl()
            If dotNetFrame IsNot Nothing Then
                dotNetFrame.Reload()
            ElseIf Me.IsDetail Then
                ' ProcessAction acts on CRM.SelectedWindow, so this refreshes the selected
                ' window's detail rather than necessarily this one.
                CRM.ProcessAction("detail-event:ue_refresh")
            ElseIf TitleBar IsNot Nothing Then
                TitleBar.ClickButton("refresh")
            End If
        End Sub
        Public Sub Print()
            Dim dotNetFrame = GetPrimaryDotNetControl()
            If dotNetFrame Is Nothing Then
                ' The host receives the print request through the shared action slots and the
                ' DoAction message.
                CRM.DoAction("sendmessage", "pfc_print")
            Else
                dotNetFrame.Print()
            End If
        End Sub
        Public Sub PrintPreview()
            If GetPrimaryDotNetControl() Is Nothing Then
                CRM.DoAction("sendmessage", "pfc_printpreview")
            Else
                ' .NET frames offer no preview, so the user is told instead of the message being
                ' sent.
                MessageBox.Show("Print preview is not available for this window")
            End If
        End Sub
        Public Sub PageSetup()
            ' Always goes to the host, even for windows with a .NET frame.
            CRM.DoAction("sendmessage", "pfc_pagesetup")
        End Sub
        Public Sub Share()
            Dim outlookApp As New Office.Outlook
            ' Works from CRM.SelectedWindow, not Me, so the selected window's detail and text are
            ' what get shared.
            If CRM.SelectedWindow.IsDetail Then
                outlookApp.CreateShared(CRM.SelectedWindow.Detail.DetailName, CRM.SelectedWindow.Detail.ObjectId, CRM.SelectedWindow.Text, "")
            Else
                Dim cntrl = GetPrimaryDotNetControl()

                If Me.IsDotNetReport OrElse Me.IsDotNetSearch Then
                    ' GetPrimaryDotNetControl only returns a SearchControl or Nothing, so this
                    ' cast holds, and Nothing skips sharing.
                    Dim search = DirectCast(cntrl, SearchControl)
                    If search IsNot Nothing Then
                        outlookApp.CreateShared("Search", "", "Number of records: " & CRM.SelectedWindow.Text, search.GetSelectedSearchType().GetResultCount.ToString)
                    End If
                Else
                    ' Non-detail windows that are neither .NET report nor search are not handled
                    ' and raise an exception.
                    Throw New NotImplementedException
                End If
            End If
        End Sub
        Public Sub SendTo(type As Sybase.DataWindow.FileSaveAsType, application As Enumerations.SendToApplication)
            Dim dotNetFrame = GetPrimaryDotNetControl()
            If dotNetFrame Is Nothing Then
                Dim action As String
                ' On the host path only two formats have a host event: HTMLTable sends the
                ' displayed grid, Excel8 sends the data. Every other type throws
                ' NotSupportedException.
                Select Case type
                    Case Sybase.DataWindow.FileSaveAsType.HTMLTable
                        action = "ue_sendtoexcelasdisplay"
                    Case Sybase.DataWindow.FileSaveAsType.Excel8
                        action = "ue_sendtoexcelasdata"
                    Case Else
                        Throw New NotSupportedException()
                End Select
                CRM.DoAction("sendmessage", action)
            Else
                dotNetFrame.SendTo(Me.Text, type, Nothing)
            End If
        End Sub
        Public Sub SendTo(type As DwSaveAsType, application As Enumerations.SendToApplication)
            ' Converted first, so DwSaveAsType.XLSX becomes Excel8 and then "ue_sendtoexcelasdata"
            ' on the host path. CSV converts but then throws on the host path, while a .NET frame
            ' accepts it.
            SendTo(DwSaveAsTypeToSaveAsType(type), application)
        End Sub
        Public Sub Export(type As DwSaveAsType)
            Dim dotNetFrame = GetPrimaryDotNetControl()
            If dotNetFrame Is Nothing Then
                ' The DwSaveAsType value itself is passed as the action text, and the action type
                ' is "pfc_saveas".
                CRM.DoAction("pfc_saveas", type)
            Else
                Dim dwType As Sybase.DataWindow.FileSaveAsType
                ' Excel, Excel5 and any unlisted type fall to Case Else and export as Excel8, the
                ' same as Excel8 and XLSX.
                Select Case type
                    Case DwSaveAsType.Excel8, DwSaveAsType.XLSX
                        dwType = Sybase.DataWindow.FileSaveAsType.Excel8
                    Case DwSaveAsType.CSV
                        dwType = Sybase.DataWindow.FileSaveAsType.CSV
                    Case DwSaveAsType.HTMLTable
                        dwType = Sybase.DataWindow.FileSaveAsType.HTMLTable
                    Case DwSaveAsType.PDF
                        dwType = Sybase.DataWindow.FileSaveAsType.PDF
                    Case DwSaveAsType.Text
                        dwType = Sybase.DataWindow.FileSaveAsType.Text
                    Case DwSaveAsType.XML
                        dwType = Sybase.DataWindow.FileSaveAsType.XML
                    Case Else
                        dwType = Sybase.DataWindow.FileSaveAsType.Excel8
                End Select
                ' The file is titled from CRM.SelectedWindow.Text rather than this window's own
                ' Text.
                dotNetFrame.Export(CRM.SelectedWindow.Text, dwType, True)
            End If
        End Sub
        Private Function DwSaveAsTypeToSaveAsType(type As DwSaveAsType) As Sybase.DataWindow.FileSaveAsType
            ' All four Excel variants collapse to Excel8; unlisted types throw
            ' NotSupportedException.
            Select Case type
                Case DwSaveAsType.CSV : Return Sybase.DataWindow.FileSaveAsType.CSV
                Case DwSaveAsType.HTMLTable : Return Sybase.DataWindow.FileSaveAsType.HTMLTable
                Case DwSaveAsType.PDF : Return Sybase.DataWindow.FileSaveAsType.PDF
                Case DwSaveAsType.Text : Return Sybase.DataWindow.FileSaveAsType.Text
                Case DwSaveAsType.XML : Return Sybase.DataWindow.FileSaveAsType.XML
                Case DwSaveAsType.XLSX, DwSaveAsType.Excel, DwSaveAsType.Excel5, DwSaveAsType.Excel8 : Return Sybase.DataWindow.FileSaveAsType.Excel8
                Case Else
                    Throw New NotSupportedException()
            End Select
        End Function
        Private Function SaveAsTypeToDwType(type As Sybase.DataWindow.FileSaveAsType) As DwSaveAsType
            ' Excel8 maps back to XLSX, so Excel5 -> Excel8 -> XLSX does not return the starting
            ' value.
            Select Case type
                Case Sybase.DataWindow.FileSaveAsType.CSV : Return DwSaveAsType.CSV
                Case Sybase.DataWindow.FileSaveAsType.HTMLTable : Return DwSaveAsType.HTMLTable
                Case Sybase.DataWindow.FileSaveAsType.PDF : Return DwSaveAsType.PDF
                Case Sybase.DataWindow.FileSaveAsType.Text : Return DwSaveAsType.Text
                Case Sybase.DataWindow.FileSaveAsType.XML : Return DwSaveAsType.XML
                Case Sybase.DataWindow.FileSaveAsType.Excel8 : Return DwSaveAsType.XLSX
                Case Else
                    Throw New NotSupportedException()
            End Select
        End Function
        ''' <summary>
        ''' Returns the first live SearchControl among this window's frames. Dead references
        ''' are skipped. Nothing means callers use the legacy message path.
        ''' </summary>
        Friend Function GetPrimaryDotNetControl() As ICrmDotNetFrame
            ' IsDotNet is exactly IsDotNetReport OrElse IsDotNetSearch, so for every window that
            ' passes this test the inner test passes too.
            If Me.IsDotNet Then
                If Me.IsDotNetReport OrElse Me.IsDotNetSearch Then
                    For Each uctlRef In Me.EmbeddedFrames
                        Dim uctl As CrmDotNetFrame = Nothing
                        ' The TryGetTarget result is ignored. A dead reference leaves uctl as
                        ' Nothing, and TypeOf Nothing Is SearchControl is False, so the entry is
                        ' skipped.
                        uctlRef.TryGetTarget(uctl)
                        If TypeOf (uctl) Is SearchControl Then
                            Return uctl
                        End If
                    Next
                Else
                    Throw New NotImplementedException
                End If
            End If
            Return Nothing
        End Function
        Public Sub [Select]()
            ' The 546 request, carrying this window's handle, is sent to the MDI client between
            ' two 11 messages, the first with 0 and the second with 1. The RedrawWindow call that
            ' follows then repaints the client and all its children at once.
            NativeMethods.SendMessage(CRM.MdiFrameHandle, 11UI, IntPtr.Zero, IntPtr.Zero)
            NativeMethods.SendMessage(CRM.MdiFrameHandle, 546, Handle, IntPtr.Zero)
            NativeMethods.SendMessage(CRM.MdiFrameHandle, 11UI, New IntPtr(1), IntPtr.Zero)
            NativeMethods.RedrawWindow(CRM.MdiFrameHandle, IntPtr.Zero, IntPtr.Zero, NativeMethods.RedrawWindowFlags.Invalidate Or NativeMethods.RedrawWindowFlags.UpdateNow Or NativeMethods.RedrawWindowFlags.AllChildren)
        End Sub
        Friend Sub SetTabPage(tabPage As RadPageViewPage)
            ' Does not clear the cached _tabElement, so TabElement keeps the strip item found for
            ' an earlier page.
            _tabPage = tabPage
        End Sub
        Friend Sub SetAllowDuplicate(allow As Boolean)
            ' Stored even when no title bar exists yet; the TitleBar setter applies it later, so
            ' the call order does not matter.
            _allowDuplicate = allow
            If _titleBar IsNot Nothing Then
                _titleBar.SetAllowDuplicate(allow)
            End If
        End Sub
        Friend Sub SetAllowClose(allow As Boolean)
            _allowClose = allow
            If _titleBar IsNot Nothing Then
                _titleBar.SetAllowClose(allow)
            End If
        End Sub
        Friend Sub SetDetail(detail As IDetail)
            Try
                ' TypeOf Nothing Is BaseDetail is False, so passing Nothing takes the Else branch.
                If TypeOf (detail) Is BaseDetail Then
                    ' The handler is detached from the old BaseDetail before the field is
                    ' replaced, so the old detail no longer triggers this window's breadcrumbs.
                    If Me.PbDetail IsNot Nothing Then
                        RemoveHandler PbDetail.AncestorLoaded, AddressOf Detail_AncestorLoaded
                    End If

                    _detail = detail

                    If _detail IsNot Nothing Then
                        ' PopulateBreadcrumbs runs now in case the ancestor is already loaded;
                        ' otherwise AncestorLoaded triggers it later.
                        AddHandler PbDetail.AncestorLoaded, AddressOf Detail_AncestorLoaded
                        PopulateBreadcrumbs()
                    End If
                Else
                    _detail = detail
                End If
            Catch ex As Exception
                WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub
        Protected Overridable Sub OnTextChanged(e As EventArgs)
            RaiseEvent TextChanged(Me, e)
        End Sub
        Protected Overridable Sub OnIconChanged(e As EventArgs)
            RaiseEvent IconChanged(Me, e)
        End Sub
        ''' <summary>
        ''' These attributes let the Catch below receive AccessViolationException, which the runtime
        ''' otherwise does not deliver to managed handlers.
        ''' </summary>
        <System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions> _
        <System.Security.SecurityCritical> _
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            Try
                ' The base handler runs before this window reacts. An access violation there is
                ' reported with the message details and processing continues with the Select.
                MyBase.WndProc(m)
            Catch aex As AccessViolationException
                WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(New AccessViolationException("AccessViolationException processing window message: " & m.ToString & Environment.NewLine & "Original message: " & aex.Message, aex))
            End Try
            Select Case m.Msg
                Case 12
                    ' LParam is read as a string pointer and becomes the new Text, raising
                    ' TextChanged.
                    Me.Text = Marshal.PtrToStringAuto(m.LParam)
                Case 128
                    If m.LParam <> IntPtr.Zero Then
                        ' ToBitmap makes a separate Image, so the Icon wrapper can be disposed
                        ' when the Using block ends.
                        Using retIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(m.LParam)
                            Dim oldIcon As Image = _icon
                            Me.Icon = retIcon.ToBitmap
                            ' The previous Image is disposed after replacement, so IconChanged
                            ' subscribers must not keep using the old Icon value.
                            If oldIcon IsNot Nothing Then
                                oldIcon.Dispose()
                            End If
                            ' The Icon setter has already raised IconChanged, so subscribers get
                            ' it twice for each such message.
                            RaiseEvent IconChanged(Me, EventArgs.Empty)
                        End Using
                    End If
                Case 546
                    ' LParam carries the activated child's handle, which CRM.WindowActivated
                    ' compares with this window's own handle.
                    RaiseEvent WindowActivated(Me, m.LParam)
            End Select
        End Sub

#Region " IDisposable Support "
        Private disposedValue As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' The handle is released only on the disposing path; the AncestorLoaded
                    ' handler is detached either way.
                    ReleaseHandle()
                End If

                If Me.PbDetail IsNot Nothing Then
                    RemoveHandler PbDetail.AncestorLoaded, AddressOf Detail_AncestorLoaded
                End If
            End If
            disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public Overrides Function ToString() As String
            ' For example, "{Contacts [w_sheet_list_contacts]}".
            Return "{" & Me.Text & " [" & Me.PBClassName & "]}"
        End Function
        Private Sub Detail_AncestorLoaded(sender As Object, e As EventArgs)
            If Me.TitleBar IsNot Nothing Then
                ' BeginInvoke runs the reset and repopulate on the thread that owns the title bar.
                ' Without a title bar nothing happens here, and a TitleBar set later populates the
                ' breadcrumbs itself.
                Me.TitleBar.BeginInvoke(Sub()
                                            _breadcrumbLoaded = False
                                            PopulateBreadcrumbs()
                                        End Sub)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Id of the window last announced by OnWindowSelected; a repeat of the same Id raises no
    ''' WindowSelected.
    ''' </summary>
    Private Shared _lastSelectedWindowId As String

    Friend Shared Event WindowSelected As EventHandler
    Friend Shared Event ApplicationClosing As EventHandler
    Friend Shared Event WindowNavigationRequested As WindowNavigationRequestedEventHandler
    Friend Shared Event WindowOpened As WindowOpenedEventHandler
    Friend Shared Event WindowClosed As WindowClosedEventHandler
    Friend Shared Event AccountsConnectedChanged As EventHandler
    ''' <summary>
    ''' WithEvents lets the Handles clauses further down bind to these wrappers once Initialise
    ''' assigns them.
    ''' </summary>
    Private Shared WithEvents _crmNative As WeldaVan.CrmCore.Native.CrmNativeWindow
    Private Shared WithEvents _mdiFrameNative As WeldaVan.CrmCore.Native.MdiFrameNativeWindow
    Private Shared _CrmVersion As String
    Public Shared Property CrmVersion() As String
        Get
            Return _CrmVersion
        End Get
        Set(value As String)
            _CrmVersion = value
        End Set
    End Property
    Private Shared _handle As IntPtr
    Friend Shared ReadOnly Property Handle As IntPtr
        Get
            Return _handle
        End Get
    End Property
    Private Shared _mdiFrameHandle As IntPtr
    Friend Shared ReadOnly Property MdiFrameHandle As IntPtr
        Get
            Return _mdiFrameHandle
        End Get
    End Property
    ''' <summary>
    ''' Keyed by MDI child handle. GetOrCreateWindow locks it while adding. OpenWindows exposes the
    ''' live Values collection, so callers that close windows iterate a ToArray snapshot.
    ''' </summary>
    Private Shared _openWindows As New Dictionary(Of IntPtr, CRM.Window)
    Friend Shared ReadOnly Property OpenWindows As IEnumerable(Of CRM.Window)
        Get
            Return _openWindows.Values
        End Get
    End Property
    ''' <summary>
    ''' Set by both WindowActivated and SelectedWindowChanged, and may be Nothing when the activated
    ''' handle is not tracked.
    ''' </summary>
    Private Shared _selectedWindow As CRM.Window
    Friend Shared ReadOnly Property SelectedWindow As CRM.Window
        Get
            Return _selectedWindow
        End Get
    End Property
    Private Shared _accountsConnected As Boolean
    Friend Shared ReadOnly Property AccountsConnected As Boolean
        Get
            Return _accountsConnected
        End Get
    End Property
    ''' <summary>
    ''' Applied to each frame as HandleFrameNotify registers it, and replaced by SetZoom.
    ''' </summary>
    Private Shared _zoomPercentage As Integer = 100
    Friend Shared ReadOnly Property ZoomPercentage As Integer
        Get
            Return _zoomPercentage
        End Get
    End Property
    ''' <summary>
    ''' Cleared in ProcessAction's Finally, so a context set by the ribbon applies to one action
    ''' only.
    ''' </summary>
    Private Shared _LastActionContext As String
    Friend Shared Property LastActionContext As String
        Get
            Return _LastActionContext
        End Get
        Set(value As String)
            _LastActionContext = value
        End Set
    End Property
    Private Shared _LastAction As String
    ''' <summary>
    ''' The host reads these two slots back through GetLastAction and GetLastActionType while
    ''' handling the DoAction message, so both must be set before the message is sent.
    ''' </summary>
    Private Shared Property LastAction As String
        Get
            Return _LastAction
        End Get
        Set(value As String)
            _LastAction = value
        End Set
    End Property
    Private Shared _LastActionType As String
    Private Shared Property LastActionType As String
        Get
            Return _LastActionType
        End Get
        Set(value As String)
            _LastActionType = value
        End Set
    End Property
    Private Shared _LastReportStructure As ReportStructure
    ''' <summary>
    ''' Read by the host through GetSelectedReportStructure; ProcessExecutable, ProcessOpen and
    ''' OpenWindow replace it before sending their action.
    ''' </summary>
    Friend Shared Property LastReportStructure As ReportStructure
        Get
            Return _LastReportStructure
        End Get
        Set(value As ReportStructure)
            _LastReportStructure = value
        End Set
    End Property
    Private Shared _LastAdminTableStructure As AdminTableStructure
    Friend Shared Property LastAdminTableStructure As AdminTableStructure
        Get
            Return _LastAdminTableStructure
        End Get
        Set(value As AdminTableStructure)
            _LastAdminTableStructure = value
        End Set
    End Property
    Private Shared _ShortcutProvider As New ShortcutProvider
    Friend Shared Property ShortcutProvider As ShortcutProvider
        Get
            Return _ShortcutProvider
        End Get
        Set(value As ShortcutProvider)
            _ShortcutProvider = value
        End Set
    End Property
    Friend Shared Sub Initialise(handle As IntPtr)
        _handle = handle
        ' Finds the child window of class "MDIClient" under the main window. Every MDI
        ' notification and Select call depends on this handle.
        _mdiFrameHandle = NativeMethods.FindWindowEx(handle, IntPtr.Zero, "MDIClient", Nothing)
        ' Must run before any SendMessage or PostMessage, since _handle is zero until now. It also
        ' strips the main window's menu and frame and installs the built-in shortcuts.
        _crmNative = New WeldaVan.CrmCore.Native.CrmNativeWindow(handle)
        _crmNative.RemoveMenu()
        _crmNative.RemoveWindowFrame()
        _mdiFrameNative = New WeldaVan.CrmCore.Native.MdiFrameNativeWindow(_mdiFrameHandle)
        RegisterShortcuts()
    End Sub
    Public Shared Function RegisterShortcut(keyString As String, action As Action(Of RadShortcut)) As String
        ' Combos are separated by ";" and keys within a combo by "+".
        Dim keyCombos = keyString.Split(";"c)
        Dim keysconv As New KeysConverter
        Dim crmKeys As New List(Of Keys())
        For Each key In keyCombos
            Dim vkeys As New List(Of Keys)
            Dim kelems = key.Split("+"c)
            For Each kelem In kelems
                ' Each part is lower-cased then title-cased so KeysConverter gets its usual
                ' spelling: "CTRL" -> "Ctrl", "f5" -> "F5". An unrecognised name makes the
                ' converter throw, and since parsing finishes before the loop below starts, no
                ' combo is registered in that case.
                kelem = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(kelem.ToLower)
                vkeys.Add(CType(keysconv.ConvertFromString(kelem), Keys))
            Next
            crmKeys.Add(vkeys.ToArray)
        Next
        For Each ckeys In crmKeys
            Dim modifier = Keys.None
            Dim other = New List(Of Keys)
            For Each ckey In ckeys
                ' Control, Shift and Alt are OR-ed into one modifier; every other key becomes part
                ' of the key sequence, and each combo is registered separately with the same
                ' action.
                Select Case ckey
                    Case Keys.Control, Keys.Shift, Keys.Alt
                        modifier = CType(modifier Or ckey, Keys)
                    Case Else
                        other.Add(ckey)
                End Select
            Next
            ShortcutProvider.RegisterShortcut(New RadShortcut(modifier, other.ToArray), action)
        Next
        ' Returns the combos in canonical form. For example, "ctrl+shift+r;f5" comes back as
        ' "Ctrl+Shift+R;F5", because each combo's keys are OR-ed and converted with the invariant
        ' culture.
        Return String.Join(";", crmKeys.Select(Function(k) keysconv.ConvertToInvariantString(k.Aggregate(Function(x, y) x Or y))))
    End Function
    Private Shared Sub RegisterShortcuts()
        ' Ctrl+C goes through Copy, which has a clipboard fallback. Paste, cut, select-all, undo
        ' and redo pass ExecCommand both a browser command name and a message number for ordinary
        ' controls.
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.C}), Sub(x) Copy())
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.V}), Sub(x) ExecCommand("paste", 770))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.X}), Sub(x) ExecCommand("cut", 768))
        ' Select-all passes 0 and -1 as the message parameters.
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.A}), Sub(x) ExecCommand("selectAll", 177, New IntPtr(-1)))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.Z}), Sub(x) ExecCommand("undo", 199))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.Y}), Sub(x) ExecCommand("redo", 1108))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.P}), Sub(x) SelectedWindow.Print())
        ' Ctrl+W and Escape both close the selected window, and Window.Close ignores them where
        ' closing is not allowed.
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.W}), Sub(x) SelectedWindow.Close())
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.N}), Sub(x) ProcessAction("newrecord:record"))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.F}), Sub(x) ProcessAction("sendmessage:pfc_finddlg"))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control, {Keys.H}), Sub(x) ProcessAction("sendmessage:pfc_replacedlg"))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Alt, {Keys.Up}), Sub(x) ExpandDetailTabs("up"))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Alt, {Keys.Down}), Sub(x) ExpandDetailTabs("down"))
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.None, {Keys.F5}), Sub(x) SelectedWindow.Refresh())
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.None, {Keys.F6}), Sub(x) FocusSearchTextBox())
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.None, {Keys.Escape}), Sub(x) SelectedWindow.Close())
        ShortcutProvider.RegisterShortcut(New RadShortcut(Keys.Control Or Keys.Shift, {Keys.R}), Sub(x) ProcessAction("pfc_open:w_sheet_list_recentrecords"))
    End Sub
    Friend Shared Sub ExpandDetailTabs(direction As String)
        If SelectedWindow.IsDetail AndAlso (SelectedWindow.TitleBar IsNot Nothing) Then
            ' "up" or "down" is passed on as the title bar button name.
            SelectedWindow.TitleBar.ClickButton(direction)
        End If
    End Sub
    Friend Shared Sub FocusSearchTextBox()
        If SelectedWindow.IsDotNetSearch Then
            ' IsDotNetSearch means GetPrimaryDotNetControl returns a SearchControl or Nothing, so
            ' the cast holds.
            DirectCast(SelectedWindow.GetPrimaryDotNetControl, SearchControl).FocusTextBox()
        End If
    End Sub
    Private Shared Sub ExecCommand(command As String, message As Integer, Optional lParam As IntPtr? = Nothing)
        ' Works on whichever native control has focus, not on the selected window.
        Dim activeControl = WeldaVan.UI.Native.NativeMethods.GetFocus
        ' When IECommands.IsIEServer accepts the focused handle, the named command is used and any
        ' failure is ignored. Other controls get the message number with 0 as the first parameter
        ' and lParam or zero as the second.
        If WeldaVan.UI.CRM.IECommands.IsIEServer(activeControl) Then
            Try
                WeldaVan.UI.CRM.IECommands.ExecCommand(activeControl, command)
            Catch ex As Exception
            End Try
        Else
            WeldaVan.UI.Native.NativeMethods.SendMessage(activeControl, message, IntPtr.Zero, If(lParam, IntPtr.Zero))
        End If
    End Sub
    Friend Shared Sub Copy()
        Dim activeControl = WeldaVan.UI.Native.NativeMethods.GetFocus
        If WeldaVan.UI.CRM.IECommands.IsIEServer(activeControl) Then
            Try
                WeldaVan.UI.CRM.IECommands.ExecCommand(activeControl, "copy")
            Catch ex As Exception
            End Try
        Else
            Dim handled As Boolean = False
            Try
                ' The clipboard is compared before and after the message to detect whether the
                ' control copied anything.
                Dim oldClipboard As String = Clipboard.GetText() 'Retrieve the current clipboard text.
                WeldaVan.UI.Native.NativeMethods.SendMessage(WeldaVan.UI.Native.NativeMethods.GetFocus, 769UI, IntPtr.Zero, IntPtr.Zero)
                handled = True
                ' If the clipboard did not change, the focused control's whole window text is
                ' copied instead. This also happens when the copied selection equals what was
                ' already there, e.g. old clipboard "abc" with "abc" selected.
                If Clipboard.GetText() = oldClipboard Then 'Is the text on the clipboard the same as it was before the copy?
                    Dim windowText = WeldaVan.UI.Native.NativeMethods.GetWindowText(activeControl)
                    If windowText IsNot Nothing Then
                        Clipboard.SetText(windowText)
                    End If
                End If
            Catch ex As Exception
                ' handled marks whether the message went out. An exception before that, such as
                ' reading the clipboard, still sends the message; one after it is rethrown.
                If Not handled Then
                    WeldaVan.UI.Native.NativeMethods.SendMessage(WeldaVan.UI.Native.NativeMethods.GetFocus, 769UI, IntPtr.Zero, IntPtr.Zero)
                Else
                    Throw
                End If
            End Try
        End If
    End Sub
    Friend Shared Sub Resize(width As Integer, height As Integer)
        ' Ignored until Initialise has created the wrapper.
        If _crmNative IsNot Nothing Then
            _crmNative.DoResize(width, height)
        End If
    End Sub
    Friend Shared Sub CloseOtherWindows(Optional window As CRM.Window = Nothing)
        If window Is Nothing Then
            window = SelectedWindow
        End If
        ' Iterates a snapshot because closing can remove entries from _openWindows while the loop
        ' runs.
        For Each win In OpenWindows.ToArray
            If window IsNot win AndAlso win.AllowClose Then
                win.Close()
            End If
        Next
    End Sub
    Friend Shared Sub CloseAllWindows()
        For Each win In OpenWindows.ToArray
            If win.AllowClose Then
                win.Close()
            End If
        Next
    End Sub
    Friend Shared Sub DuplicateWindow(Optional window As CRM.Window = Nothing)
        If window Is Nothing Then
            window = SelectedWindow
        End If
        ' The window handle goes to the host in decimal as the action, under the action type
        ' "duplicatetab".
        DoAction("duplicatetab", window.Handle.ToString)
    End Sub
    Private Shared Sub DoAction()
        ' SendMessage blocks until the host has processed the message, so the shared action slots
        ' cannot change in between.
        SendMessage(AppMessage.DoAction)
    End Sub
    Private Shared Sub PostAction()
        ' PostMessage returns at once. If another action overwrites the shared slots before the
        ' host handles the posted message, the host reads the newer values.
        PostMessage(AppMessage.DoAction)
    End Sub
    Private Shared Sub ProcessAdmin()
        ' Expects "key=value" pairs separated by ";". Only the first "=" splits, so "dw=a=b" gives
        ' "a=b". An unknown key raises FormatException, and "dw=" yields a one-element array, so
        ' kvp(1) throws; ProcessAction reports both.
        Dim lastActions = LastAction.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Split({"="c}, 2, StringSplitOptions.RemoveEmptyEntries))
        Dim dw As String = Nothing
        ' Used when the action names no "w" entry.
        Dim pbWindow As String = "w_admin_table_general"

        For Each kvp In lastActions
            Select Case kvp(0)
                Case "dw" : dw = kvp(1)
                Case "w" : pbWindow = kvp(1)
                Case Else
                    Throw New FormatException
            End Select
        Next
        LastAdminTableStructure = New AdminTableStructure
        LastAdminTableStructure.DataWindow = dw
        LastAdminTableStructure.PbWindowName = pbWindow
        ' The title comes from the ribbon item clicked last, e.g. "Users" -> "Users Admin Table".
        LastAdminTableStructure.Title = CrmHostForm.Instance.RibbonHelper.LastClickedItem.Text & " Admin Table"
        ' LastActionType is still "admin" and LastAction the original pair string when the host
        ' reads them.
        DoAction()
    End Sub
    Private Shared Sub ProcessExecutable()
        ' The original action text becomes the structure's DataWindow, and the type sent to the
        ' host is rewritten to "menuitem".
        LastReportStructure = New ReportStructure
        LastReportStructure.DataWindow = LastAction
        LastReportStructure.MenuType = "exe"
        LastActionType = "menuitem"
        DoAction()
    End Sub
    Private Shared Sub ProcessOpen()
        LastReportStructure = New ReportStructure
        ' Case-insensitive. Only "backofficewizard" names a window; any other value sends an empty
        ' structure.
        Select Case LastAction.ToLower
            Case "backofficewizard"
                LastReportStructure.PbWindowName = "w_response_wizard_accountconnect"
        End Select
        ' "menuitem" with action "true" is the same pair OpenWindow sends, so the host treats it
        ' like a window opened from the menu.
        LastAction = "true"
        LastActionType = "menuitem"
        DoAction()
    End Sub
    Private Shared Sub ProcessUrl()
        Dim url = LastAction
        If App.SharedInstance.GetInstallation.IsDevelopmentEnvironment Then
            ' Replace here is the VB function with a case-sensitive comparison by default; only
            ' development installations rewrite the host name.
            url = Replace(url, "crmhost.example", "crmhost-dev.example")
        End If
        ' Handled locally: the URL goes to the shell and nothing is sent to the host.
        Process.Start(url)
    End Sub
    Friend Shared Sub SendMessage(message As AppMessage, Optional param1 As Integer = 0)
        ' param1 becomes the first message parameter and the second is always zero; the target is
        ' the main window handle stored by Initialise.
        NativeMethods.SendMessage(_handle, CInt(message), New IntPtr(param1), IntPtr.Zero)
    End Sub
    Friend Shared Sub PostMessage(message As AppMessage, Optional param1 As Integer = 0)
        NativeMethods.PostMessage(_handle, CUInt(message), New IntPtr(param1), IntPtr.Zero)
    End Sub
    Friend Shared Sub DoAction(actionType As String, Optional action As String = "")
        ' Both slots are written before the synchronous send because the host reads them while
        ' handling the message.
        LastActionType = actionType
        LastAction = action
        CRM.DoAction()
    End Sub
    Friend Shared Sub PostAction(actionType As String, action As String)
        LastActionType = actionType
        LastAction = action
        CRM.PostAction()
    End Sub
    Friend Shared Function TriggerEvent(context As String, eventId As String) As XmlApi.EventMessage
        ' The event ID is "<context>.<eventId>", and "<context>.cancel" is seeded with "0". The
        ' message runs through the event manager only if that ID is registered, and it is returned
        ' either way so a caller can read back its data; this class ignores it.
        Dim message As New XmlApi.EventMessage
        message.ClearData()
        message.SetEventID(context & "." & eventId)
        message.SetDataString(context & ".cancel", "0")
        If CrmHostForm.Instance.GetEventManager().IsRegisteredEvent(message.GetEventID()) Then
            CrmHostForm.Instance.GetEventManager().ProcessEvent(message.GetEventID())
        End If
        Return message
    End Function
    Friend Shared Sub OpenWindow(as_dw As String, as_title As String, as_definition As String, as_window As String)
        ' InternalReport is set and the action is the same "menuitem"/"true" pair that ProcessOpen
        ' sends.
        LastReportStructure = New ReportStructure With {.DataWindow = as_dw, .Title = as_title, .InternalReport = True, .Definition = as_definition, .PbWindowName = as_window}
        CRM.DoAction("menuitem", "true")
    End Sub
    Friend Shared Sub ProcessOutlook(action As String)
        ' "email:X" opens a plain mail to X. "quickemail:ID:X" also records a save-to-CRM link.
        ' Any other prefix does nothing.
        Dim parts = action.Split({":"c}, 2)
        Select Case parts(0)
            Case "email"
                Office.Outlook.CreateEmail(parts(1), "", "", Nothing)
                Exit Sub
            Case "quickemail"
                Exit Select
            Case Else
                Exit Sub
        End Select

        ' For "quickemail:42:X", parts becomes {"42", "X"}: 42 is stored as the contact object ID
        ' and X is the recipient. A value without a second colon leaves one element, and parts(1)
        ' below throws.
        parts = Split(parts(1), ":", 2)

        ' One new GUID keys the saved settings section and is set on the mail as its MessageID
        ' property, tying the two together.
        Dim messageId As String = Guid.NewGuid.ToString
        Dim tags = New Dictionary(Of String, Office.Outlook.UserProperty)
        tags.Add("MessageID", New Office.Outlook.UserProperty() With {.Name = "MessageID", .Value = messageId})

        ' Stored with VB's SaveSetting under section messageId: object 01 is document "0", object
        ' 02 is the contact, followed by the save flag.
        SaveSetting("PSCRMSaveToCRM", messageId, "PSCRMObjectID01", "0")
        SaveSetting("PSCRMSaveToCRM", messageId, "PSCRMObjectType01", "document")
        SaveSetting("PSCRMSaveToCRM", messageId, "PSCRMObjectID02", parts(0))
        SaveSetting("PSCRMSaveToCRM", messageId, "PSCRMObjectType02", "contact")
        SaveSetting("PSCRMSaveToCRM", messageId, "PSCRMSaveToCRM", True)

        Office.Outlook.CreateEmail(parts(1), "", "", tags)
    End Sub
    Friend Shared Sub ProcessAction(action As String)
        Try
            ' Only the first colon splits, so "system-default:tel:0123" gives type
            ' "system-default" and action "tel:0123". Text with no colon does nothing, though the
            ' Finally still clears the context.
            Dim parsedAction = action.Split({":"c}, 2)
            If parsedAction.Length = 2 Then
                LastActionType = parsedAction(0)
                LastAction = parsedAction(1)
                ' The type match is case-insensitive; the sub-action matches below are
                ' case-sensitive.
                Select Case LCase(LastActionType)
                    Case "crmhostform"
                        Select Case LastAction
                            Case "reloadtabs"
                                CrmHostForm.Instance.RibbonHelper.BuildDatabaseTabs()
                                CrmHostForm.Instance.RibbonHelper.BuildFavouritesTab()
                            Case "dialogaction-favourites"
                                PanelManager.ToggleShowFavouritesPanel()
                            Case "dialogaction-tasks"
                                PanelManager.ToggleShowTodoPanel()
                            Case "dialogaction-menu"
                                PanelManager.ToggleShowMenuPanel()
                            Case "manage-favourites"
                                PanelManager.Favourites.ManageFavourites()
                            Case "tapi-dialler"
                                CrmHostForm.Instance.ShowTapiDialler()
                            Case "closeall"
                                CloseAllWindows()
                            Case Else
                                MessageBox.Show("Unknown action: " & LastAction)
                        End Select
                    Case "detail-event"
                        If SelectedWindow.Detail Is Nothing Then Exit Sub
                        ' The ribbon context, when set, is used in place of the action text.
                        SelectedWindow.Detail.PerformAction(If(LastActionContext, LastAction))
                    Case "tapi"
                        Select Case LastAction
                            Case "hangup", "answer"
                                ' hangup and answer trigger the button's "clicked.before" event,
                                ' while configure triggers "clicked.after"; the returned messages
                                ' are not checked.
                                TriggerEvent("w_tele2_frame.tab_summary.tabpage_phone.cb_" & LastAction, "clicked.before")
                            Case "configure"
                                TriggerEvent("w_tele2_frame.tab_summary.tabpage_phone.cb_configure", "clicked.after")
                            Case "callhistory"
                                Dim dlg = SearchFactory.GetReportDialog("Telephony History", "d_list_telephony_history", "d_args_telephony_search", Nothing)
                                dlg.Width = 550
                                dlg.ButtonCancel.Visible = False
                                dlg.ShowDialog()
                        End Select
                    Case "system-default"
                        ' Needs more than "tel:" itself, so "tel:0123" posts a tel action with
                        ' phonenumber "0123", while a bare "tel:" goes to Process.Start like any
                        ' other target.
                        If LCase(LastAction).StartsWith("tel:") And LastAction.Length > 4 Then
                            Dim parts = Split(LastAction, ":", 2)
                            Dim action2 = New WindowAction
                            action2.SetAction("tel")
                            action2.SetParameter("phonenumber", parts(1))
                            action2.PostAction()
                        Else
                            Process.Start(LastAction)
                        End If

                    Case "outlook"
                        ProcessOutlook(LastAction)
                    Case "exe"
                        ProcessExecutable()
                    Case "admin"
                        ProcessAdmin()
                    Case "open"
                        ProcessOpen()
                    Case "url"
                        ProcessUrl()
                    Case Else
                        ' Any other type is passed to the host unchanged through the shared slots.
                        DoAction()
                End Select
            End If
        Catch ex As Exception
            ' Exceptions from any branch are reported here and not passed to the caller.
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        Finally
            ' The ribbon names its button just before each action it sends. An action sent without
            ' one, such as a window's refresh, is not taken for the button clicked last.
            LastActionContext = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Called by the host. The ribbon dropdown shows the value first, e.g. 125 -&gt; "125%". If
    ''' that lookup throws, the new zoom is neither stored nor applied.
    ''' </summary>
    <ComVisible(True)> _
    Public Sub SetZoom(zoomPercent As Integer) Implements _CRM.SetZoom
        Try
            DirectCast(CrmHostForm.Instance.RibbonHelper.GetRibbonButton(Of RadDropDownListElement)("Zoom Dropdown"), RadDropDownListElement).Text = zoomPercent.ToString & "%"
            _zoomPercentage = zoomPercent
            For Each win In OpenWindows
                ' Dead and disposed entries are collected and removed after the inner loop,
                ' because removing from the list while For Each walks it would throw.
                Dim removeFrames As List(Of WeakReference(Of CrmDotNetFrame)) = New List(Of WeakReference(Of CrmDotNetFrame))
                For Each uctlRef In win.EmbeddedFrames
                    Dim uctl As CrmDotNetFrame = Nothing
                    If uctlRef.TryGetTarget(uctl) Then
                        If uctl.IsDisposed Then
                            removeFrames.Add(uctlRef)
                        Else
                            uctl.SetZoomPercent(zoomPercent)
                        End If
                    Else
                        removeFrames.Add(uctlRef)
                    End If
                Next
                For Each frame In removeFrames
                    win.EmbeddedFrames.Remove(frame)
                Next
            Next
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Public Sub SetCrmVersion(version As String) Implements _CRM.SetCrmVersion
        ' Stores into the shared CrmVersion, so every instance reads the same value.
        CrmVersion = version
    End Sub

#Region " IDE Generated Interface "
    ''' <summary>
    ''' The DispIds fix the member numbers that late-bound callers use. Members without their own
    ''' ComVisible attribute take the interface's setting.
    ''' </summary>
    <ComVisible(True)> _
    Interface _CRM
        <ComVisible(True)> _
        <DispId(1)> _
        Sub CreateNewRecord()

        <ComVisible(True)> _
        <DispId(2)> _
        Function GetSelectedReportStructure() As ReportStructure

        <ComVisible(True)> _
        <DispId(3)> _
        Function GetLastAction() As String

        <ComVisible(True)> _
        <DispId(4)> _
        Function GetLastActionType() As String

        <ComVisible(True)> _
        <DispId(5)> _
        Function GetAdminTableStructure() As AdminTableStructure

        <ComVisible(True)> _
        <DispId(6)> _
        Sub SelectedWindowChanged(handle As Integer, pbClassName As String)

        <ComVisible(True)> _
        <DispId(7)> _
        Sub SetAccountsConnected(connected As Boolean)

        <ComVisible(True)> _
        <DispId(8)> _
        Function GetDialogFactory() As CrmCore.Dialog.DialogFactory

        <ComVisible(True)> _
        <DispId(9)> _
        Function GetCrmHelper() As CrmCore.Helper.CrmHelper

        <ComVisible(True)> _
        <DispId(10)> _
        Function GetSheetFactory() As SheetFactory

        <ComVisible(True)> _
        <DispId(11)> _
        Sub SetZoom(zoomPercent As Integer)

        <DispId(12)> _
        Sub SetCrmVersion(version As String)

        <DispId(13)> _
        Sub BringToFront()

        <DispId(14)> _
        Function IsExtensionInstalled(extensionId As String) As Integer
    End Interface
#End Region


    Private Shared Sub _crmNative_WindowClosed(sender As Object, e As EventArgs) Handles _crmNative.WindowClosed
        Try
            ' Both subclass handles are released before the child windows are disposed.
            _crmNative.ReleaseHandle()
            _mdiFrameNative.ReleaseHandle()
            ' Dispose does not remove entries, so iterating the live collection is fine here. The
            ' dictionary is cleared after the loop and no WindowClosed events fire for these
            ' windows.
            For Each win In OpenWindows
                win.Dispose()
            Next
            _openWindows.Clear()
            _selectedWindow = Nothing
            ' Raised last, after the window table and selection are already empty.
            RaiseEvent ApplicationClosing(sender, e)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Shared Sub OnWindowSelected(window As CRM.Window, force As Boolean)
        If window IsNot Nothing Then
            ' A forced selection zeroes the host form's LastSelectedWindowHandle, which
            ' SelectedWindowChanged requests when a class name arrives for the first time.
            If force Then
                CrmHostForm.Instance.LastSelectedWindowHandle = IntPtr.Zero
            End If
            ' Compares Ids, so re-activating the same child with the same class name raises
            ' nothing, while a newly assigned class name changes the Id and raises the event.
            If window.Id <> _lastSelectedWindowId Then
                _lastSelectedWindowId = window.Id
                RaiseEvent WindowSelected(window, EventArgs.Empty)
            End If
        End If
    End Sub

    Friend Shared Sub HandleFrameNotify(control As CrmDotNetFrame)
        ' The frame names its host window handle. If the window is not tracked yet, it is created
        ' here.
        Dim win As Window = GetOrCreateWindow(control.CrmWindowHandle)
        If TypeOf (control) Is WeldaVan.UI.CRM.Controls.TitleBarControl Then
            Dim titleBar As WeldaVan.UI.CRM.Controls.TitleBarControl = DirectCast(control, WeldaVan.UI.CRM.Controls.TitleBarControl)
            ' A title bar frame becomes the window's TitleBar, which hooks its buttons and pushes
            ' the allow flags.
            win.TitleBar = titleBar
        End If
        ' Every frame, title bar included, is recorded, so GetPrimaryDotNetControl, Detail and
        ' SetZoom can find it.
        win.EmbeddedFrames.Add(New WeakReference(Of CrmDotNetFrame)(control))

        ' New frames start at the current zoom instead of 100.
        control.SetZoomPercent(_zoomPercentage)
    End Sub

    Private Shared Sub TitleBar_DuplicateClicked(sender As Object, e As EventArgs)
        ' The sender is ignored, so every title bar acts on the selected window rather than on the
        ' window it sits in.
        CRM.DuplicateWindow()
    End Sub

    Private Shared Sub TitleBar_CloseAllClicked(sender As Object, e As EventArgs)
        CRM.CloseAllWindows()
    End Sub

    Private Shared Sub TitleBar_CloseOtherClicked(sender As Object, e As EventArgs)
        CRM.CloseOtherWindows()
    End Sub

    Friend Shared Function GetOrCreateWindow(hWnd As IntPtr) As Window
        Try
            ' Zero is never a tracked handle; callers get Nothing.
            If hWnd = IntPtr.Zero Then
                Return Nothing
            End If

            Dim win As CRM.Window = Nothing
            ' Lookup and insert happen under one lock, so two callers cannot create separate
            ' Window objects for the same handle.
            SyncLock _openWindows
                If _openWindows.ContainsKey(hWnd) Then
                    Return _openWindows(hWnd)
                End If

                win = New CRM.Window(hWnd)

                AddHandler win.WindowActivated, AddressOf WindowActivated
                _openWindows.Add(hWnd, win)
            End SyncLock
            ' Raised outside the lock and only for newly created windows; an existing entry
            ' returns early.
            RaiseEvent WindowOpened(win)
            Return win
        Catch ex As Exception
            ' Failures such as subclassing errors are reported and return Nothing, which callers
            ' must allow for.
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return Nothing
        End Try
    End Function

    Friend Shared Function FindWindow(handle As IntPtr) As Window
        ' A plain lookup with no lock; unknown handles give Nothing.
        If _openWindows.ContainsKey(handle) Then
            Return _openWindows(handle)
        Else
            Return Nothing
        End If
    End Function

    Private Shared Sub _mdiFrameNative_NextRequested(hWnd As IntPtr, direction As Integer, ByRef handled As Boolean) Handles _mdiFrameNative.NextRequested
        If hWnd = IntPtr.Zero Then
            Return
        End If

        ' A handle not in the dictionary makes the indexer throw. handled is passed by reference
        ' so a subscriber's answer reaches the native wrapper.
        RaiseEvent WindowNavigationRequested(_openWindows(hWnd), direction, handled)
    End Sub

    Private Shared Sub _mdiFrameNative_WindowCreated(hWnd As IntPtr) Handles _mdiFrameNative.WindowCreated
        ' Registers the child as soon as the MDI client reports it, before any frame or COM call
        ' refers to it.
        GetOrCreateWindow(hWnd)
    End Sub

    Private Shared Sub _mdiFrameNative_WindowDestroyed(hWnd As IntPtr) Handles _mdiFrameNative.WindowDestroyed
        Try
            ' A handle that was never tracked throws here and is reported.
            Dim win = _openWindows(hWnd)
            ' Marked closed and removed before WindowClosed fires, so subscribers see a window no
            ' longer in OpenWindows but not yet disposed.
            win.HasClosed = True
            _openWindows.Remove(hWnd)
            RemoveHandler win.WindowActivated, AddressOf WindowActivated
            RaiseEvent WindowClosed(win)
            win.Dispose()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Shared Sub WindowActivated(sender As Window, handle As IntPtr)
        Try
            ' handle is the activated child from the message, which may differ from the sender
            ' that received it.
            Dim win = GetOrCreateWindow(handle)
            ' The previous window's IsSelected is cleared even when the new handle yields no
            ' window, which leaves no selection.
            If _selectedWindow IsNot Nothing Then
                _selectedWindow.IsSelected = False
            End If
            _selectedWindow = win
            If win Is Nothing Then
                Exit Sub
            End If
            _selectedWindow.IsSelected = True

            ' Selection state updates for any sender, but WindowSelected is raised only when the
            ' sender is the activated window itself.
            If sender.Handle = handle Then
                OnWindowSelected(win, False)
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    <ComVisible(True)> _
    Public Sub CreateNewRecord() Implements _CRM.CreateNewRecord
        Dim form As New UI.General.NewRecordForm
        ' Shown non-modally, owned by the configured parent form.
        form.Show(WeldaVan.UI.Config.ParentForm)
    End Sub

    <ComVisible(True)> _
    Public Function GetSelectedReportStructure() As ReportStructure Implements _CRM.GetSelectedReportStructure
        ' Returns whatever the last ProcessExecutable, ProcessOpen or OpenWindow stored.
        Return CRM.LastReportStructure
    End Function

    <ComVisible(True)> _
    Public Function GetLastAction() As String Implements _CRM.GetLastAction
        Return CRM.LastAction
    End Function

    <ComVisible(True)> _
    Public Function GetLastActionType() As String Implements _CRM.GetLastActionType
        Return CRM.LastActionType
    End Function

    <ComVisible(True)> _
    Public Function GetAdminTableStructure() As AdminTableStructure Implements _CRM.GetAdminTableStructure
        Return CRM.LastAdminTableStructure
    End Function

    <ComVisible(True)> _
    Public Sub SelectedWindowChanged(handle As Integer, pbClassName As String) Implements _CRM.SelectedWindowChanged
        Try
            Dim wasEmpty As Boolean = False
            ' The handle arrives as Integer and is widened to IntPtr for the lookup; an untracked
            ' handle leaves the selection Nothing and raises nothing.
            Dim win = FindWindow(New IntPtr(handle))
            If win IsNot Nothing Then
                ' True when the window had no class name before, which forces OnWindowSelected to
                ' reset the host form's last handle.
                wasEmpty = String.IsNullOrWhiteSpace(win.PBClassName)
                win.PBClassName = pbClassName
            End If

            ' Unlike WindowActivated, this does not update any window's IsSelected flag.
            _selectedWindow = win

            OnWindowSelected(_selectedWindow, wasEmpty)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    <ComVisible(True)> _
    Public Sub SetAccountsConnected(connected As Boolean) Implements _CRM.SetAccountsConnected
        _accountsConnected = connected
        ' The connection factory is told first, then listeners are notified with a Nothing sender.
        App.SharedInstance.GetConnectionFactory.SetAllowExternalConnection(connected)
        RaiseEvent AccountsConnectedChanged(Nothing, EventArgs.Empty)
    End Sub

    <ComVisible(True)> _
    Public Function GetDialogFactory() As CrmCore.Dialog.DialogFactory Implements _CRM.GetDialogFactory
        ' Each call builds a new instance; no factory is shared between calls.
        Return New CrmCore.Dialog.DialogFactory
    End Function

    <ComVisible(True)> _
    Public Function GetCrmHelper() As CrmCore.Helper.CrmHelper Implements _CRM.GetCrmHelper
        Return New CrmCore.Helper.CrmHelper
    End Function

    <ComVisible(True)> _
    Public Function GetSheetFactory() As SheetFactory Implements _CRM.GetSheetFactory
        Return New SheetFactory
    End Function

    Public Sub BringToFront() Implements _CRM.BringToFront
        Try
            Dim mre As New System.Threading.ManualResetEventSlim(False)
            Dim hostHandle = CrmHostForm.Instance.Handle
            ' ForceForegroundWindow runs on a pool thread. The caller then waits up to one second
            ' on mre, which nothing in this method sets.
            System.Threading.ThreadPool.QueueUserWorkItem(Sub() ForceForegroundWindow(hostHandle))
            mre.Wait(1000)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Function IsExtensionInstalled(extensionId As String) As Integer Implements _CRM.IsExtensionInstalled
        ' A null value or "1" means updates are being installed, and the result is -10.
        Dim value As String = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "InstallingUpdates", 0)
        If String.IsNullOrWhiteSpace(value) Or value = "1" Then
            Return -10
        End If

        ' Otherwise an extension counts as installed (1) when its key holds a non-blank Version
        ' value, and 0 when it does not.
        value = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\WeldaVan\WeldaVan CRM 7\Extensions\" & extensionId, "Version", Nothing)
        If String.IsNullOrWhiteSpace(value) Then
            Return 0
        Else
            Return 1
        End If
    End Function

    Private Shared Sub ForceForegroundWindow(hWnd As IntPtr)

        Dim foreWindow As IntPtr = NativeMethods.GetForegroundWindow()

        ' Thread IDs of the foreground window's owner and of the calling thread, which here is the
        ' pool thread.
        Dim dwThreadID1 As UInteger = CType(NativeMethods.GetWindowThreadProcessId(foreWindow, IntPtr.Zero), UInteger)
        Dim dwThreadID2 As UInteger = CType(NativeMethods.GetCurrentThreadId(), UInteger)


        Dim wndPlacement = NativeMethods.GetPlacement(hWnd)
        ' A minimised window is first shown with command 9 so that raising it has a visible
        ' effect.
        If wndPlacement.showCmd = NativeMethods.ShowWindowCommands.ShowMinimized Then
            NativeMethods.ShowWindow(hWnd, 9)
        End If

        ' When the threads differ, the calling thread's input is attached to the foreground thread
        ' only for the BringWindowToTop call and detached straight after.
        If (dwThreadID1 <> dwThreadID2) Then
            NativeMethods.AttachThreadInput(dwThreadID2, dwThreadID1, True)
            NativeMethods.BringWindowToTop(hWnd)
            NativeMethods.AttachThreadInput(dwThreadID2, dwThreadID1, False)
        Else
            NativeMethods.BringWindowToTop(hWnd)
        End If


    End Sub
End Class

End Namespace
