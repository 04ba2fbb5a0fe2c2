' Hosts one fill-docked main panel plus DockingPanel wrappers around BaseDockingControl instances,
' each placed left, right or floating according to its saved state. CreateDocker wraps a control
' and subscribes to its DockChanged event, while OnControlAdded and OnControlRemoved apply the
' theme colour and attach or detach Move handlers. Dock changes, moves and removals recompute
' which panels show borders. Z-order is reset so edge-docked panels take their space before the
' main panel fills the rest, and floating panels stay on top. Resizing clamps each non-fill panel
' to 90% of the container.
Imports System.ComponentModel

Namespace CrmCore.UI
Friend Class DockContainer
        Inherits Panel

        Private _mainPanel As Control

        ''' <summary>
        ''' Hidden from designer serialization, so it is only ever set in code.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property MainPanel As Control
            Get
                Return Me._mainPanel
            End Get
            Set(value As Control)
                ' Assigning Nothing is ignored, and the current main panel is kept.
                If value Is Nothing Then
                    Exit Property
                End If

                If Me._mainPanel IsNot Nothing Then
                    Me.Controls.Remove(Me._mainPanel)
                End If

                Me._mainPanel = value
                Me._mainPanel.Dock = DockStyle.Fill

                Me.Controls.Add(Me._mainPanel)
                ' Brought to front so WinForms docks it last, letting it fill whatever the left-
                ' and right-docked panels leave.
                Me._mainPanel.BringToFront()
            End Set
        End Property

        Public Sub Popout(ao_ctrl As BaseDockingControl)
            Dim lo_docker As DockingPanel = Me.CreateDocker(ao_ctrl)

            Call Me.Controls.Add(lo_docker)
            lo_docker.BringToFront()
        End Sub
        Public Sub RemoveControl(ao_ctrl As Control)
            ' Removes the grandparent of ao_ctrl, so ao_ctrl must have both a parent and a
            ' grandparent or a NullReferenceException is thrown.
            Call Me.Controls.Remove(ao_ctrl.Parent.Parent)
        End Sub

        ''' <summary>
        ''' The wrapper is always created and returned, with its DockChanged handler attached, even
        ''' when GetSavedVisible is False and it is never added here.
        ''' </summary>
        Public Function AddLastSaved(ao_ctrl As BaseDockingControl) As DockingPanel
            Dim lo_docker As DockingPanel = Me.CreateDocker(ao_ctrl)

            If lo_docker.GetSavedVisible() Then 'Check if visible
                Call Me.Controls.Add(lo_docker)

                Select Case lo_docker.GetSavedDockStyle
                    Case DockStyle.Left
                        Call AddToLeft(lo_docker)
                    Case DockStyle.Right
                        Call AddToRight(lo_docker)
                    Case Else
                        Call AddFloating(lo_docker)
                End Select

                ' MainPanel must already be set or this throws; a floating panel is then raised
                ' above it.
                Me.MainPanel.BringToFront()
                If lo_docker.Dock = DockStyle.None Then
                    lo_docker.BringToFront()
                End If
            End If

            Return lo_docker
        End Function

        Public Sub ToggleLastSaved(ao_dockPanel As DockingPanel)
            ' Acts as a toggle: a visible panel with a parent is detached, and anything else is
            ' re-added here and placed by its saved dock style, as in AddLastSaved.
            If ao_dockPanel.Visible = True AndAlso ao_dockPanel.Parent IsNot Nothing Then
                Call ao_dockPanel.Parent.Controls.Remove(ao_dockPanel)
            Else
                Call Me.Controls.Add(ao_dockPanel)
                Select Case ao_dockPanel.GetSavedDockStyle
                    Case DockStyle.Left
                        Call AddToLeft(ao_dockPanel)
                    Case DockStyle.Right
                        Call AddToRight(ao_dockPanel)
                    Case Else
                        Call AddFloating(ao_dockPanel)
                End Select
                Me.MainPanel.BringToFront()
                If ao_dockPanel.Dock = DockStyle.None Then
                    ao_dockPanel.BringToFront()
                End If
            End If


        End Sub

        ''' <summary>
        ''' Floating placement comes entirely from LoadSavedFloatingState; the fixed border marks
        ''' the panel as undocked.
        ''' </summary>
        Public Function AddFloating(ao_ctrl As DockingPanel) As DockingPanel
            Call Me.SuspendLayout()

            With ao_ctrl
                Call .LoadSavedFloatingState()
                .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            End With

            Call Me.ResumeLayout()
            Return ao_ctrl
        End Function

        Public Function AddToLeft(ao_ctrl As DockingPanel) As DockingPanel
            Call Me.SuspendLayout()

            ' Width is set before docking so the left edge takes the saved width.
            ao_ctrl.Width = ao_ctrl.GetSavedWidth

            With ao_ctrl
                .Dock = DockStyle.Left
            End With

            Call Me.ResumeLayout()
            Return ao_ctrl
        End Function

        Public Function AddToRight(ao_ctrl As DockingPanel) As DockingPanel
            ao_ctrl.Width = ao_ctrl.GetSavedWidth

            With ao_ctrl
                .Dock = DockStyle.Right
            End With

            Return ao_ctrl
        End Function

        Private Function CreateDocker(ao_ctrl As BaseDockingControl) As DockingPanel
            Dim lo_docker As New DockingPanel(Me, ao_ctrl)

            AddHandler lo_docker.DockChanged, AddressOf DockingPanel_DockChanged

            Return lo_docker
        End Function

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            Call MyBase.OnControlAdded(e)

            ' Uses an exact type comparison, so subclasses of DockingPanel get no colour and no
            ' Move handler.
            If e.Control.GetType = GetType(DockingPanel) Then
                e.Control.BackColor = CrmHostForm.Instance.CurrentTheme.BackgroundColour
                AddHandler e.Control.Move, AddressOf DockingPanel_Move
            End If
        End Sub
        Protected Overrides Sub OnControlRemoved(e As ControlEventArgs)
            Call MyBase.OnControlRemoved(e)

            If e.Control.GetType = GetType(DockingPanel) Then
                RemoveHandler e.Control.Move, AddressOf DockingPanel_Move
                ' Recomputed because the removed panel may have been the first left-docked or
                ' right-docked one.
                Call UpdatePanelBorders()
            End If
        End Sub

        Private Sub DockingPanel_DockChanged(sender As Object, e As EventArgs)
            Dim lo_panel As DockingPanel = DirectCast(sender, DockingPanel)

            lo_panel.BackColor = CrmHostForm.Instance.CurrentTheme.BackgroundColour
            Select Case lo_panel.Dock
                Case DockStyle.None
                    lo_panel.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                    Call UpdatePanelBorders()
                ' Resets z-order: the main panel goes to front so it fills last, then floating
                ' panels are raised above it. Edge-docked panels drop their border.
                Case DockStyle.Left, DockStyle.Right
                    If Me.MainPanel IsNot Nothing Then
                        Me.MainPanel.BringToFront()
                    End If
                    For Each lo_docker As DockingPanel In Me.Controls.OfType(Of DockingPanel)
                        If lo_docker.Dock = DockStyle.None Then
                            lo_docker.BringToFront()
                        End If
                    Next
                    lo_panel.BorderStyle = Windows.Forms.BorderStyle.None
            End Select

        End Sub

        Private Sub UpdatePanelBorders()
            ' Indexing these with (0) takes the first left-docked and the first right-docked panel
            ' in Controls order.
            Dim lo_leftPanel As IEnumerable(Of Control) = Me.Controls.OfType(Of DockingPanel).Where(Function(c) c.Dock = DockStyle.Left)
            Dim lo_rightPanel As IEnumerable(Of Control) = Me.Controls.OfType(Of DockingPanel).Where(Function(c) c.Dock = DockStyle.Right)

            For Each lo_panel As DockingPanel In Me.Controls.OfType(Of DockingPanel)
                ' ShowBorder is False only for the first left-docked and the first right-docked
                ' panel; every other panel gets True.
                lo_panel.ShowBorder = (lo_leftPanel(0) IsNot lo_panel AndAlso lo_rightPanel(0) IsNot lo_panel)
            Next
        End Sub

        Private Sub DockingPanel_Move(sender As Object, e As EventArgs)
            If CType(sender, Control).Dock = DockStyle.Left OrElse CType(sender, Control).Dock = DockStyle.Right Then
                Call UpdatePanelBorders()
            End If
        End Sub

        Protected Overrides Sub OnResize(eventargs As System.EventArgs)
            Call MyBase.OnResize(eventargs)

            ' Skipped while the form is minimized, so panel sizes are not clamped against the
            ' minimized size.
            If Me.FindForm() Is Nothing OrElse Me.FindForm().WindowState <> FormWindowState.Minimized Then
                For Each lo_docker As DockingPanel In Me.Controls.OfType(Of DockingPanel)

                    If lo_docker.Dock <> DockStyle.Fill Then
                        ' Example: a container 1000 wide caps a 950-wide panel at 900. A floating
                        ' panel at Left 300 with Width 800 ends at 1100, so its Left becomes 200.
                        If lo_docker.Width > Me.Width * 0.9 Then lo_docker.Width = CInt(Me.Width * 0.9)
                        If lo_docker.Height > Me.Height * 0.9 Then lo_docker.Height = CInt(Me.Height * 0.9)
                        If lo_docker.Dock = DockStyle.None AndAlso lo_docker.Right > Me.Width Then lo_docker.Left = Me.Width - lo_docker.Width
                    End If
                Next
            End If
        End Sub
    End Class
End Namespace
