' Answers Win32 window calls from Windows Forms state. Most calls resolve their handle to a
' control through Find, read or change that control, and return what the Win32 call would, while a
' zero handle or one that is not found gives 0, Nothing, False or "". Shared state is limited to a
' property table for GetProp and SetProp and the set of handles whose redraw is off, which
' SendMessage keeps for WM_SETREDRAW. SendMessage and GetWindowThreadProcessId run on the window's
' own thread when called from another, and PostMessage queues SendMessage there.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Native
    ''' <summary>
    ''' The window calls the UI makes (user32 on Windows). There is no user32 here, so each call has
    ''' the same effect on this process's own windows through Windows Forms: a handle is looked up
    ''' with Control.FromHandle, and a handle that is not one of this process's windows is left
    ''' alone (the call answers 0 / Nothing).
    ''' </summary>
    Public NotInheritable Class NativeMethods
        ''' <summary>
        ''' Message numbers as Win32 defines them; SendMessage carries out the ones it recognises
        ''' itself and passes the rest to WndProc.
        ''' </summary>
        Public Const WM_SETTEXT As UInteger = &HC
        Public Const WM_SETREDRAW As UInteger = &HB
        Public Const WM_SETICON As UInteger = &H80
        Public Const WM_CUT As UInteger = &H300
        Public Const WM_COPY As UInteger = &H301
        Public Const WM_PASTE As UInteger = &H302
        Public Const EM_SETSEL As UInteger = &HB1
        Public Const EM_UNDO As UInteger = &HC7
        Public Const EM_REDO As UInteger = &H454
        Public Const WM_DESTROY As Integer = &H2
        Public Const WM_MDICREATE As Integer = &H220
        Public Const WM_MDIDESTROY As Integer = &H221
        Public Const WM_MDIACTIVATE As Integer = &H222
        Public Const WM_MDINEXT As Integer = &H224
        ''' <summary>
        ''' Style bits as Long, matching WindowStyles below; GetWindowLong and SetWindowLong combine
        ''' both forms.
        ''' </summary>
        Public Const WS_CAPTION As Long = &HC00000
        Public Const WS_SYSMENU As Long = &H80000
        Public Const WS_MINIMIZEBOX As Long = &H20000
        Public Const WS_MAXIMIZEBOX As Long = &H10000

        ''' <summary>
        ''' GetWindowLong and SetWindowLong answer only GWL_STYLE; any other index reads as 0 and
        ''' changes nothing.
        ''' </summary>
        Public Enum WindowLongFlags
            GWL_EXSTYLE = -20
            GWL_STYLE = -16
        End Enum

        <Flags>
        Public Enum WindowStyles As Long
            WS_MAXIMIZEBOX = &H10000
            WS_MINIMIZEBOX = &H20000
            WS_SYSMENU = &H80000
            WS_CAPTION = &HC00000
            WS_VISIBLE = &H10000000
            WS_CHILD = &H40000000
        End Enum

        ''' <summary>
        ''' ShowWindow maps these commands onto Show, Hide and Form.WindowState.
        ''' </summary>
        Public Enum ShowWindowCommands
            Hide = 0
            Normal = 1
            ShowMinimized = 2
            Maximize = 3
            ShowNoActivate = 4
            Show = 5
            Minimize = 6
            ShowMinNoActive = 7
            ShowNA = 8
            Restore = 9
        End Enum

        <Flags>
        Public Enum RedrawWindowFlags As UInteger
            Invalidate = &H1
            AllChildren = &H80
            UpdateNow = &H100
        End Enum

        ''' <summary>
        ''' Only the show command and the restored bounds are kept, as GetPlacement fills them.
        ''' </summary>
        Public Structure WINDOWPLACEMENT
            Public showCmd As ShowWindowCommands
            Public normalPosition As Rectangle
        End Structure

        Public Enum GetAncestorFlags
            GetParent = 1
            GetRoot = 2
            GetRootOwner = 3
        End Enum

        ''' <summary>
        ''' Sequential layout with the fields in Win32 RECT order: left, top, right, bottom.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer

            Public Function ToRectangle() As Rectangle
                ' Right and Bottom are edges, not sizes: Left 10 and Right 30 give a Width of 20.
                Return Rectangle.FromLTRB(Left, Top, Right, Bottom)
            End Function
        End Structure

        ''' <summary>
        ''' Flags that SetWindowPos acts on, with the Win32 bit values.
        ''' </summary>
        <Flags>
        Public Enum SetWindowPosFlags As UInteger
            SWP_NOSIZE = &H1
            SWP_NOMOVE = &H2
            SWP_NOZORDER = &H4
            SWP_NOACTIVATE = &H10
            SWP_FRAMECHANGED = &H20
            SWP_SHOWWINDOW = &H40
            SWP_HIDEWINDOW = &H80
        End Enum

        ''' <summary>
        ''' Window properties keyed by handle and lower-cased name, so "Tag" and "TAG" share one
        ''' entry; the lock guards calls from several threads.
        ''' </summary>
        Private Shared ReadOnly _props As New Dictionary(Of Tuple(Of IntPtr, String), IntPtr)
        ''' <summary>
        ''' WndProc is protected, so it is reached through reflection to deliver messages that
        ''' SendMessage does not handle itself.
        ''' </summary>
        Private Shared ReadOnly _wndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
        ''' <summary>
        ''' Handles whose redraw is off, so that repeated WM_SETREDRAW(0) calls suspend layout only
        ''' once.
        ''' </summary>
        Private Shared ReadOnly _redrawOff As New HashSet(Of IntPtr)

        ''' <summary>
        ''' Only shared members, so no instances are made.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Shared Function Find(hWnd As IntPtr) As Control
            ' A zero handle stands for no window and is never looked up.
            If hWnd = IntPtr.Zero Then Return Nothing
            Try
                Return Control.FromHandle(hWnd)
            Catch ex As InvalidCastException
                ' A window subclassed with a NativeWindow: Mono then finds that NativeWindow for
                ' the handle, not the control. The control is found among the open forms' controls.
                For Each form As Form In Application.OpenForms
                    Dim found = FindIn(form, hWnd)
                    If found IsNot Nothing Then Return found
                Next
                Return Nothing
            End Try
        End Function

        Private Shared Function FindIn(parent As Control, hWnd As IntPtr) As Control
            ' Only controls whose handle already exists are compared, so the search never creates
            ' a handle.
            If parent.IsHandleCreated AndAlso parent.Handle = hWnd Then Return parent
            For Each child As Control In parent.Controls
                Dim found = FindIn(child, hWnd)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Delivers a message to one of this process's windows and returns its result. WM_SETREDRAW,
        ''' WM_SETTEXT and WM_SETICON are carried out directly, and so are the edit messages (cut, copy,
        ''' paste, select, undo, redo) to a text box, which Windows' edit controls answer; others go to
        ''' the window's WndProc.
        ''' </summary>
        Public Shared Function SendMessage(hWnd As IntPtr, msg As UInteger, wParam As IntPtr, lParam As IntPtr) As IntPtr
            Dim target = Find(hWnd)
            If target Is Nothing Then Return IntPtr.Zero
            ' A control used from another thread is reached on its own thread; Invoke blocks until
            ' the message is handled there and returns its result.
            If target.InvokeRequired Then Return CType(target.Invoke(Function() SendMessage(hWnd, msg, wParam, lParam)), IntPtr)

            Select Case msg
                Case WM_SETREDRAW
                    If wParam = IntPtr.Zero Then
                        ' HashSet.Add is False for a handle already off, so a second off message
                        ' does not nest another SuspendLayout; the on message resumes once and
                        ' repaints the children too.
                        If _redrawOff.Add(hWnd) Then target.SuspendLayout()
                    ElseIf _redrawOff.Remove(hWnd) Then
                        target.ResumeLayout(True)
                        target.Invalidate(True)
                    End If
                    Return IntPtr.Zero
                Case WM_SETTEXT
                    ' lParam points to the new text, read as a native string.
                    target.Text = Marshal.PtrToStringAuto(lParam)
                    Return New IntPtr(1)
                Case WM_SETICON
                    Dim form = TryCast(target, Form)
                    ' Icon.FromHandle wraps the handle given in lParam; a zero handle or a target
                    ' that is not a form leaves the icon unchanged.
                    If form IsNot Nothing AndAlso lParam <> IntPtr.Zero Then form.Icon = Icon.FromHandle(lParam)
                    Return IntPtr.Zero
            End Select
            Dim edit = TryCast(target, TextBoxBase)
            If edit IsNot Nothing Then
                Select Case msg
                    Case WM_CUT : edit.Cut() : Return IntPtr.Zero
                    Case WM_COPY : edit.Copy() : Return IntPtr.Zero
                    Case WM_PASTE : edit.Paste() : Return IntPtr.Zero
                    Case EM_UNDO : edit.Undo() : Return New IntPtr(1)
                    Case EM_REDO
                        Dim rich = TryCast(edit, RichTextBox)
                        If rich IsNot Nothing Then rich.Redo()
                        ' Only a RichTextBox can redo, so the result is 1 for a rich text box and
                        ' 0 otherwise.
                        Return New IntPtr(If(rich Is Nothing, 0, 1))
                    Case EM_SETSEL
                        ' Start -1 removes the selection; end -1 selects to the end of the text.
                        Dim start = wParam.ToInt32(), [end] = lParam.ToInt32()
                        If start < 0 Then
                            edit.SelectionLength = 0
                        Else
                            ' The end is exclusive: start 2 and end 5 select 3 characters; end -1
                            ' runs to TextLength.
                            edit.Select(start, If([end] < 0, edit.TextLength, [end]) - start)
                        End If
                        Return IntPtr.Zero
                End Select
            End If

            ' Message is a structure, so it travels in the args array and the result WndProc sets
            ' is read back from args(0) after the call.
            Dim m = Message.Create(hWnd, CInt(msg), wParam, lParam)
            Dim args As Object() = {m}
            _wndProc.Invoke(target, args)
            Return CType(args(0), Message).Result
        End Function

        ''' <summary>Like SendMessage, but the window handles the message later, on its own thread.</summary>
        Public Shared Function PostMessage(hWnd As IntPtr, msg As UInteger, wParam As IntPtr, lParam As IntPtr) As Boolean
            Dim target = Find(hWnd)
            ' BeginInvoke needs an existing handle, so a window without one reports False and gets
            ' nothing.
            If target Is Nothing OrElse Not target.IsHandleCreated Then Return False
            ' The message is handled later through SendMessage on the window's thread, and its
            ' result is dropped.
            target.BeginInvoke(New Action(Sub() SendMessage(hWnd, msg, wParam, lParam)))
            Return True
        End Function

        Public Shared Function GetParent(hWnd As IntPtr) As IntPtr
            Dim target = Find(hWnd)
            ' A top-level window, or a handle not found, has parent 0.
            If target Is Nothing OrElse target.Parent Is Nothing Then Return IntPtr.Zero
            Return target.Parent.Handle
        End Function

        Public Shared Function GetAncestor(hWnd As IntPtr, flags As GetAncestorFlags) As IntPtr
            Dim target = Find(hWnd)
            If target Is Nothing Then Return IntPtr.Zero
            ' GetParent returns the direct parent; GetRoot and GetRootOwner first walk up to the
            ' outermost control.
            If flags = GetAncestorFlags.GetParent Then Return GetParent(hWnd)
            While target.Parent IsNot Nothing
                target = target.Parent
            End While
            ' GetRootOwner then follows Form.Owner, e.g. a dialog owned by the main form resolves
            ' to the main form.
            If flags = GetAncestorFlags.GetRootOwner Then
                Dim form = TryCast(target, Form)
                While form IsNot Nothing AndAlso form.Owner IsNot Nothing
                    form = form.Owner
                    target = form
                End While
            End If
            Return target.Handle
        End Function

        ''' <summary>The window's class: here the name of the control's type.</summary>
        Public Shared Function GetClassName(hWnd As IntPtr) As String
            Dim target = Find(hWnd)
            If target Is Nothing Then Return ""
            ' The class name is the control's .NET type name, which FindWindowEx compares against.
            Return target.GetType().Name
        End Function

        Public Shared Function GetProp(hWnd As IntPtr, name As String) As IntPtr
            Dim value As IntPtr
            SyncLock _props
                ' An unset property, or one on an unknown handle, reads as 0.
                If _props.TryGetValue(Tuple.Create(hWnd, name.ToLowerInvariant()), value) Then Return value
            End SyncLock
            Return IntPtr.Zero
        End Function

        Public Shared Function SetProp(hWnd As IntPtr, name As String, data As IntPtr) As Boolean
            SyncLock _props
                ' Setting a name again overwrites it; the window does not have to be found for
                ' this to work.
                _props(Tuple.Create(hWnd, name.ToLowerInvariant())) = data
            End SyncLock
            Return True
        End Function

        Public Shared Function SetWindowText(hWnd As IntPtr, text As String) As Boolean
            Dim target = Find(hWnd)
            If target Is Nothing Then Return False
            ' Unlike the WM_SETTEXT route, the text arrives as a managed string.
            target.Text = text
            Return True
        End Function

        Public Shared Function DestroyIcon(hIcon As IntPtr) As Boolean
            ' Nothing is freed here and the call always reports success.
            Return True
        End Function

        Public Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, x As Integer, y As Integer, cx As Integer, cy As Integer, flags As UInteger) As Boolean
            Dim target = Find(hWnd)
            If target Is Nothing Then Return False
            ' The move and size each apply unless their NO flag is set; x, y, cx and cy are in the
            ' parent's coordinates, as Location and Size are.
            If (flags And SetWindowPosFlags.SWP_NOMOVE) = 0 Then target.Location = New Point(x, y)
            If (flags And SetWindowPosFlags.SWP_NOSIZE) = 0 Then target.Size = New Size(cx, cy)
            ' Show and hide are applied in that order, so with both flags set the window ends up
            ' hidden.
            If (flags And SetWindowPosFlags.SWP_SHOWWINDOW) <> 0 Then target.Show()
            If (flags And SetWindowPosFlags.SWP_HIDEWINDOW) <> 0 Then target.Hide()
            Return True
        End Function

        ''' <summary>Moves a window into another of this process's windows; returns the old parent.</summary>
        Public Shared Function SetParent(hWndChild As IntPtr, hWndNewParent As IntPtr) As IntPtr
            Dim child = Find(hWndChild)
            If child Is Nothing Then Return IntPtr.Zero
            ' The old parent is recorded before anything changes, so the caller can move the
            ' window back.
            Dim oldParent = If(child.Parent Is Nothing, IntPtr.Zero, child.Parent.Handle)
            Dim newParent = Find(hWndNewParent)
            If newParent IsNot Nothing Then
                Dim form = TryCast(child, Form)
                ' A form has to stop being top-level before Windows Forms accepts a parent for it.
                If form IsNot Nothing Then form.TopLevel = False
                ' If the new parent is not found, the child stays where it is and the old parent
                ' is still returned.
                child.Parent = newParent
            End If
            Return oldParent
        End Function

        Public Shared Function GetClientRect(hWnd As IntPtr, ByRef rect As RECT) As Boolean
            Dim target = Find(hWnd)
            If target Is Nothing Then Return False
            ' ClientRectangle starts at 0,0, so Left and Top are always 0 and Right and Bottom are
            ' the client width and height.
            Dim area = target.ClientRectangle
            rect = New RECT With {.Left = area.Left, .Top = area.Top, .Right = area.Right, .Bottom = area.Bottom}
            Return True
        End Function

        ''' <summary>A system colour as a Win32 COLORREF (0x00BBGGRR).</summary>
        Public Shared Function GetSysColor(index As Integer) As Integer
            Dim colour As Color
            Select Case index
                Case 5 : colour = SystemColors.Window
                Case 8 : colour = SystemColors.WindowText
                Case 13 : colour = SystemColors.Highlight
                Case 14 : colour = SystemColors.HighlightText
                Case 15 : colour = SystemColors.Control
                Case 16 : colour = SystemColors.ControlDark
                Case 17 : colour = SystemColors.GrayText
                Case 18 : colour = SystemColors.ControlText
                Case 20 : colour = SystemColors.ControlLightLight
                Case Else : colour = SystemColors.Control
            End Select
            ' Indices not listed fall back on the Control colour. ToWin32 puts red in the low
            ' byte, so pure red (255,0,0) becomes 0x000000FF.
            Return ColorTranslator.ToWin32(colour)
        End Function

        ''' <summary>The window's style bits, as far as Windows Forms has them.</summary>
        Public Shared Function GetWindowLong(hWnd As IntPtr, index As Integer) As Integer
            Dim target = Find(hWnd)
            If target Is Nothing Then Return 0
            ' Only the style index is answered; GWL_EXSTYLE and other indices give 0.
            If index <> WindowLongFlags.GWL_STYLE Then Return 0
            Dim style As Long = 0
            Dim form = TryCast(target, Form)
            If target.Visible Then style = style Or WindowStyles.WS_VISIBLE
            ' Anything that is not a top-level form counts as a child window.
            If form Is Nothing OrElse Not form.TopLevel Then style = style Or WindowStyles.WS_CHILD
            If form IsNot Nothing AndAlso form.FormBorderStyle <> FormBorderStyle.None Then
                ' A form with a border counts as having a caption, and its box flags add the menu,
                ' minimise and maximise bits.
                style = style Or WS_CAPTION
                If form.ControlBox Then style = style Or WS_SYSMENU
                If form.MinimizeBox Then style = style Or WS_MINIMIZEBOX
                If form.MaximizeBox Then style = style Or WS_MAXIMIZEBOX
            End If
            ' For a visible sizable top-level form with all its boxes this is 0x10CB0000; the mask
            ' keeps CInt from overflowing.
            Return CInt(style And &H7FFFFFFF)
        End Function

        ''' <summary>Applies the child, caption and box bits of a new style to a form; returns the old style.</summary>
        Public Shared Function SetWindowLong(hWnd As IntPtr, index As Integer, value As IntPtr) As Integer
            ' The old style is read before any change, so it is what the call returns.
            Dim previous = GetWindowLong(hWnd, index)
            Dim form = TryCast(Find(hWnd), Form)
            ' Only forms and only GWL_STYLE are changed; anything else just reports the old style.
            If form Is Nothing OrElse index <> WindowLongFlags.GWL_STYLE Then Return previous
            Dim style = value.ToInt64()
            Dim isChild = (style And WindowStyles.WS_CHILD) <> 0
            ' TopLevel is brought in line with the WS_CHILD bit, but a form that is an MDI child
            ' is not switched.
            If isChild <> Not form.TopLevel AndAlso Not form.IsMdiChild Then form.TopLevel = Not isChild
            ' Removing the caption removes the border; restoring it gives a Sizable border only to
            ' a form that had none, and any other border style is kept.
            If (style And WS_CAPTION) = 0 Then
                form.FormBorderStyle = FormBorderStyle.None
            ElseIf form.FormBorderStyle = FormBorderStyle.None Then
                form.FormBorderStyle = FormBorderStyle.Sizable
            End If
            form.ControlBox = (style And WS_SYSMENU) <> 0
            form.MinimizeBox = (style And WS_MINIMIZEBOX) <> 0
            form.MaximizeBox = (style And WS_MAXIMIZEBOX) <> 0
            Return previous
        End Function

        Public Shared Function SetWindowLong(hWnd As IntPtr, index As Integer, value As Integer) As Integer
            ' The Integer form widens the value to an IntPtr and shares the same handling.
            Return SetWindowLong(hWnd, index, New IntPtr(value))
        End Function

        Public Shared Function ShowWindow(hWnd As IntPtr, cmd As ShowWindowCommands) As Boolean
            Dim target = Find(hWnd)
            If target Is Nothing Then Return False
            ' As in Win32, the result tells whether the window was visible before the call, not
            ' whether the call succeeded.
            Dim wasVisible = target.Visible
            Dim form = TryCast(target, Form)
            Select Case cmd
                Case ShowWindowCommands.Hide
                    target.Hide()
                Case ShowWindowCommands.ShowMinimized, ShowWindowCommands.Minimize, ShowWindowCommands.ShowMinNoActive
                    ' The minimise commands only change a form's WindowState; any other control is
                    ' left as it is.
                    If form IsNot Nothing Then form.WindowState = FormWindowState.Minimized
                Case ShowWindowCommands.Maximize
                    target.Show()
                    If form IsNot Nothing Then form.WindowState = FormWindowState.Maximized
                Case ShowWindowCommands.Normal, ShowWindowCommands.Restore
                    target.Show()
                    If form IsNot Nothing Then form.WindowState = FormWindowState.Normal
                Case Else
                    ' Show, ShowNA, ShowNoActivate and any other command all just show the window.
                    target.Show()
            End Select
            Return wasVisible
        End Function

        Public Shared Function GetPlacement(hWnd As IntPtr) As WINDOWPLACEMENT
            ' Starts as Normal, so a handle that is not found gives Normal with an empty
            ' rectangle.
            Dim placement As New WINDOWPLACEMENT With {.showCmd = ShowWindowCommands.Normal}
            Dim target = Find(hWnd)
            If target Is Nothing Then Return placement
            Dim form = TryCast(target, Form)
            ' RestoreBounds keeps a form's normal size while it is minimised or maximised; other
            ' controls report their current bounds.
            placement.normalPosition = If(form IsNot Nothing, form.RestoreBounds, target.Bounds)
            ' A hidden window reports Hide even when it is minimised or maximised.
            If Not target.Visible Then
                placement.showCmd = ShowWindowCommands.Hide
            ElseIf form IsNot Nothing AndAlso form.WindowState = FormWindowState.Minimized Then
                placement.showCmd = ShowWindowCommands.ShowMinimized
            ElseIf form IsNot Nothing AndAlso form.WindowState = FormWindowState.Maximized Then
                placement.showCmd = ShowWindowCommands.Maximize
            End If
            Return placement
        End Function

        Public Shared Function BringWindowToTop(hWnd As IntPtr) As Boolean
            Dim target = Find(hWnd)
            If target Is Nothing Then Return False
            ' BringToFront raises the control within its parent's z-order, or raises the form when
            ' it is top-level.
            target.BringToFront()
            Return True
        End Function

        Public Shared Function EnableWindow(hWnd As IntPtr, enable As Boolean) As Boolean
            Dim target = Find(hWnd)
            If target Is Nothing Then Return False
            ' As in Win32, the result is whether the window was disabled before the call.
            Dim wasDisabled = Not target.Enabled
            target.Enabled = enable
            Return wasDisabled
        End Function

        Public Shared Function RedrawWindow(hWnd As IntPtr, rect As IntPtr, region As IntPtr, flags As RedrawWindowFlags) As Boolean
            Dim target = Find(hWnd)
            If target Is Nothing Then Return False
            ' The whole control is invalidated, with its children only when AllChildren is set;
            ' UpdateNow then paints at once instead of waiting.
            target.Invalidate((flags And RedrawWindowFlags.AllChildren) <> 0)
            If (flags And RedrawWindowFlags.UpdateNow) <> 0 Then target.Update()
            Return True
        End Function

        ''' <summary>The window's text; Nothing when it has none (the copy falls back on it only when there is text).</summary>
        Public Shared Function GetWindowText(hWnd As IntPtr) As String
            Dim target = Find(hWnd)
            ' An empty text is reported as Nothing, just as a missing window is.
            Return If(target Is Nothing OrElse target.Text = "", Nothing, target.Text)
        End Function

        Public Shared Function GetWindowIcon(hWnd As IntPtr) As Image
            Dim form = TryCast(Find(hWnd), Form)
            If form Is Nothing OrElse form.Icon Is Nothing Then Return Nothing
            ' Returns a new bitmap drawn from the form's icon; a control that is not a form has
            ' none.
            Return form.Icon.ToBitmap()
        End Function

        ''' <summary>The first child of parent (after childAfter) whose class (type name) or text matches.</summary>
        Public Shared Function FindWindowEx(hWndParent As IntPtr, hWndChildAfter As IntPtr, className As String, windowName As String) As IntPtr
            Dim parent = Find(hWndParent)
            If parent Is Nothing Then Return IntPtr.Zero
            ' With a zero childAfter the search starts at the first child; otherwise children are
            ' skipped up to and including childAfter.
            Dim passed = hWndChildAfter = IntPtr.Zero
            For Each child As Control In parent.Controls
                If Not passed Then
                    passed = child.Handle = hWndChildAfter
                    Continue For
                End If
                ' A Nothing class or name matches anything; the class compare ignores case and the
                ' text compare does not.
                If (className Is Nothing OrElse String.Equals(child.GetType().Name, className, StringComparison.OrdinalIgnoreCase)) AndAlso
                   (windowName Is Nothing OrElse child.Text = windowName) Then Return child.Handle
            Next
            Return IntPtr.Zero
        End Function

        ''' <summary>The control that has the keyboard focus in the active window (as GetActiveWindow finds it), down to
        ''' the innermost one, such as a grid's edit box.</summary>
        Public Shared Function GetFocus() As IntPtr
            ' The search starts from the active form and descends through each child that contains
            ' the focus, e.g. form, then grid, then the grid's edit box.
            Dim focused = Find(GetActiveWindow())
            If focused Is Nothing Then Return IntPtr.Zero
            Do
                Dim inner = focused.Controls.Cast(Of Control)().FirstOrDefault(Function(c) c.ContainsFocus)
                If inner Is Nothing Then Exit Do
                focused = inner
            Loop
            Return focused.Handle
        End Function

        Public Shared Function GetCurrentThreadId() As UInteger
            ' Managed thread ids stand in for Win32 thread ids, matching GetWindowThreadProcessId.
            Return CUInt(Threading.Thread.CurrentThread.ManagedThreadId)
        End Function

        ''' <summary>The thread that made the window (managed thread ids, as GetCurrentThreadId).</summary>
        Public Shared Function GetWindowThreadProcessId(hWnd As IntPtr, processId As IntPtr) As UInteger
            Dim target = Find(hWnd)
            If target Is Nothing Then Return 0UI
            ' When called from another thread, the id is read on the window's own thread by
            ' running the lookup there.
            If target.InvokeRequired Then Return CUInt(target.Invoke(Function() Threading.Thread.CurrentThread.ManagedThreadId))
            Return GetCurrentThreadId()
        End Function

        ''' <summary>All of this process's windows share one input queue already.</summary>
        Public Shared Function AttachThreadInput(idAttach As UInteger, idAttachTo As UInteger, attach As Boolean) As Boolean
            ' Nothing needs attaching, so this always reports success.
            Return True
        End Function

        Public Shared Function ReleaseCapture() As Boolean
            Dim focused = Find(GetFocus())
            ' Only the focused control's mouse capture is released.
            If focused IsNot Nothing Then focused.Capture = False
            Return True
        End Function

        ''' <summary>Windows Forms draws its own menus: a window has no native menu here.</summary>
        Public Shared Function GetMenu(hWnd As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Public Shared Function SetMenu(hWnd As IntPtr, hMenu As IntPtr) As Boolean
            ' Reports success exactly when the window exists; no menu is attached.
            Return Find(hWnd) IsNot Nothing
        End Function

        Public Shared Function DestroyMenu(hMenu As IntPtr) As Boolean
            ' Succeeds for any non-zero menu handle; nothing is freed.
            Return hMenu <> IntPtr.Zero
        End Function

        ''' <summary>Visual themes are Windows' own; the controls keep their Windows Forms look.</summary>
        Public Shared Function SetWindowTheme(hWnd As IntPtr, subAppName As String, subIdList As String) As Integer
            ' Returns 0, the Win32 success code, without changing anything.
            Return 0
        End Function

        Public Shared Function GetActiveWindow() As IntPtr
            ' Without a window manager (a bare X display) no form is marked active: the form holding the focus is.
            Dim active = If(Form.ActiveForm, Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.ContainsFocus))
            Return If(active Is Nothing, IntPtr.Zero, active.Handle)
        End Function

        Public Shared Function GetForegroundWindow() As IntPtr
            ' Foreground and active window are treated as the same here.
            Return GetActiveWindow()
        End Function

        Public Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
            ' Only forms can be activated; other controls report False.
            Dim target = TryCast(Find(hWnd), Form)
            If target Is Nothing Then Return False
            target.Activate()
            Return True
        End Function
    End Class
End Namespace
