' Hosts a BaseDockingControl inside a title-barred panel that the user can drag, resize, pin and
' close within a DockContainer. The panel is either docked left or right or floating (Dock =
' None). Mouse handling is a small state machine: OnMouseMove, with no button held, picks a cursor
' and a _resizeMode. OnMouseDown then starts a move or resize and records _moveOffset. Later
' OnMouseMove calls drive the move or resize, and OnMouseUp ends it. Dock style, location, size
' and visibility are saved through the VB SaveSetting store under a section named from the title,
' and the GetSaved* functions read them back.
Imports System.Windows.Forms
Imports Telerik.WinControls

Namespace CrmCore.UI
Friend Class DockingPanel

    ''' <summary>
    ''' Width in pixels of the edge band that counts as a resize handle; the move and resize hit
    ''' tests both measure against it.
    ''' </summary>
    Private Const RESIZEBOUNDS = 10

    Private _dock As DockContainer
    Private _content As BaseDockingControl
    Private _resizeMode As ResizeMode
    ''' <summary>
    ''' Negated mouse-down point in panel coordinates. Adding it to the cursor position in dock
    ''' coordinates gives the panel's new top-left, so the grabbed spot stays under the cursor.
    ''' </summary>
    Private _moveOffset As Point

    Private _moveMouseDown As Boolean = False
    Private _resizeMouseDown As Boolean = False

    Public ReadOnly Property Content As BaseDockingControl
        Get
            Return _content
        End Get
    End Property

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Overrides Property Text As String
        Get
            Return lblTitle.Text
        End Get
        Set(value As String)
            lblTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the inner container with the content, which this panel then keeps a reference to; it
    ''' also copies the content's title and adds its optional buttons and context menu.
    ''' CrmHostForm.Instance must already be set, because its theme colour is read here.
    ''' </summary>
    Public Sub New(ByVal ao_dock As DockContainer, ByVal ao_content As BaseDockingControl)
        Me.New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        ao_content.Dock = DockStyle.Fill
        pnlContainer.Controls.Add(ao_content)
        Me.MinimumSize = New Size(200, 200)
        _content = ao_content
        _dock = ao_dock
        lblTitle.Text = ao_content.Text

        'Add any custom buttons to the panel and position them
        Dim li_currentLeft As Integer = pbPin.Left
        If ao_content.CustomButtons IsNot Nothing Then
            For Each c As Control In ao_content.CustomButtons
                Me.Controls.Add(c)
                c.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                c.Location = New Point(li_currentLeft - c.Width, pbPin.Location.Y)
                c.BringToFront()
                AddHandler c.MouseEnter, AddressOf pbButton_MouseEnter
                AddHandler c.MouseLeave, AddressOf pbButton_MouseLeave
                li_currentLeft = c.Left
            Next
        End If

        'If we have custom context menu
        If ao_content.CustomContextMenu IsNot Nothing Then
            Me.ContextMenuStrip = ao_content.CustomContextMenu
        End If

        rlBackground.BackColor = CrmHostForm.Instance.CurrentTheme.BackgroundColour
    End Sub

    Public Property ShowBorder As Boolean
        Get
            Return pnlBorder.Visible
        End Get
        Set(value As Boolean)
            ' The border goes on the edge opposite the docked side: on the left when docked Right,
            ' otherwise on the right.
            pnlBorder.Dock = If(Me.Dock = DockStyle.Right, DockStyle.Left, DockStyle.Right)
            pnlBorder.Visible = value
        End Set
    End Property

    Private Sub pbClose_Click(sender As Object, e As EventArgs) Handles pbClose.Click
        ' Removing the panel from its parent raises ParentChanged, which saves Visible as "0".
        Me.Parent.Controls.Remove(Me)
    End Sub

    Private Sub pbPin_Click(sender As Object, e As EventArgs) Handles pbPin.Click
        ' A floating panel docks to whichever MainPanel edge its own matching edge is nearer to. A
        ' docked panel is undocked, pulled right if needed so it does not start left of MainPanel,
        ' and brought in front.
        If Me.Dock = DockStyle.None Then
            Dim li_leftDifference As Integer = Math.Abs(_dock.MainPanel.Left - Me.Left)
            Dim li_rightDifference As Integer = Math.Abs(_dock.MainPanel.Right - Me.Right)
            If li_leftDifference < li_rightDifference Then
                _dock.AddToLeft(Me)
            Else
                _dock.AddToRight(Me)
            End If
        Else
            Me.Dock = DockStyle.None
            If Me.Left < _dock.MainPanel.Left Then
                Me.Left = _dock.MainPanel.Left
            End If
            Me.BringToFront()
        End If
    End Sub

    Private Sub pbButton_MouseEnter(sender As Object, e As EventArgs) Handles pbPin.MouseEnter, pbClose.MouseEnter
        CType(sender, PictureBox).BackColor = CrmHostForm.Instance.CurrentTheme.ItemHighlightBackgroundColour
    End Sub

    Private Sub pbButton_MouseLeave(sender As Object, e As EventArgs) Handles pbPin.MouseLeave, pbClose.MouseLeave
        CType(sender, PictureBox).BackColor = Color.Transparent
    End Sub


    ''' <summary>
    ''' Swaps the pin icon to match the new dock state, then calls the base, which raises
    ''' DockChanged so the dock style is saved.
    ''' </summary>
    Protected Overrides Sub OnDockChanged(e As EventArgs)
        If Me.Dock = DockStyle.None Then
            pbPin.Image = Global.WeldaVan.CrmCore.Resources.Resources.window_unpin
        Else
            pbPin.Image = Global.WeldaVan.CrmCore.Resources.Resources.window_pin
        End If
        MyBase.OnDockChanged(e)
    End Sub

    ''' <summary>
    ''' A move grab needs the pointer in the title strip above pnlContainer and outside the resize
    ''' band. A floating panel excludes the band on the top, left and right. A panel docked Left
    ''' excludes only its right band, and one docked Right only its left band.
    ''' </summary>
    Private Function IsInMoveBounds(e As MouseEventArgs) As Boolean
        If e.Y < pnlContainer.Top Then
            Select Case Me.Dock
                Case DockStyle.None
                    Return e.Y >= RESIZEBOUNDS AndAlso e.X > RESIZEBOUNDS AndAlso Me.Width - e.X > RESIZEBOUNDS
                Case DockStyle.Left
                    Return Me.Width - e.X > RESIZEBOUNDS
                Case DockStyle.Right
                    Return e.X > RESIZEBOUNDS
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' A floating panel can be resized from all four edges; a docked one only from its side edges.
    ''' </summary>
    Private Function IsInResizeBounds(e As MouseEventArgs) As Boolean
        If Me.Dock = DockStyle.None Then
            Return (e.Y < RESIZEBOUNDS OrElse e.Y > Me.Height - RESIZEBOUNDS OrElse
                   e.X < RESIZEBOUNDS OrElse Me.Width - e.X < RESIZEBOUNDS)
        Else
            Return (e.X < RESIZEBOUNDS OrElse Me.Width - e.X < RESIZEBOUNDS)
        End If
    End Function

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' While dragging, li_ptClone is the raw cursor in dock coordinates and li_pt the panel's
        ' target top-left. For example, grabbing at (30,12) with the cursor at (400,200) gives
        ' (370,188).
        If _moveMouseDown Then
            Dim li_ptClone As Point = _dock.PointToClient(Me.PointToScreen(e.Location))
            Dim li_pt As Point = li_ptClone
            li_pt.Offset(_moveOffset)
            ' Holding Shift always floats the panel and skips docking. Y is kept between 0 and 50
            ' pixels above the dock's bottom, so the title bar stays reachable.
            If ModifierKeys.HasFlag(Keys.Shift) Then
                If li_pt.Y < 0 Then
                    li_pt.Y = 0
                ElseIf li_pt.Y > _dock.Height - 50 Then
                    li_pt.Y = _dock.Height - 50
                End If
                Me.Dock = DockStyle.None
                Me.Location = li_pt
                Me.BringToFront()
            ElseIf li_ptClone.X < _dock.MainPanel.Left OrElse li_pt.X <= 0 OrElse li_pt.X < _dock.MainPanel.Left Then
                _dock.AddToLeft(Me)
                Dim lc_ctl As Control = _dock.GetChildAtPoint(li_ptClone)
                If lc_ctl IsNot Nothing AndAlso lc_ctl IsNot Me AndAlso lc_ctl.GetType IsNot GetType(PanelSplitter) Then
                    Dim li_pt2 As Point = lc_ctl.PointToClient(Me.PointToScreen(e.Location))
                    If li_pt2.X < (lc_ctl.Width / 2) Then
                        _dock.Controls.SetChildIndex(Me, _dock.Controls.GetChildIndex(lc_ctl))
                    End If
                End If
            ElseIf (Me.Right > _dock.MainPanel.Right AndAlso li_ptClone.X > Me.Left) OrElse li_ptClone.X > _dock.MainPanel.Right Then
                _dock.AddToRight(Me)
                Dim lc_ctl As Control = _dock.GetChildAtPoint(li_ptClone)
                If lc_ctl IsNot Nothing AndAlso lc_ctl IsNot Me AndAlso lc_ctl.GetType IsNot GetType(PanelSplitter) Then
                    Dim li_pt2 As Point = lc_ctl.PointToClient(Me.PointToScreen(e.Location))
                    If li_pt2.X < (lc_ctl.Width / 2) Then
                        _dock.Controls.SetChildIndex(Me, _dock.Controls.GetChildIndex(lc_ctl))
                    End If
                End If
            Else
                ' In every other case the panel floats at the dragged position, with the same
                ' vertical clamp as the Shift branch.
                If li_pt.Y < 0 Then
                    li_pt.Y = 0
                ElseIf li_pt.Y > _dock.Height - 50 Then
                    li_pt.Y = _dock.Height - 50
                End If
                Me.Dock = DockStyle.None
                Me.Location = li_pt
                Me.BringToFront()
            End If

        ElseIf _resizeMouseDown Then
            ' Top and Left edges use the offset point, while Bottom and Right edges follow the raw
            ' cursor position. Corner modes combine the two edge calls.
            Dim li_ptOrig As Point = _dock.PointToClient(Me.PointToScreen(e.Location))
            Dim li_pt As Point = li_ptOrig
            li_pt.Offset(_moveOffset)

            ' _resizeMode comes from the last hover pass. On a docked panel, pressing the outer
            ' edge leaves it None, so no case matches and only the clamp below runs.
            Select Case _resizeMode
                Case ResizeMode.Top
                    ResizeTop(li_pt)
                Case ResizeMode.Bottom
                    ResizeBottom(li_ptOrig)
                Case ResizeMode.Left
                    ResizeLeft(li_pt)
                Case ResizeMode.Right
                    ResizeRight(li_ptOrig)
                Case ResizeMode.TopLeft
                    ResizeLeft(li_pt)
                    ResizeTop(li_pt)
                Case ResizeMode.TopRight
                    ResizeTop(li_pt)
                    ResizeRight(li_ptOrig)
                Case ResizeMode.BottomLeft
                    ResizeBottom(li_ptOrig)
                    ResizeLeft(li_pt)
                Case ResizeMode.BottomRight
                    ResizeBottom(li_ptOrig)
                    ResizeRight(li_ptOrig)
            End Select

            ' Keeps the panel between MinimumSize and 90% of the dock's size. For example, in a
            ' dock 1000 pixels wide the width is capped at 900.
            If Me.Dock <> DockStyle.Fill Then
                If Me.Size.Width < Me.MinimumSize.Width Then
                    Me.Width = Me.MinimumSize.Width
                ElseIf Me.Size.Width > _dock.Width * 0.9 Then
                    Me.Width = CType(_dock.Width * 0.9, Integer)
                End If
                If Me.Size.Height < Me.MinimumSize.Height Then
                    Me.Height = Me.MinimumSize.Height
                ElseIf Me.Size.Height > _dock.Height * 0.9 Then
                    Me.Height = CType(_dock.Height * 0.9, Integer)
                End If
            End If
        Else
            ' With no button held, the pointer only updates the cursor and _resizeMode.
            ' OnMouseDown relies on that value to know which edge to resize.
            If IsInMoveBounds(e) Then
                Me.Cursor = Cursors.SizeAll
            ElseIf Me.Dock = DockStyle.None Then
                ' Corners take precedence over edges, and the top-left and bottom-right corners
                ' share the diagonal cursor.
                If e.Location.X < RESIZEBOUNDS Then
                    If e.Location.Y < RESIZEBOUNDS Then
                        Me.Cursor = Cursors.SizeNWSE
                        _resizeMode = ResizeMode.TopLeft
                    ElseIf e.Location.Y > Me.Height - RESIZEBOUNDS Then
                        Me.Cursor = Cursors.SizeNESW
                        _resizeMode = ResizeMode.BottomLeft
                    Else
                        Me.Cursor = Cursors.SizeWE
                        _resizeMode = ResizeMode.Left
                    End If
                ElseIf e.Location.X > Me.Width - RESIZEBOUNDS Then
                    If e.Location.Y < RESIZEBOUNDS Then
                        Me.Cursor = Cursors.SizeNESW
                        _resizeMode = ResizeMode.TopRight
                    ElseIf e.Location.Y > Me.Height - RESIZEBOUNDS Then
                        Me.Cursor = Cursors.SizeNWSE
                        _resizeMode = ResizeMode.BottomRight
                    Else
                        Me.Cursor = Cursors.SizeWE
                        _resizeMode = ResizeMode.Right
                    End If
                Else
                    If e.Location.Y < RESIZEBOUNDS Then
                        Me.Cursor = Cursors.SizeNS
                        _resizeMode = ResizeMode.Top
                    ElseIf e.Location.Y > Me.Height - RESIZEBOUNDS Then
                        Me.Cursor = Cursors.SizeNS
                        _resizeMode = ResizeMode.Bottom
                    Else
                        Me.Cursor = Cursors.Default
                        _resizeMode = ResizeMode.None
                    End If
                End If
            ElseIf Me.Dock = DockStyle.Left Then
                If e.Location.X > Me.Width - RESIZEBOUNDS Then
                    Me.Cursor = Cursors.VSplit
                    _resizeMode = ResizeMode.Right
                Else
                    Me.Cursor = Cursors.Default
                    _resizeMode = ResizeMode.None
                End If
            ElseIf Me.Dock = DockStyle.Right Then
                If e.Location.X < RESIZEBOUNDS Then
                    Me.Cursor = Cursors.VSplit
                    _resizeMode = ResizeMode.Left
                Else
                    Me.Cursor = Cursors.Default
                    _resizeMode = ResizeMode.None
                End If
            Else
                Me.Cursor = Cursors.Default
                _resizeMode = ResizeMode.None
            End If
        End If
    End Sub

    Private Sub ResizeBottom(ao_mouse As Point)
        Me.Height = ao_mouse.Y - Me.Top
    End Sub

    ''' <summary>
    ''' Height is changed first, and Top is then moved by the change actually applied, so the bottom
    ''' edge stays fixed even when MinimumSize blocks the request. For example, with Top 100, Height
    ''' 300 and a cursor at 80, the height becomes 320 and Top 80. With Height 200, MinimumSize 200
    ''' and a cursor at 150, the height stays 200 and Top does not move.
    ''' </summary>
    Private Sub ResizeTop(ao_pt As Point)
        'New top = ao_pt.Y
        Dim li_diff As Integer = Me.Top - ao_pt.Y
        Dim li_height As Integer = Me.Height
        Me.Height += li_diff
        li_height -= Me.Height
        Me.Top += li_height
    End Sub

    Private Sub ResizeRight(ao_mouse As Point)
        Me.Width = ao_mouse.X - Me.Left
    End Sub

    ''' <summary>
    ''' Works like ResizeTop on the horizontal axis, keeping the right edge fixed.
    ''' </summary>
    Private Sub ResizeLeft(ao_pt As Point)
        'New left = ao_pt.X
        Dim li_diff As Integer = Me.Left - ao_pt.X
        Dim li_width As Integer = Me.Width
        Me.Width += li_diff
        li_width -= Me.Width
        Me.Left += li_width
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' Resets the cursor so a resize or move cursor does not stay shown after the pointer
        ' leaves.
        Me.Cursor = Cursors.Default
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)

        ' Move takes priority over resize. Both modes record the same offset, and at most one of
        ' them starts per press.
        If IsInMoveBounds(e) Then
            _moveMouseDown = True
            _moveOffset = New Point(0 - e.Location.X, 0 - e.Location.Y)
        ElseIf IsInResizeBounds(e) Then
            _resizeMouseDown = True
            _moveOffset = New Point(0 - e.Location.X, 0 - e.Location.Y)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Clearing both flags here is the only way a drag or resize ends.
        _moveMouseDown = False
        _resizeMouseDown = False
    End Sub

    Public Enum ResizeMode
        TopLeft
        Top
        TopRight
        Left
        BottomLeft
        Bottom
        BottomRight
        Right
        None
    End Enum

    Private Sub DockingPanel_DockChanged(sender As Object, e As EventArgs) Handles Me.DockChanged
        ' Settings are saved only when the panel has a title, because the title names the settings
        ' section. The dock style is stored as its integer value.
        If Not lblTitle.Text = "" Then SaveSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "DockStyle", CInt(Me.Dock))
    End Sub

    Private Sub DockingPanel_Move(sender As Object, e As EventArgs) Handles Me.Move
        If Not lblTitle.Text = "" Then
            SaveSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "LocationX", Me.Location.X)
            SaveSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "LocationY", Me.Location.Y)
        End If
    End Sub

    Private Sub DockingPanel_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged
        ' Visible is "1" while the panel has a parent and "0" after it is removed, for example by
        ' the close button.
        If Not lblTitle.Text = "" Then SaveSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "Visible", IIf(Me.Parent IsNot Nothing, "1", "0"))
    End Sub

    Private Sub DockingPanel_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Not lblTitle.Text = "" Then
            SaveSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "Width", Me.Width)
            SaveSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "Height", Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved floating bounds. The saved dock style and visibility are read separately
    ''' through GetSavedDockStyle and GetSavedVisible.
    ''' </summary>
    Public Sub LoadSavedFloatingState()
        If Not lblTitle.Text = "" Then
            Me.Location = GetSavedLocation()
            Me.Size = New Size(GetSavedWidth(), GetSavedHeight())
        End If
    End Sub

    Public Function GetSavedWidth() As Integer
        ' If there is no saved value, the content's default width is used. A non-numeric stored
        ' value also falls back to that default.
        Dim setting As String = GetSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "Width", Content.GetDefaultWidth())
        If IsNumeric(setting) Then
            Return CType(setting, Integer)
        Else
            Return Content.GetDefaultWidth()
        End If
    End Function

    Public Function GetSavedHeight() As Integer
        ' Unlike the width, the height falls back to the panel's current height rather than a
        ' content default.
        Dim setting As String = GetSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "Height", Me.Height)
        If IsNumeric(setting) Then
            Return CType(setting, Integer)
        Else
            Return Me.Height
        End If
    End Function

    Public Function GetSavedLocation() As Point
        ' Both coordinates must be numeric. Otherwise the current location is kept, so one bad
        ' value discards the whole saved point.
        Dim xSetting As String = GetSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "LocationX", Me.Location.X)
        Dim ySetting As String = GetSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "LocationY", Me.Location.Y)
        If IsNumeric(xSetting) AndAlso IsNumeric(ySetting) Then
            Return New Point(CType(xSetting, Integer), CType(ySetting, Integer))
        Else
            Return New Point(Me.Location.X, Me.Location.Y)
        End If
    End Function

    Public Function GetSavedVisible() As Boolean
        ' The content's default visibility is used when nothing is saved. Any stored value other
        ' than "1" counts as hidden.
        Return GetSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "Visible", IIf(Content.GetDefaultVisible(), "1", "0")) = "1"
    End Function

    Public Function GetSavedDockStyle() As DockStyle
        ' The default is the content's dock style as an integer. A non-numeric stored value shows
        ' a message box and falls back to floating (None).
        Dim setting As String = GetSetting(My.Application.Info.AssemblyName, "Panel:" & lblTitle.Text, "DockStyle", CInt(Content.GetDefaultDock()))
        If IsNumeric(setting) Then
            Return CType(CInt(setting), DockStyle)
        Else
            MsgBox("Unknown Dock Style: " & setting)
            Return DockStyle.None
        End If
    End Function

End Class
End Namespace
