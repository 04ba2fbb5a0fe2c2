' Builds a title bar that shows an icon, a title and subtitle label, a row of picture-box buttons
' and a context menu whose items raise tab-related events. Each button is described by a
' TitleBarButton kept in _buttons, and AddButton creates its PictureBox, wires hover and click
' handlers and reorders the flow panel by Sequence. Left clicks, or ClickButton by id or name,
' raise ButtonClicked with the PictureBox as sender. The constructor enables the default context
' menu before adding buttons because AddButton copies the control's current ContextMenuStrip into
' every new box.
Imports System.ComponentModel

Namespace CRM.Controls
''' -----------------------------------------------------------------------------
''' Class	 : TitleBarControl
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Control used as title bar on windows (forms)
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class TitleBarControl
    Inherits CrmDotNetFrame

#Region "Constructors"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initializes a new instance of the <see cref="TitleBarControl" /> class.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
        InitializeComponent()

        ' default colours as they won't change once visible...
        Me.BackColor = Config.ActiveTheme.BackgroundColour
        Me.lblRecordTitle.ForeColor = Config.ActiveTheme.TitleForegroundColour
        Me.lblSubText.ForeColor = Config.ActiveTheme.SubtitleForegroundColour

        ' pbElement becomes a child of pbIcon, so its transparent BackColor shows the icon image
        ' behind it rather than the title bar background.
        Me.pbIcon.Controls.Add(Me.pbElement)
        Me.pbElement.Location = New Point(0, 0)
        Me.pbElement.BackColor = Color.Transparent

        ' add buttons
        SetDefaultContextMenuEnabled(True)

        ' The close button gets Id 3 and Sequence 1. It is the only button made visible here,
        ' because AddButton creates every box hidden.
        Dim btnClose As PictureBox = Me.AddButton(New TitleBarButton(3, "Close", Resources.PSCRM10.icons_dialog_close_10_close_png, 1)).Control
        btnClose.Visible = True
        ' This lambda is attached after the pb_MouseClick handler that AddButton wired, so a left
        ' click raises ButtonClicked first and then CloseClicked. ClickButton("Close") goes
        ' through OnButtonClicked only, so it raises ButtonClicked without CloseClicked.
        AddHandler btnClose.MouseClick, _
           Sub(sender As Object, e As MouseEventArgs)
               If (e.Button = MouseButtons.Left) Then
                   RaiseEvent CloseClicked(Me, EventArgs.Empty)
               End If
           End Sub


        ' The Refresh button (Id 4, Sequence 2) stays hidden until a caller shows it, for example
        ' with SetButtonVisible("Refresh", True).
        Me.AddButton(New TitleBarButton(4, "Refresh", Resources.PSCRM11.other_navigation_refresh_11_refresh_png, 2))
    End Sub

#End Region

#Region "Public Properties"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the title text of the control
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <Browsable(True), DefaultValue(""), Category("Appearance"), Bindable(True), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return Me.lblRecordTitle.Text
        End Get
        Set(ByVal Value As String)
            ' Any assignment, even an empty string, makes the title label visible.
            Me.lblRecordTitle.Text = Value
            Me.lblRecordTitle.Visible = True
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets Me.pbIcon.Image
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <Browsable(True), Category("Appearance"), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Image() As Image
        Get
            Return pbIcon.Image
        End Get
        Set(ByVal Value As Image)
            pbIcon.Image = Value
            ' The icon box is resized to the image's own pixel size. Assigning Nothing clears the
            ' image but keeps the previous size.
            If Value IsNot Nothing Then pbIcon.Size = New Size(Value.Width, Value.Height)
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the subtitle text of the control
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <Browsable(True), DefaultValue(""), Category("Appearance"), Bindable(True), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Description("Gets or sets the subtitle text of the control.")> _
    Public Property SubText() As String
        Get
            Return Me.lblSubText.Text
        End Get
        Set(ByVal Value As String)
            ' As with Text, setting any value shows the subtitle label.
            Me.lblSubText.Text = Value
            Me.lblSubText.Visible = True
        End Set
    End Property

#End Region

#Region "Public Buttons Interface"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the specified button
    ''' </summary>
    ''' <param name="idOrName">The id or name of the button to get.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetButton(ByVal idOrName As String) As TitleBarButton
        ' Input that parses as an integer is matched against Id only, so "3" finds the close
        ' button, and a button whose name is numeric can never be found by name. Other input is
        ' matched by name ignoring case, so "close" finds "Close". The search follows insertion
        ' order, so with duplicate ids or names the first added wins. Nothing is returned when
        ' nothing matches, including when idOrName is Nothing.
        Dim id As Integer = -1
        If Int32.TryParse(idOrName, id) Then
            For Each btn As TitleBarButton In _buttons
                If btn.Id = id Then
                    Return btn
                End If
            Next
        Else
            For Each btn As TitleBarButton In _buttons
                If btn.Name.Equals(idOrName, StringComparison.OrdinalIgnoreCase) Then
                    Return btn
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Clicks the specified button
    ''' </summary>
    ''' <param name="idOrName">The id or name of the button.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function ClickButton(ByVal idOrName As String) As Boolean
        ' This works on hidden buttons too, because visibility is not checked. The return value
        ' only tells whether a button was found.
        Dim button As TitleBarButton = GetButton(idOrName)
        If button IsNot Nothing Then
            ' A synthetic single left click at (0,0) is sent with the button's PictureBox as
            ' sender, so handlers see the same sender as for a real click.
            OnButtonClicked(button.Control, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Return True
        End If
        Return False
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds a button to the titlebar
    ''' </summary>
    ''' <param name="button">The button.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function AddButton(ByVal button As TitleBarButton) As TitleBarButton
        Dim pb As New PictureBox
        ' Each box is a fixed 28x28 pixels and centres its image without scaling it.
        pb.Size = New System.Drawing.Size(28, 28)
        pb.Image = button.Image
        pb.BackColor = Color.Transparent
        ' The box copies whatever menu the control has right now. SetDefaultContextMenuEnabled
        ' later updates every box already in flpButtons.
        pb.ContextMenuStrip = Me.ContextMenuStrip
        pb.SizeMode = PictureBoxSizeMode.CenterImage
        ' Tag holds the descriptor, so a ButtonClicked handler can get from the PictureBox sender
        ' back to its TitleBarButton.
        pb.Tag = button
        pb.Margin = New Padding(0)
        pb.Visible = False

        ' Control is set only here. GetButton callers such as SetButtonVisible and ClickButton
        ' rely on it being set for every button in _buttons.
        button.Control = pb

        AddHandler pb.MouseEnter, AddressOf pb_MouseEnter
        AddHandler pb.MouseLeave, AddressOf pb_MouseLeave
        AddHandler pb.MouseClick, AddressOf pb_MouseClick

        ' A button is added to both _buttons and flpButtons. GetButton searches the list, and the
        ' panel controls layout.
        _buttons.Add(button)
        flpButtons.Controls.Add(pb)

        ' SendToBack moves each box to the end of the panel's Controls collection, which the flow
        ' panel lays out in order. Going through the buttons by ascending Sequence therefore
        ' leaves them sorted: Close (1) then Refresh (2). Order By is stable, so equal sequences
        ' keep their insertion order.
        For Each btn As TitleBarButton In (From b In _buttons Order By b.Sequence)
            btn.Control.SendToBack()
        Next

        Return button
    End Function

#End Region

#Region "Public Interface Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets whether the titlebar has a default context menu.
    ''' </summary>
    ''' <param name="enabled">if set to <c>true</c> [enabled].</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub SetDefaultContextMenuEnabled(ByVal enabled As Boolean)
        ' Enabling assigns ctxMenu to the control, to every box already in flpButtons, to
        ' pbElement and to both labels. Disabling clears the same set, so right-clicking any of
        ' them shows the same menu or none.
        If enabled Then
            Me.ContextMenuStrip = ctxMenu
            For Each btn As Control In Me.flpButtons.Controls
                btn.ContextMenuStrip = ctxMenu
            Next
            pbElement.ContextMenuStrip = ctxMenu
            lblRecordTitle.ContextMenuStrip = ctxMenu
            lblSubText.ContextMenuStrip = ctxMenu
        Else
            For Each btn As Control In Me.flpButtons.Controls
                btn.ContextMenuStrip = Nothing
            Next
            Me.ContextMenuStrip = Nothing
            pbElement.ContextMenuStrip = Nothing
            lblRecordTitle.ContextMenuStrip = Nothing
            lblSubText.ContextMenuStrip = Nothing
        End If
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Shows or hides the given button.
    ''' </summary>
    ''' <param name="idOrName">The id or name.</param>
    ''' <param name="visible">if set to <c>true</c> [visible].</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub SetButtonVisible(ByVal idOrName As String, ByVal visible As Boolean)
        ' An unknown id or name is silently ignored.
        Dim button As TitleBarButton = GetButton(idOrName)
        If button IsNot Nothing Then
            button.Control.Visible = visible
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the title of the titlebar
    ''' </summary>
    ''' <param name="title"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub SetTitleText(ByVal title As String, ByVal subtext As String)
        ' The title label is always shown. A Nothing subtext leaves the current subtitle
        ' untouched, while an empty string blanks it and still shows the label.
        lblRecordTitle.Text = title
        lblRecordTitle.Visible = True

        If subtext IsNot Nothing Then
            lblSubText.Text = subtext
            lblSubText.Visible = True
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the subtext of the titlebar
    ''' </summary>
    ''' <param name="subtext">The subtext.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub SetSubText(ByVal subtext As String)
        ' Unlike SetTitleText, this always assigns and shows the label, even for Nothing.
        lblSubText.Text = subtext
        lblSubText.Visible = True
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the icon of the titlebar
    ''' </summary>
    ''' <param name="icon"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overridable Sub SetTitleImage(ByVal icon As String)
        ' The icon is looked up by name at the 48 size from the resource manager, unlike the Image
        ' property, which takes an image directly.
        Dim image As Image = Resources.ResourceManager.GetImage(icon, Resources.ResourceManager.ImageSize.Size48)

        ' When the lookup fails, the user sees a message box and the existing icon and size stay
        ' as they were.
        If (image Is Nothing) Then
            MsgBox("Cannot create titlebar icon because icon is not found in resources: " + icon)
            Return
        End If

        pbIcon.Image = image
        ' As in the Image setter, the icon box takes the image's pixel size.
        pbIcon.Size = New System.Drawing.Size(image.Size.Width, image.Size.Height)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets whether the user can duplicate the window.
    ''' </summary>
    ''' <param name="allow">if set to <c>true</c> [allow].</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub SetAllowDuplicate(ByVal allow As Boolean)
        ' This only enables or disables the menu item. The item stays visible either way.
        DuplicateToolStripMenuItem.Enabled = allow
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets whether the user can close the window.
    ''' </summary>
    ''' <param name="allow">if set to <c>true</c> [allow].</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub SetAllowClose(ByVal allow As Boolean)
        ' Close and Close All are switched together. Close Other Tabs is not affected, and the
        ' close button in the button row still raises CloseClicked.
        CloseTabToolStripMenuItem.Enabled = allow
        CloseAllTabsToolStripMenuItem.Enabled = allow
    End Sub
#End Region

#Region "CrmDotNetFrame Protected Events"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fired when a button is clicked.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Event ButtonClicked As MouseEventHandler

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fired when the close is clicked.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Event CloseClicked As EventHandler

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fired when a duplicate is requested.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Event DuplicateClicked As EventHandler

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fired when all tabs should be closed.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Event CloseAllClicked As EventHandler

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fired when all other tabs should be closed.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Event CloseOtherClicked As EventHandler
#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Raises the <see cref="E:CloseClicked" /> event.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Overridable Sub OnCloseClicked()
        ' The On... methods are overridable, so a subclass can intercept a request before the
        ' event is raised. The context menu items reach the events only through these methods.
        RaiseEvent CloseClicked(Me, EventArgs.Empty)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Raises the <see cref="E:CloseAllClicked" /> event.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Overridable Sub OnCloseAllClicked()
        RaiseEvent CloseAllClicked(Me, EventArgs.Empty)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Raises the <see cref="E:CloseOtherClicked" /> event.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Overridable Sub OnCloseOtherClicked()
        RaiseEvent CloseOtherClicked(Me, EventArgs.Empty)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Raises the <see cref="E:DuplicateClicked" /> event.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Overridable Sub OnDuplicateClicked()
        RaiseEvent DuplicateClicked(Me, EventArgs.Empty)
    End Sub

#Region "PictureBox MouseEvents"
    ''' <summary>
    ''' These handlers do the same as pb_MouseEnter and pb_MouseLeave. Both pairs pass the hovered
    ''' control to the shared highlight methods.
    ''' </summary>
    Private Sub pbClose_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        OnControlMouseEnter(CType(sender, Control))
    End Sub

    Private Sub pbClose_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        OnControlMouseLeave(CType(sender, Control))
    End Sub

    ''' <summary>
    ''' AddButton wires this handler to every button box, so hovering highlights the box under the
    ''' mouse.
    ''' </summary>
    Private Sub pb_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        OnControlMouseEnter(CType(sender, Control))
    End Sub

    Private Sub pb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        OnControlMouseLeave(CType(sender, Control))
    End Sub

    Protected Friend Sub OnControlMouseEnter(ByVal control As Control)
        ' The hover colour comes from the active theme at the moment of hovering.
        control.BackColor = Config.ActiveTheme.ItemHighlightBackgroundColour
    End Sub

    Protected Friend Sub OnControlMouseLeave(ByVal control As Control)
        ' Leaving always restores Transparent rather than any earlier colour, so a box given a
        ' custom BackColor loses it after the first hover.
        control.BackColor = Color.Transparent
    End Sub
#End Region

#Region "Overridden Events"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Raises the <see cref="E:System.Windows.Forms.Control.Paint"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="T:System.Windows.Forms.PaintEventArgs"/> that contains the event data.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Both checks are used because DesignMode alone can report False in some designer
        ' situations, for example for nested controls, while LicenseManager.UsageMode reports
        ' design time there.
        If DesignMode OrElse LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
            If Not pbIcon.Visible OrElse pbIcon.Image Is Nothing Then
                Dim r As Rectangle = pbIcon.Bounds
                ' The rectangle is shrunk by 2 pixels on each side, so a 48x48 icon area gets a
                ' 44x44 dashed outline at design time, marking where the icon goes when it is
                ' hidden or has no image.
                r.Inflate(-2, -2)
                ControlPaint.DrawFocusRectangle(e.Graphics, r)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Each context menu item goes through its overridable On... method rather than raising the
    ''' event directly.
    ''' </summary>
    Private Sub DuplicateToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DuplicateToolStripMenuItem.Click
        OnDuplicateClicked()
    End Sub

    Private Sub CloseTabToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseTabToolStripMenuItem.Click
        OnCloseClicked()
    End Sub

    ''' <summary>
    ''' The Close Other Tabs item is not affected by SetAllowClose or SetAllowDuplicate.
    ''' </summary>
    Private Sub CloseOtherTabsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseOtherTabsToolStripMenuItem.Click
        OnCloseOtherClicked()
    End Sub

    Private Sub CloseAllTabsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseAllTabsToolStripMenuItem.Click
        OnCloseAllClicked()
    End Sub

    Private Sub pb_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only left clicks count as button clicks. A right click is left to the box's
        ' ContextMenuStrip.
        If (e.Button = MouseButtons.Left) Then
            OnButtonClicked(sender, e)
        End If
    End Sub

    Protected Sub OnButtonClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The sender is the button's PictureBox, whose Tag holds the TitleBarButton. This is the
        ' path for both real clicks and ClickButton.
        RaiseEvent ButtonClicked(sender, e)
    End Sub

#Region "Class variables"
    ''' <summary>
    ''' Insertion order here is the search order of GetButton. Display order is set separately in
    ''' flpButtons by Sequence.
    ''' </summary>
    Private _buttons As New List(Of TitleBarButton)

    ''' <summary>
    ''' Each instance describes one title bar button. Id and Name are the keys GetButton accepts,
    ''' Sequence sets the display position, and Control stays Nothing until AddButton creates the
    ''' PictureBox.
    ''' </summary>
    Public Class TitleBarButton
        Public Property Id As Integer
        Public Property Image As Image
        Public Property AltImage As Image
        Public Property Sequence As Integer
        Public Property Name As String
        Public Property Control As PictureBox

        Public Sub New(ByVal id As Integer, ByVal name As String, ByVal image As Image, sequence As Integer)
            Me.Id = id
            Me.Name = name
            Me.Image = image
            Me.Sequence = sequence
        End Sub
    End Class

#End Region

End Class
End Namespace
