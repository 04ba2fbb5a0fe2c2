' Shows a borderless popup list below a SearchDropDown, with one row for each entry in the
' parent's SearchItems and one highlighted row that the mouse or the Up and Down keys move.
' OnShown sizes the popup and hooks the parent's focus and key events, so typing stays in the
' parent while arrows and Enter reach the list. OnClosed unhooks those events. The popup closes on
' a click (the only path that sets DialogResult OK), on Enter, when the parent loses focus or its
' form deactivates, or, when there is no form, on messages that ParentNativeWindow subclasses see
' on the enclosing MDI child and the root window. SelectedIndex gives the caller the highlighted
' row.
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Native
Imports System.Windows.Forms
Imports WeldaVan.UI.Forms

Namespace CRM.Search.Controls
Public Class SearchDropDownForm
    Private Const WS_EX_TOOLWINDOW As Integer = &H80
    Private Const WS_EX_NOACTIVATE As Integer = &H8000000
    Private Const WS_CHILD As Integer = &H40000000

    Private _parent As SearchDropDown

    Private ReadOnly _selectedBackColor As Color = Color.FromArgb(CType(190, Byte), CType(230, Byte), CType(253, Byte))

    ''' <summary>
    ''' Starts at 0, so the first row is drawn highlighted until the mouse or the keys move it. It
    ''' becomes -1 once the mouse leaves every row.
    ''' </summary>
    Private _selectedIndex As Integer

    ''' <summary>
    ''' Set only when the parent has no form. They are released in OnClosed.
    ''' </summary>
    Private _parentWindow, _rootWindow As ParentNativeWindow


    Public Sub New(ByVal parent As SearchDropDown)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' ResizeRedraw repaints every row when OnShown changes Height.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

        _parent = parent

        TopMost = True

    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams

            ' Assigning replaces every inherited style bit with WS_CHILD alone. NOACTIVATE keeps
            ' the popup from taking activation from the window being typed in, and TOOLWINDOW
            ' keeps it off the taskbar.
            cp.Style = WS_CHILD
            cp.ExStyle = cp.ExStyle Or WS_EX_TOOLWINDOW Or WS_EX_NOACTIVATE

            Return cp
        End Get
    End Property

    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return _selectedIndex
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            MyBase.OnLoad(e)

            ' The filter is registered on each load with this popup and its owner, and sees
            ' application messages before any control does.
            Application.AddMessageFilter(New PopupWindowMessageFilter(Me, _parent))

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        Try
            MyBase.OnResize(e)

            ' Undoes any maximize or minimize, so the popup keeps the height OnShown gives it.
            WindowState = FormWindowState.Normal
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        Try
            MyBase.OnShown(e)

            ' Only OnClick changes this to OK, so closing by Enter, focus loss or deactivation
            ' reports Cancel.
            DialogResult = DialogResult.Cancel

            ' One row per item. With a 16-pixel item height and 5 items, Height is 80.
            Height = GetItemHeight() * _parent.SearchItems.Count

            Dim form As Form = _parent.FindForm()

            If form IsNot Nothing Then
                AddHandler form.Deactivate, AddressOf ParentForm_Deactivate
            Else

                ' With no hosting form, deactivation is watched natively instead. FindParentWindow
                ' returns Zero when no MDIClient ancestor exists.
                _parentWindow = New ParentNativeWindow(Me)
                Dim handle As IntPtr = FindParentWindow(_parent.Handle)
                _parentWindow.AssignHandle(handle)

                ' Get root window too
                _rootWindow = New ParentNativeWindow(Me)
                handle = FindRootWindow(handle)
                _rootWindow.AssignHandle(handle)
            End If


            ' Keys are forwarded so the list responds while the parent keeps focus.
            AddHandler _parent.LostFocus, AddressOf ParentForm_Deactivate
            AddHandler _parent.KeyDown, AddressOf Parent_KeyDown
            AddHandler _parent.KeyPress, AddressOf Parent_KeyPress
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        Try

            Dim form As Form = _parent.FindForm()

            If form IsNot Nothing Then
                ' Removes the same handlers OnShown added, so a closed popup no longer reacts to
                ' the parent.
                RemoveHandler form.Deactivate, AddressOf ParentForm_Deactivate
            End If

            RemoveHandler _parent.LostFocus, AddressOf ParentForm_Deactivate
            RemoveHandler _parent.KeyDown, AddressOf Parent_KeyDown
            RemoveHandler _parent.KeyPress, AddressOf Parent_KeyPress

            If _parentWindow IsNot Nothing Then
                ' ReleaseHandle detaches the subclass, so the native window's messages stop
                ' reaching this popup.
                _parentWindow.ReleaseHandle()
            End If
            If _rootWindow IsNot Nothing Then
                _rootWindow.ReleaseHandle()
            End If

            MyBase.OnClosed(e)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        Try
            MyBase.OnMouseMove(e)

            ' Maps the mouse Y to a row. With an item height of 16, Y = 0..15 gives 0, Y = 16..31
            ' gives 1.
            _selectedIndex = CInt(Math.Floor(e.Y / GetItemHeight()))

            ' Rows outside 0..Count-1 clear the highlight. For example, Y = 100 with 5 rows of 16
            ' gives row 6, which becomes -1.
            If _selectedIndex >= _parent.SearchItems.Count OrElse _selectedIndex < 0 Then
                _selectedIndex = -1
            End If

            Invalidate()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Try
            MyBase.OnKeyPress(e)

            ' Enter closes without setting OK, so DialogResult stays as OnShown left it.
            If e.KeyChar = ChrW(13) Then
                Close()
                Return
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Try
            MyBase.OnClick(e)

            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        Try
            MyBase.OnKeyDown(e)

            If e.KeyCode = Keys.Up Then

                ' Up from row 0 or from -1 wraps to the last row: with 5 items it becomes 4.
                If _selectedIndex < 1 Then
                    _selectedIndex = _parent.SearchItems.Count - 1
                Else
                    _selectedIndex -= 1
                End If

            ElseIf e.KeyCode = Keys.Down Then

                ' Down from the last row wraps to 0. From -1 it moves to 0.
                If _selectedIndex = _parent.SearchItems.Count - 1 Then
                    _selectedIndex = 0
                Else
                    _selectedIndex += 1
                End If
            Else
                ' Other keys leave the selection alone and skip the repaint.
                Return
            End If

            Invalidate()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Try
            MyBase.OnPaint(e)
            e.Graphics.Clear(BackColor)
            Dim itemHeight As Integer = GetItemHeight()
            ' rect moves down by one item height for each row, so row i is drawn at i times
            ' itemHeight, with its text centered vertically.
            Dim rect As New Rectangle(0, 0, Width, itemHeight)
            Dim stringFormat As New StringFormat()
            stringFormat.LineAlignment = StringAlignment.Center

            Using selectedBackgroundBrush As New SolidBrush(_selectedBackColor)
                For i As Integer = 0 To _parent.SearchItems.Count - 1
                    Dim top As Integer = i * itemHeight


                    If i = _selectedIndex Then
                        e.Graphics.FillRectangle(selectedBackgroundBrush, rect)
                    End If

                    e.Graphics.DrawString(_parent.SearchItems(i).ToString(), _parent.Font, Brushes.Black, rect, stringFormat)

                    rect.Offset(0, itemHeight)

                Next

            End Using


            Using borderPen As New Pen(Color.FromKnownColor(KnownColor.ActiveBorder))
                ' Subtracting 1 keeps the right and bottom edges of the border inside the client
                ' area.
                e.Graphics.DrawRectangle(borderPen, 0, 0, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ParentForm_Deactivate(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Shared by form deactivation and the parent's LostFocus.
            Close()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub Parent_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            OnKeyDown(e)
            ' Handled is set for every key, including those OnKeyDown ignores.
            e.Handled = True
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub Parent_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Try
            OnKeyPress(e)
            ' Only Enter is marked handled, so other characters still reach the parent's text.
            If e.KeyChar = ChrW(13) Then
                e.Handled = True
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Function GetItemHeight() As Integer
        ' Font line height plus 3 pixels of spacing, rounded by CInt: 13.0 gives 16. OnShown,
        ' OnMouseMove and OnPaint all depend on this value.
        Return CInt((_parent.Font.GetHeight() + 3))
    End Function

    ''' <summary>
    ''' Walks up with GetParent until the next ancestor's class is MDIClient, then returns the
    ''' window just below it. For example, starting from a control inside a child form whose parent
    ''' is MDIClient returns that child form. If the chain ends first, result stays IntPtr.Zero.
    ''' </summary>
    Private Function FindParentWindow(ByVal handle As IntPtr) As IntPtr
        Dim result As IntPtr

        Dim h As IntPtr = handle
        While h <> IntPtr.Zero

            Dim child As IntPtr = h
            h = NativeMethods.GetParent(h)

            Dim name As String = NativeMethods.GetClassName(h)
            If name = "MDIClient" Then
                result = child
                Exit While
            End If


        End While

        Return result

    End Function

    ''' <summary>
    ''' Takes the top-level ancestor and returns it only when its PSCRMHostForm window property
    ''' equals 1. Otherwise it returns Zero.
    ''' </summary>
    Private Function FindRootWindow(ByVal handle As IntPtr) As IntPtr
        Dim result As IntPtr

        Dim h As IntPtr = NativeMethods.GetAncestor(handle, NativeMethods.GetAncestorFlags.GetRoot)

        Dim atomHandle As New IntPtr(1)

        Dim value As IntPtr = NativeMethods.GetProp(h, "PSCRMHostForm")
        If value = atomHandle Then
            result = h
        Else
            result = IntPtr.Zero
        End If

        Return result

    End Function


    ''' <summary>
    ''' Subclasses a native window so the popup closes when that window is destroyed, closed or
    ''' deactivated, or when another MDI child activates. Every message still goes on to the base
    ''' WndProc.
    ''' </summary>
    Private Class ParentNativeWindow
        Inherits NativeWindow

        Private ReadOnly _parent As SearchDropDownForm
        Private _messages As New List(Of String)

        Public Sub New(ByVal parent As SearchDropDownForm)
            MyBase.New()
            _parent = parent
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)

            Dim msgString As String = m.ToString()

            If Not _messages.Contains(msgString) Then
                _messages.Add(m.ToString())
            End If

            Select Case m.Msg
                Case NativeMethods.WM_MDIACTIVATE
                    ' LParam is the MDI child being activated. Any different, nonzero child closes
                    ' the popup.
                    If m.LParam <> IntPtr.Zero AndAlso MyBase.Handle <> m.LParam Then
                        _parent.Close()
                    End If

                Case &H2, &H10, &H1C, &H86 ' WM_DESTROY, WM_CLOSE, WM_ACTIVATEAPP, WM_NCACTIVATE
                    _parent.Close()
                    Exit Select

                Case &H6 ' WM_ACTIVATE
                    ' A WParam of zero means the window is losing activation.
                    If m.WParam = IntPtr.Zero Then
                        _parent.Close()
                    End If
                    Exit Select
                Case Else
                    Exit Select
            End Select

            MyBase.WndProc(m)

        End Sub
    End Class

End Class
End Namespace
