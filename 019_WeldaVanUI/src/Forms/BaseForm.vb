' A Windows Forms base class that applies the active theme, saves and restores each form's window
' geometry, and turns click, open and close into cancellable before/after events. Opening runs
' OnLoad, which raises OpenedBefore; only if that is not cancelled does the Load event reach
' BaseForm_Load. BaseForm_Load turns off redraw, restores saved bounds, runs the subclass hook
' FormLoadingEvent and then repaints. Closing saves the bounds again through the FormClosing
' handler. The IControl members exchange the form's title and handle with an event message under
' keys built from FullName, and they pass the same call on to the report viewers registered on the
' form.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports WeldaVan.DataWindow


Namespace Forms

<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class BaseForm
    Implements IControl


    Private ib_formLoaded As Boolean = False
    Private il_ownerHandle As Long
    Private ib_allowPainting As Boolean = False
    ''' <summary>
    ''' Defaults to True, so every derived form saves and restores its geometry unless this is
    ''' switched off.
    ''' </summary>
    Private ib_rememberFormSize As Boolean = True


    ''' <summary>
    ''' The theme is applied after InitializeComponent so that it overrides any colours, font or
    ''' icon the designer set.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BackColor = Config.ActiveTheme.BackgroundColour
        ForeColor = Config.ActiveTheme.ForegroundColour
        ' Font.Size is read before the assignment, so the form keeps the designer's size but takes
        ' the theme's typeface in the regular style.
        Font = Config.ActiveTheme.GetFont(Font.Size, FontStyle.Regular)
        Icon = Config.ActiveTheme.GetFormIcon

    End Sub

    ''' <summary>
    ''' Saved values are keyed by assembly name, the "FormSettings" section and the form's Name.
    ''' Errors are passed to the exception manager, so a failure while saving settings does not stop
    ''' the form from closing.
    ''' </summary>
    Private Sub BaseForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim ls_appName As String = My.Application.Info.AssemblyName

            If RememberFormSize Then
                ' The state is stored as its integer value, for example Maximized as "2", and
                ' _LoadFormSettings reads it back in that form.
                SaveSetting(ls_appName, "FormSettings", Name & ".WindowState", CType(WindowState, Integer).ToString())

                ' Bounds are written only in the Normal state, so a form closed while maximized
                ' keeps its last normal bounds for the next restore.
                If WindowState = FormWindowState.Normal Then
                    SaveSetting(ls_appName, "FormSettings", Name & ".X", Location.X.ToString())
                    SaveSetting(ls_appName, "FormSettings", Name & ".Y", Location.Y.ToString())
                    SaveSetting(ls_appName, "FormSettings", Name & ".Width", Size.Width.ToString())
                    SaveSetting(ls_appName, "FormSettings", Name & ".Height", Size.Height.ToString())
                End If
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub BaseForm_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' Purpose    :     Intercept the help request

    End Sub

    ''' <summary>
    ''' Skipped at design time. Redraw is suspended with WM_SETREDRAW 0 so the move, the resize and
    ''' the hook's work do not repaint piecemeal; Refresh then repaints the whole form once.
    ''' </summary>
    Private Sub BaseForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Purpose   :    Respond to a form open message

        Try
            If DesignMode Then Exit Sub

            Native.NativeMethods.SendMessage(Handle, Native.NativeMethods.WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)

            ib_formLoaded = True
            LoadFormSettings()

            ib_formLoaded = True
            FormLoadingEvent()

            Native.NativeMethods.SendMessage(Handle, Native.NativeMethods.WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
            Refresh()
        Catch ex As Exception
            ' Redraw is switched back on here as well, so an exception during loading does not
            ' leave the window unable to paint.
            Native.NativeMethods.SendMessage(Handle, Native.NativeMethods.WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
            Refresh()
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hook for derived forms. It runs after the saved geometry is applied and while redraw is
    ''' still off, and the caller ignores its return value.
    ''' </summary>
    Protected Overridable Function FormLoadingEvent() As Integer
        Return 1
    End Function

    Private Function GetHelpKeyword(ByVal as_controlName As String) As String
        Dim ll_rows As Long
        ' The store is queried with the control name as its argument. The method returns the
        ' "helpalias" column of the first row, or an empty string when no row comes back, and
        ' Using disposes the store on both paths.
        Dim lds_helpKeyword As New DataStore("sys_gethelpkeyword", App.SharedInstance)

        Using lds_helpKeyword
            ll_rows = lds_helpKeyword.Retrieve(as_controlName)

            If ll_rows > 0 Then
                Return lds_helpKeyword.GetItem(1, "helpalias")
            Else
                Return ""
            End If
        End Using

    End Function

    Public Property RememberFormSize() As Boolean
        Get
            Return ib_rememberFormSize
        End Get
        Set(ByVal value As Boolean)
            ib_rememberFormSize = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 1 when remembering is switched off, the same value as a completed restore.
    ''' </summary>
    Private Function LoadFormSettings() As Integer
        If RememberFormSize Then
            Return _LoadFormSettings()
        Else
            Return 1
        End If
    End Function

    Private Function LoadFormSettingsThreadSafeProc() As Integer
        If InvokeRequired Then
            ' When called from another thread, the restore is marshalled onto the UI thread; the
            ' result of the invoked call is discarded and 1 is returned.
            Invoke(New Func(Of Long)(AddressOf _LoadFormSettings))
            Return 1
        Else
            Return _LoadFormSettings()
        End If
    End Function

    Private Function _LoadFormSettings() As Integer
        Dim xpos As Integer, ypos As Integer, Height As Integer, Width As Integer
        Dim ls_settings As String
        Const UI_CONST = "FormSettings"
        Dim ls_appName As String = My.Application.Info.AssemblyName

        ' Only sizable border styles are restored, so fixed-size forms keep the geometry set in
        ' the designer.
        If Me.FormBorderStyle = FormBorderStyle.Sizable Or Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            ls_settings = GetSetting(ls_appName, UI_CONST, Name & ".X", "")
            If IsNumeric(ls_settings) Then
                xpos = CInt(ls_settings)
            End If

            ls_settings = GetSetting(ls_appName, UI_CONST, Name & ".Y", "")
            If IsNumeric(ls_settings) Then
                ypos = CInt(ls_settings)
            End If

            ' A missing or non-numeric key leaves the coordinate at 0, and the location is applied
            ' only when both coordinates are positive. A saved X of -1200, for example, is
            ' ignored.
            If xpos > 0 And ypos > 0 Then
                Location = New Point(xpos, ypos)
            End If

            ls_settings = GetSetting(ls_appName, UI_CONST, Name & ".Width", "")
            If IsNumeric(ls_settings) Then
                Width = CInt(ls_settings)
            End If

            ls_settings = GetSetting(ls_appName, UI_CONST, Name & ".Height", "")
            If IsNumeric(ls_settings) Then
                Height = CInt(ls_settings)
            End If

            ' The size is applied only when both saved dimensions are positive; otherwise the
            ' designer size stays.
            If Width > 0 And Height > 0 Then
                Size = New System.Drawing.Size(Width, Height)
            End If

            ls_settings = GetSetting(ls_appName, UI_CONST, Name & ".WindowState", "")
            ' A saved Minimized state is skipped so the form never reopens minimized. A saved "2"
            ' restores Maximized, while "1" is ignored.
            If IsNumeric(ls_settings) AndAlso CInt(ls_settings) <> CInt(FormWindowState.Minimized) Then
                WindowState = CType(ls_settings, FormWindowState)
            End If
        End If
        Return 1
    End Function

#Region "Clicked Management"
    Public Event ClickedBefore As CancelEventHandler Implements IControl.ClickedBefore
    Public Event ClickedAfter As EventHandler Implements IControl.ClickedAfter

    ''' <summary>
    ''' ClickedBefore is raised first. A handler that sets Cancel suppresses both the base Click
    ''' event and ClickedAfter.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Dim lcea_args As New CancelEventArgs

        OnClickBefore(lcea_args)
        If lcea_args.Cancel Then Exit Sub

        MyBase.OnClick(e)
        OnClickAfter(EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnClickBefore(ByVal e As CancelEventArgs)
        RaiseEvent ClickedBefore(Me, e)
    End Sub

    Protected Overridable Sub OnClickAfter(ByVal e As EventArgs)
        RaiseEvent ClickedAfter(Me, e)
    End Sub
#End Region

#Region "Customisation"
    Private _customisationVisible As Boolean = True
    Private _visible As Boolean

    ''' <summary>
    ''' The requested visibility is remembered, but the form is shown only when both it and the
    ''' customisation flag are True. A Show call while customisation is False keeps the form hidden.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(value As Boolean)
        _visible = value
        MyBase.SetVisibleCore(_visible And _customisationVisible)
    End Sub

    ''' <summary>
    ''' Ensure control visibility in runtime and consider customisation
    ''' </summary>
    Public Sub SetCustomisationVisible(value As Boolean) Implements IControl.SetCustomisationVisible
        ' Re-applies the last requested visibility with the new flag, so a form that was requested
        ' visible appears as soon as customisation is set back to True.
        Dim lb_visible As Boolean = _visible
        _customisationVisible = value

        ' Force re-evaluation of control visibility
        SetVisibleCore(_visible)
        _visible = lb_visible
    End Sub

    Public Function GetCustomisationVisible() As Boolean Implements IControl.GetCustomisationVisible
        Return _customisationVisible
    End Function
#End Region

#Region "IControl"


    Public ReadOnly Property PsControlEventHandler() As PsControlEventHandler
        Get
            Return _eventHandler
        End Get
    End Property
    Private _eventHandler As New PsFormEventHandler(Me)

    Public Property FullName() As String Implements IControl.FullName
        Get
            ' The name is generated on the first read and cached; setting it to Nothing or an
            ' empty string makes the next read generate it again.
            If String.IsNullOrEmpty(_fullName) Then
                _fullName = PsControlEventHandler.GenerateFullName(Me)
            End If
            Return _fullName
        End Get
        Set(ByVal value As String)
            _fullName = value
        End Set
    End Property
    Private _fullName As String

    Public Property CompatibilityName() As String Implements IControl.CompatibilityName
        Get
            Return _compatibilityName
        End Get
        Set(ByVal value As String)
            _compatibilityName = value
        End Set
    End Property
    Private _compatibilityName As String

    ''' <summary>
    ''' Handle form level event feedback data like title.
    ''' Feedback event data is set using expression name and property name.
    ''' </summary>
    Sub HandleGeneralEventFeedback() Implements IControl.HandleGeneralEventFeedback
        ' The title is looked up under FullName & ".title". The text is replaced only when that
        ' value differs and is not blank, so a blank result keeps the current title.
        Dim ls_title As String = PsControlEventHandler.EventMessage.GetDataValueString(FullName & ".title")

        ' If this window title is blank change to title obtained from server
        ' via Window "getdetails" EventMessge result item ".Title"
        If Text <> ls_title And Trim(ls_title) <> "" Then
            Text = ls_title
        End If
    End Sub

    ''' <summary>
    ''' Add the form handle and title to the EventMessage WindowDetails to enable different 
    ''' control functionalities like menubar to attach to the right window.
    ''' This is to mimic PowerBuilder which adds handeles and title internally rather than
    ''' for the developer to explicitly set.
    ''' </summary>
    Sub PopulateEventDetails() Implements IControl.PopulateEventDetails
        ' Three keys are written under the FullName prefix, with cancel starting at "0", and then
        ' each registered report viewer adds its own details.
        With PsControlEventHandler.EventMessage
            .SetDataString(FullName + ".title", Text)
            .SetDataString(FullName + ".handle", Handle.ToString)
            .SetDataString(FullName + ".cancel", "0")

            PopulateReportReviewerEventDetails()
        End With
    End Sub

    Private Sub PopulateReportReviewerEventDetails()
        For Each rv In _reportViewers
            rv.PopulateEventDetails()
        Next
    End Sub

#End Region

#Region "Form Lifetime Events"
    Public Event ClosedBefore As CancelEventHandler
    Public Event ClosedAfter As EventHandler
    Public Event OpenedBefore As CancelEventHandler
    Public Event OpenedAfter As EventHandler

    ''' <summary>
    ''' Store ReportReviewers associated with this window.
    ''' </summary>
    Private _reportViewers As New HashSet(Of DataWindow.ReportViewer)

    Friend Sub AddReportViewer(ByVal reportViewer As DataWindow.ReportViewer)
        ' Report viewers register here so that PopulateEventDetails can reach them; the set holds
        ' each viewer once.
        If Not _reportViewers.Contains(reportViewer) Then
            _reportViewers.Add(reportViewer)
        End If
    End Sub
    Friend Sub RemoveReportViewer(ByVal reportViewer As DataWindow.ReportViewer)
        If _reportViewers.Contains(reportViewer) Then
            _reportViewers.Remove(reportViewer)
        End If
    End Sub

    ''' <summary>
    ''' OpenedBefore is raised before the base OnLoad, so cancelling it closes the form without
    ''' raising Load. BaseForm_Load, and with it the settings restore, then never runs.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        Dim cea_args As New CancelEventArgs()

        OnOpenedBefore(cea_args)

        If cea_args.Cancel Then
            Me.Close()
        Else
            MyBase.OnLoad(e)
        End If
    End Sub


    Protected Overrides Sub OnShown(e As EventArgs)
        ' OpenedAfter is raised before the base method, so its subscribers run before any Shown
        ' handlers.
        OnOpenedAfter(EventArgs.Empty)
        MyBase.OnShown(e)
    End Sub

    Protected Sub OnOpenedBefore(ByVal e As CancelEventArgs)
        RaiseEvent OpenedBefore(Me, e)
    End Sub

    Protected Sub OnOpenedAfter(ByVal e As EventArgs)
        RaiseEvent OpenedAfter(Me, e)
    End Sub


    ''' <summary>
    ''' ClosedBefore gets its own arguments; only its Cancel is copied to e. When it is cancelled,
    ''' the base OnClosing and its Closing event are not called.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        Dim cea_args As New CancelEventArgs()

        OnClosedBefore(cea_args)

        If cea_args.Cancel Then
            e.Cancel = True
        Else
            MyBase.OnClosing(e)
        End If
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        ' ClosedAfter is raised after the base method, so it follows the Closed event handlers.
        MyBase.OnClosed(e)
        OnClosedAfter(EventArgs.Empty)
    End Sub

    Protected Sub OnClosedBefore(ByVal e As CancelEventArgs)
        RaiseEvent ClosedBefore(Me, e)
    End Sub

    Protected Sub OnClosedAfter(ByVal e As EventArgs)
        RaiseEvent ClosedAfter(Me, e)
    End Sub
#End Region

End Class
End Namespace
