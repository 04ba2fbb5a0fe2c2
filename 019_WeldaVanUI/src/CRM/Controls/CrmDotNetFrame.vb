' Hosts a WinForms user control inside a native placeholder window owned by a COM-based CRM host,
' and relays host lifecycle calls as .NET events. The host passes the placeholder handle to
' Initialise. ShowFrame then reparents the control into that handle, attaches a native-frame
' listener that reports resizes, and queues the control's handle for announcement to the root host
' form. The queue is flushed only once a root window with the expected marker property can be
' found, so it is retried on every resize. Title, icon, selection and close requests go to the
' enclosing MDI child window, which is located by walking up the parent chain.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Native

Namespace CRM.Controls
    <Guid("6aa53091-bcaa-4dab-a179-5ffe8ea6df2a")>
    <ProgId("WeldaVan.CRM.Controls.CrmDotNetFrame")>
    <ClassInterface(ClassInterfaceType.AutoDual)>
    <ComVisible(True)>
    Public Class CrmDotNetFrame
        Inherits WeldaVan.UI.Forms.UserControl
        Implements ICrmDotNetFrame

#Region " Instance Variables "
#Region " Events "
        Public Event ZoomChanged As EventHandler
        Public Event Initialised As EventHandler
        Public Event Shown As EventHandler
        Public Event Activated As EventHandler
        Public Event Deactivated As EventHandler
        Public Event Closing As CancelEventHandler
        Public Event Closed As EventHandler
        Public Event EscapePressed As EventHandler
#End Region


        ''' <summary>
        ''' Listener attached to the placeholder window; its Resized event keeps this control's size
        ''' matched to the placeholder.
        ''' </summary>
        Private WithEvents _dotNetFrame As WeldaVan.UI.Forms.CrmDotNetNativeFrame
        Private _crmPlaceholderHandle As IntPtr
        ''' <summary>
        ''' Cached handle of the enclosing MDI child window; it stays Zero until FindParentWindow
        ''' succeeds.
        ''' </summary>
        Private _crmWindowHandle As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Handles still waiting to be announced to the root host form; access is guarded by
        ''' SyncLock on the list itself.
        ''' </summary>
        Private ReadOnly _notifyQueue As New List(Of IntPtr)
        Private _icon As Bitmap
        ''' <summary>
        ''' Icon handle owned by this control; it is destroyed only after a replacement has been
        ''' sent to the window.
        ''' </summary>
        Private _hIcon As IntPtr = IntPtr.Zero
        Private _zoomPercent As Integer
#End Region


#Region " Properties "
#Region " Protected "
        Protected ReadOnly Property CrmPlaceholderHandle() As IntPtr
            Get
                Return _crmPlaceholderHandle
            End Get
        End Property
#End Region

#Region " Public "
        Public ReadOnly Property CrmWindowHandle() As IntPtr
            Get
                ' The lookup reruns on every access until it succeeds, so an early call made
                ' before reparenting does not cache a wrong result.
                If _crmWindowHandle = IntPtr.Zero Then
                    FindParentWindow()
                End If

                Return _crmWindowHandle
            End Get
        End Property


        <Browsable(True)>
        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                ' The title is also pushed to the MDI child window, so the caption the user sees
                ' follows this control's Text.
                NativeMethods.SetWindowText(CrmWindowHandle, value)
            End Set
        End Property

        Public Property Icon() As Bitmap
            Get
                Return _icon
            End Get
            Set(ByVal value As Bitmap)
                ' A Nothing value fails here, before any state changes, so the previous icon stays
                ' in place.
                Dim hIcon As IntPtr = value.GetHicon()
                _icon = value
                ' The new icon is sent before the old handle is destroyed, so the window is never
                ' left pointing at a freed icon.
                NativeMethods.SendMessage(CrmWindowHandle, NativeMethods.WM_SETICON, IntPtr.Zero, hIcon)
                If (_hIcon <> IntPtr.Zero) Then
                    NativeMethods.DestroyIcon(_hIcon)
                End If
                _hIcon = hIcon
            End Set
        End Property


        Public ReadOnly Property ZoomPercent() As Integer
            Get
                Return _zoomPercent
            End Get
        End Property
#End Region
#End Region


#Region " Methods "
#Region " Public "
        <ComVisible(True)> _
        Public Overridable Sub Initialise(ByVal ai_handle As Integer) Implements ICrmDotNetFrame.Initialise
            ' A failure in ShowFrame is passed to ExceptionManager, and Initialised is still
            ' raised afterwards, so subscribers cannot assume the frame is attached.
            Try
                ' COM passes the placeholder handle as an Integer, which is wrapped back into an
                ' IntPtr here.
                _crmPlaceholderHandle = New IntPtr(ai_handle)
                ShowFrame()
            Catch ex As Exception
                ExceptionManager.HandleError(ex)
            End Try

            OnInitialised(EventArgs.Empty)
        End Sub

        Public Sub SelectWindow()
            ' Repositions the MDI child window; the zero coordinates and sizes are passed together
            ' with the flag value 3.
            NativeMethods.SetWindowPos(CrmWindowHandle, IntPtr.Zero, 0, 0, 0, 0, 3UI)
        End Sub

#Region " Overridable "
        Protected Overridable Sub ShowFrame()
            ' Show runs first so the control has a window handle before SetParent reparents it
            ' into the placeholder.
            Show()
            NativeMethods.SetParent(Handle, _crmPlaceholderHandle)
            Location = New Point(0, 0)

            If _dotNetFrame IsNot Nothing Then
                ' Any earlier listener is detached first, so a repeated call leaves only one
                ' listener on the placeholder.
                _dotNetFrame.ReleaseHandle()
            End If

            _dotNetFrame = New WeldaVan.UI.Forms.CrmDotNetNativeFrame()
            _dotNetFrame.AssignHandle(_crmPlaceholderHandle)
            ' The control takes the placeholder's current size; later size changes arrive through
            ' _dotNetFrame_Resized.
            Size = _dotNetFrame.GetBounds().Size

            NotifyCrmHost(Handle)
        End Sub
#End Region
#End Region


#Region " Private "
        ''' <summary>
        ''' Passing Zero only flushes handles already queued; a non-zero handle is queued first and
        ''' then the whole queue is flushed.
        ''' </summary>
        Public Sub NotifyCrmHost(ByVal handle As IntPtr)
            ProcessNotifyQueue(handle)
        End Sub

        Private Sub ProcessNotifyQueue(ByVal handle As IntPtr)
            SyncLock _notifyQueue

                ' A Zero handle with an empty queue returns without looking up the root window.
                If handle = IntPtr.Zero Then
                    If _notifyQueue.Count = 0 Then
                        Return
                    End If
                Else
                    _notifyQueue.Add(handle)
                End If

                Dim rootWindow As IntPtr = FindRootWindow()
                ' If no marked host root is found, the queued handles are kept for a later retry
                ' rather than lost.
                If rootWindow = IntPtr.Zero Then Return

                For Each child As IntPtr In _notifyQueue
                    Debug.WriteLine("Notifying " & child.ToString() & " (" & Control.FromChildHandle(child).GetType().Name & ")")
                    ' Each queued child handle is sent as wParam, using message number 48059, to
                    ' the root host window.
                    NativeMethods.SendMessage(rootWindow, 48059, child, IntPtr.Zero)
                Next

                ' The queue is cleared only after every handle has been sent, so an early return
                ' above keeps all of them.
                _notifyQueue.Clear()
            End SyncLock
        End Sub

        Private Function FindRootWindow() As IntPtr
            Dim root As IntPtr = NativeMethods.GetAncestor(Handle, NativeMethods.GetAncestorFlags.GetRoot)

            ' The root is accepted only when it carries the "PSCRMHostForm" property with value 1;
            ' any other root yields Zero.
            If NativeMethods.GetProp(root, "PSCRMHostForm") = New IntPtr(1) Then
                Return root
            End If

            Return IntPtr.Zero
        End Function

        Private Sub FindParentWindow()
            Dim ipt_handle As IntPtr
            Dim ipt_prevhandle As IntPtr
            Dim ls_classname As String

            ' Before Initialise, the search starts from this control's own handle; after it, the
            ' search starts from the placeholder.
            If CrmPlaceholderHandle = IntPtr.Zero Then
                ipt_handle = Me.Handle
            Else
                ipt_handle = CrmPlaceholderHandle
            End If

            Do While ipt_handle <> IntPtr.Zero
                ipt_prevhandle = ipt_handle

                ' Example: placeholder → panel → child → MDIClient; when the parent read is
                ' MDIClient, the previous handle (child) is cached. If the chain ends at Zero,
                ' nothing is cached.
                ipt_handle = NativeMethods.GetParent(ipt_handle)
                ls_classname = NativeMethods.GetClassName(ipt_handle)
                If ls_classname = "MDIClient" Then
                    _crmWindowHandle = ipt_prevhandle
                    Return
                End If
            Loop
        End Sub

        Private Sub _dotNetFrame_Resized(sender As Object, e As ContentsResizedEventArgs) Handles _dotNetFrame.Resized
            Size = e.NewRectangle.Size
            ' A resize is the retry point for handles whose announcement failed earlier because
            ' the host root was not ready.
            ProcessNotifyQueue(IntPtr.Zero)
        End Sub
#End Region
#End Region


        Public Overridable Sub RedrawControl() Implements ICrmDotNetFrame.RedrawControl
            Refresh()
        End Sub

        Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
            ' Raises EscapePressed for the matching key message and still calls the base method,
            ' so normal key handling continues.
            If (m.Msg = 256) AndAlso (m.WParam = New IntPtr(27)) Then
                RaiseEvent EscapePressed(Me, EventArgs.Empty)
            End If
            Return MyBase.ProcessKeyPreview(m)
        End Function

        Public Overridable Sub SendMessage(ByVal messageId As Integer, Optional ByVal wparam As Integer = 0) Implements ICrmDotNetFrame.SendMessage
            ' Targets the placeholder window rather than the MDI child; the Integer wParam is
            ' widened to IntPtr and lParam is always Zero.
            NativeMethods.SendMessage(_crmPlaceholderHandle, messageId, New IntPtr(wparam), IntPtr.Zero)
        End Sub

        Public Overridable Sub SetZoomPercent(ByVal zoom As Integer)
            ' No range check is applied, and ZoomChanged fires even when the value is unchanged.
            _zoomPercent = zoom
            RaiseEvent ZoomChanged(Me, EventArgs.Empty)
        End Sub

        Public Overridable Sub Close()
            ' Posted rather than sent, so this returns before the host window processes the
            ' request.
            NativeMethods.PostMessage(CrmWindowHandle, 274UI, New IntPtr(61536), IntPtr.Zero)
        End Sub

        Public Overridable Sub Export(ByVal fileName As String, ByVal fileType As Sybase.DataWindow.FileSaveAsType, ByVal showDialog As Boolean) Implements ICrmDotNetFrame.Export

        End Sub

        Public Overridable Sub Print() Implements ICrmDotNetFrame.Print

        End Sub

        Public Overridable Sub SendTo(ByVal title As String, ByVal fileType As Sybase.DataWindow.FileSaveAsType, ByVal application As Enumerations.SendToApplication) Implements ICrmDotNetFrame.SendTo

        End Sub

        Public Overridable Sub Reload() Implements ICrmDotNetFrame.Reload

        End Sub


#Region " Protected "
        Protected Overridable Sub OnInitialised(ByVal e As EventArgs)
            RaiseEvent Initialised(Me, e)
        End Sub

        Protected Overridable Sub OnShown(ByVal e As EventArgs)
            RaiseEvent Shown(Me, e)
        End Sub

        Protected Overridable Sub OnActivated(ByVal e As EventArgs)
            RaiseEvent Activated(Me, e)
        End Sub

        Protected Overridable Sub OnDeactivated(ByVal e As EventArgs)
            RaiseEvent Deactivated(Me, e)
        End Sub

        Protected Overridable Sub OnClosing(ByVal e As CancelEventArgs)
            RaiseEvent Closing(Me, e)
        End Sub

        Protected Overridable Sub OnClosed(ByVal e As EventArgs)
            RaiseEvent Closed(Me, e)
        End Sub
#End Region

#Region " Public "
        Public Overridable Function AllowClose() As Boolean Implements ICrmDotNetFrame.AllowClose
            ' Any Closing handler can set Cancel to veto the close; this method only reports the
            ' answer and does not close anything.
            Dim e As New CancelEventArgs()
            OnClosing(e)
            Return Not e.Cancel
        End Function

        Public Overridable Sub TriggerShown() Implements ICrmDotNetFrame.TriggerShown
            OnShown(EventArgs.Empty)
        End Sub

        Public Overridable Sub TriggerClose() Implements ICrmDotNetFrame.TriggerClose
            OnClosed(EventArgs.Empty)
        End Sub

        Public Overridable Sub TriggerActivate() Implements ICrmDotNetFrame.TriggerActivate
            OnActivated(EventArgs.Empty)
        End Sub

        Public Overridable Sub TriggerDeactivate() Implements ICrmDotNetFrame.TriggerDeactivate
            OnDeactivated(EventArgs.Empty)
        End Sub


        Public Function GetHandle() As Integer Implements ICrmDotNetFrame.GetHandle
            ' Returned as an Integer to match the Integer handle type used across the COM
            ' interface.
            Return Handle.ToInt32()
        End Function
#End Region
    End Class
End Namespace
