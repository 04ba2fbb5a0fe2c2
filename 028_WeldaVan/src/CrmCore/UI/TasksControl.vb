' Hosts the "Tasks" panel, which wraps one of two list controls. The constructor chooses between
' them once, from the system option "Enable HTML Task List", and docks the choice to fill the
' panel. The stored _htmlMode flag then routes initialisation, the context menu, the load-time
' refresh, reloads and the settings action to the matching list. Toolbar buttons are built lazily
' on the first read of CustomButtons. The refresh button is always built, the settings button only
' in HTML mode, and their clicks reach this class through WithEvents handlers. By default the
' panel docks to the right, is visible and is 300 px wide.
Namespace CrmCore.UI
Partial Class TasksControl

    ''' <summary>
    ''' Holds whichever list New created; the StandardList and HTMLList accessors below convert it
    ''' to the concrete type.
    ''' </summary>
    Dim taskListControl As UserControl

    ''' <summary>
    ''' In HTML mode nothing is initialised here.
    ''' </summary>
    Public Overloads Sub Initialise()
        If Not _htmlMode Then
            Me.StandardList.Initialise()
        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses at the end attach as soon as CustomButtons
    ''' assigns the instances.
    ''' </summary>
    Private WithEvents _refreshButton As PictureBox
    Private WithEvents _settingsButton As PictureBox
    Private _customButtons As List(Of Control)
    Public Overrides ReadOnly Property CustomButtons As System.Collections.Generic.List(Of System.Windows.Forms.Control)
        Get
            ' Built once per instance, so later reads return the same buttons and their handlers
            ' are not wired twice. _htmlMode is already fixed in New, so the settings button's
            ' presence cannot change afterwards.
            If _customButtons Is Nothing Then
                _customButtons = New List(Of Control)

                _refreshButton = New PictureBox
                _refreshButton.Image = WeldaVan.UI.Resources.PSCRM11.other_navigation_refresh_11_refresh_png
                _refreshButton.Size = New Size(28, 28)
                _refreshButton.SizeMode = PictureBoxSizeMode.CenterImage

                _customButtons.Add(_refreshButton)

                If Me._htmlMode Then
                    _settingsButton = New PictureBox
                    _settingsButton.Image = WeldaVan.UI.Resources.PSCRM11.icons_general_setting_11_cog_png
                    _settingsButton.Size = New Size(28, 28)
                    _settingsButton.SizeMode = PictureBoxSizeMode.CenterImage

                    _customButtons.Add(_settingsButton)
                End If


            End If

            Return _customButtons
        End Get
    End Property

    ''' <summary>
    ''' The HTML list gets no context menu from this panel.
    ''' </summary>
    Public Overrides ReadOnly Property CustomContextMenu As System.Windows.Forms.ContextMenuStrip
        Get
            If Not _htmlMode Then
                Return Me.StandardList.CustomContextMenu
            Else
                Return Nothing
            End If
        End Get
    End Property

    Dim _htmlMode As Boolean = False

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' The option is read once per instance and must equal "1" exactly; any other value selects
        ' the standard TaskList.
        _htmlMode = App.SharedInstance.GetPsSystem().GetSystemOption("Enable HTML Task List").Equals("1")
        If _htmlMode Then
            Me.taskListControl = New HTMLTaskList
        Else
            Me.taskListControl = New TaskList
        End If


        'Add to collectiion
        Me.taskListControl.Dock = DockStyle.Fill
        Me.Controls.Add(Me.taskListControl)

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Tasks"
        ' Rebuilds the font from the theme while keeping the current size.
        Me.Font = WeldaVan.UI.Config.ActiveTheme.GetFont(Me.Font.Size, FontStyle.Regular)

    End Sub
    ''' <summary>
    ''' The conversion only holds for a TaskList, so every caller checks that _htmlMode is False
    ''' first.
    ''' </summary>
    Private ReadOnly Property StandardList As TaskList
        Get
            Return Me.taskListControl
        End Get
    End Property

    Private ReadOnly Property HTMLList As HTMLTaskList
        Get
            Return Me.taskListControl
        End Get
    End Property


    ''' <summary>
    ''' Both branches refresh the active list; the result is 1 whatever happens.
    ''' </summary>
    Protected Overrides Function ReloadPanel() As Integer
        If _htmlMode Then
            Me.HTMLList.RefreshList()
        Else
            Me.StandardList.RefreshList()
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Only the standard list is refreshed on load. Errors go to ExceptionManager rather than out
    ''' of the Load event.
    ''' </summary>
    Private Sub TodoControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        Try
            If Not _htmlMode Then
                Me.StandardList.RefreshList()
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Overrides Function GetDefaultDock() As System.Windows.Forms.DockStyle
        Return DockStyle.Right
    End Function

    Public Overrides Function GetDefaultVisible() As Boolean
        Return True
    End Function

    Public Overrides Function GetDefaultWidth() As Integer
        Return 300
    End Function

    ''' <summary>
    ''' This button exists only in HTML mode, so HTMLList is valid here.
    ''' </summary>
    Private Sub _settingsButton_Click(sender As Object, e As EventArgs) Handles _settingsButton.Click
        Me.HTMLList.OpenSettings()
    End Sub

    ''' <summary>
    ''' Shares ReloadPanel's logic, so a manual refresh behaves like a panel reload.
    ''' </summary>
    Private Sub _refreshButton_Click(sender As Object, e As EventArgs) Handles _refreshButton.Click
        Me.ReloadPanel()
    End Sub

End Class
End Namespace
