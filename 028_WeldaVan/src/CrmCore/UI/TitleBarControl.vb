' A CRM title bar built on the shared title bar control and exposed to COM. The constructor adds
' up, down and menu buttons and a context menu, and SetDetailMode chooses which buttons and
' breadcrumbs show for a given record type. Up and down clicks step a three-state detail position
' and swap each button between its normal and greyed image at the ends of the range. The menu
' click checks the database to decide whether the web-link items appear, and those items build web
' or desktop links from the selected window's detail. Close and other button clicks are passed to
' the base as ButtonClick messages that carry the button's id.
Imports WeldaVan.UI
Imports WeldaVan.UI.CRM.Controls
Imports WeldaVan.UI.CRM.Controls.TitleBarControl

Namespace CrmCore.UI
<ComClass(TitleBarControl.ClassId, TitleBarControl.InterfaceId, TitleBarControl.EventsId)> _
Partial Public Class TitleBarControl
    Inherits WeldaVan.UI.CRM.Controls.TitleBarControl

#Region " COM GUIDs "
    ' These GUIDs provide the COM identity for this class
    ' and its COM interfaces.
    Public Const ClassId As String = "32e799ba-070a-496d-a07f-87e05ea36b08"
    Public Const InterfaceId As String = "3285d37b-dbf0-46e6-b234-9b11b478e066"
    Public Const EventsId As String = "58aeb994-ccb3-4120-978c-3be7edb493d6"
#End Region

#Region " Enums "

    ''' <summary>
    ''' Message ids passed to the base SendMessage as integers, so ButtonClick is sent as 1024.
    ''' </summary>
    Friend Enum CrmMessage
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        PBM_CUSTOM = 1023
        ButtonClick = PBM_CUSTOM + 1
    End Enum

    ''' <summary>
    ''' pbUp_Click subtracts one and pbDown_Click adds one, and each disables its own button on
    ''' reaching its end, so the value stays between -1 and 1.
    ''' </summary>
    Private Enum DetailPosition
        DetailCollapsed = -1
        [Default] = 0       ' Tabs and detail are expanded
        TabsCollapsed = 1   ' Tabs are collapsed
    End Enum

    Public Enum RecordType
        Other
        ReadOnlyDetail
        EditableDetail
        Dashboard
    End Enum

#End Region

#Region " Member Variables "
    ''' <summary>
    ''' Starts at Default (0), where both up and down are still enabled.
    ''' </summary>
    Dim _detailPosition As DetailPosition = DetailPosition.[Default]
    Private _downButton As TitleBarButton
    Private _upButton As TitleBarButton
    Private _menuButton As TitleBarButton
    Private _contextMenu As ContextMenu
    Private _openInWebCRMItem As MenuItem
    Private _copyWebLinkItem As MenuItem
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' These two items are kept in fields so pbMenu_Click can hide or show them; the
        ' desktop-link item added below is not kept and is never hidden here.
        _openInWebCRMItem = New MenuItem("Open in Web CRM", Sub(a, b) openInWebCRM())
        _copyWebLinkItem = New MenuItem("Copy Web CRM Link", Sub(a, b) copyLink(False))

        _contextMenu = New ContextMenu()
        _contextMenu.MenuItems.Add(_openInWebCRMItem)
        _contextMenu.MenuItems.Add(_copyWebLinkItem)
        _contextMenu.MenuItems.Add(New MenuItem("Copy Desktop CRM Link", Sub(a, b) copyLink(True)))

        _downButton = New TitleBarButton(2, "down", WeldaVan.UI.Resources.PSCRM10.icons_dialog_down_10_down_png, 3)
        _upButton = New TitleBarButton(1, "up", WeldaVan.UI.Resources.PSCRM10.icons_dialog_up_10_up_png, 4)

        AddButton(_upButton)
        System.Threading.Thread.Sleep(200)
        AddButton(_downButton)
        System.Threading.Thread.Sleep(200)


        AddHandler _upButton.Control.Click, AddressOf pbUp_Click
        AddHandler _downButton.Control.Click, AddressOf pbDown_Click
        ' The cast relies on each control's Tag holding its TitleBarButton; AltImage gets a greyed
        ' copy for TogglePictureBoxEnabled to swap in.
        CType(_upButton.Control.Tag, TitleBarButton).AltImage = ToolStripRenderer.CreateDisabledImage(_upButton.Image)
        CType(_downButton.Control.Tag, TitleBarButton).AltImage = ToolStripRenderer.CreateDisabledImage(_downButton.Image)
        _menuButton = New TitleBarButton(5, "menu", WeldaVan.CrmCore.Resources.Resources.ThreeDotMenu, 2)

        AddButton(_menuButton)

        AddHandler _menuButton.Control.Click, AddressOf pbMenu_Click
        ' Begin in Other mode, which hides the breadcrumbs and the up and down buttons.
        SetDetailMode(RecordType.Other)

        Me.BackColor = Config.ActiveTheme.BackgroundColour
    End Sub

    Private Sub pb_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.OnControlMouseEnter(CType(sender, Control))
    End Sub

    Private Sub pb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.OnControlMouseLeave(CType(sender, Control))
    End Sub

    Public Overloads Sub Populate(ByVal dataStore As DataTable)
        Try
            ' A table with no columns leaves the breadcrumbs as they were, and any failure goes to
            ' the exception manager rather than to the caller.
            If dataStore.Columns.Count > 0 Then
                Breadcrumbs.SetData(Ancestor.FromDataTable(dataStore))
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the title with no image.
    ''' </summary>
    ''' <param name="title">The title (icon not set)</param>
    Public Overloads Sub SetTitleText(ByVal title As String)
        ' Passing Nothing as the second argument sets the title without an icon.
        SetTitleText(title, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the title with an image specified in PSCRM10.pbd
    ''' </summary>
    ''' <param name="icon">The relative URL of the icon in PSCRM10.pbd</param>
    Public Overrides Sub SetTitleImage(ByVal icon As String)
        MyBase.SetTitleImage(icon)
    End Sub

    Public Overrides Sub SetSubText(ByVal subtext As String)
        MyBase.SetSubText(subtext)
    End Sub

    ''' <summary>
    ''' Relocates the window control and resizes the window to fit exactly
    ''' </summary>
    ''' <param name="ai_handle">Handle of window to be moved.</param>
    Public Overrides Sub Initialise(ByVal ai_handle As Integer)
        MyBase.Initialise(ai_handle)
    End Sub

    Public Sub SetCloseVisible(visible As Boolean)
        MyBase.SetButtonVisible("close", visible)
    End Sub


    Public Sub SetDetailMode(ByVal mode As RecordType)

        ' Breadcrumbs show only for ReadOnlyDetail and EditableDetail.
        Breadcrumbs.Visible = (mode <> RecordType.Other AndAlso mode <> RecordType.Dashboard)
        SetButtonVisible("up", mode = RecordType.ReadOnlyDetail)
        SetButtonVisible("down", mode = RecordType.ReadOnlyDetail)
        ' When this option is not "1", the menu button keeps whatever visibility it already had.
        If App.SharedInstance.GetPsSystem().GetSystemOption("Enable Web CRM Links") = "1" Then
            SetButtonVisible("menu", mode = RecordType.ReadOnlyDetail)
        End If
        SetButtonVisible("refresh", mode = RecordType.Dashboard)

        ' Runs after the visibility changes so the breadcrumbs stretch right up to the button
        ' panel's left edge.
        Breadcrumbs.Width = flpButtons.Left - Breadcrumbs.Left
    End Sub

    ' swap detail and alt image. disabled image seems to be cached
    Private Sub TogglePictureBoxEnabled(pictureBox As PictureBox)
        ' Each call flips Enabled and swaps Image with AltImage, so after an odd number of calls
        ' the greyed copy is shown and the original waits in AltImage; a second call restores
        ' both.
        pictureBox.Enabled = Not pictureBox.Enabled
        Dim tmp = pictureBox.Image
        pictureBox.Image = CType(pictureBox.Tag, TitleBarButton).AltImage
        CType(pictureBox.Tag, TitleBarButton).AltImage = tmp
    End Sub


    Private Sub pbUp_Click(sender As Object, e As EventArgs)
        ' From Default (0), up goes to -1, which greys the up button; from TabsCollapsed (1), it
        ' returns to 0.
        _detailPosition -= 1

        If _detailPosition = DetailPosition.DetailCollapsed Then
            TogglePictureBoxEnabled(_upButton.Control)
        End If

        ' The down button is disabled only at TabsCollapsed, so any up step from there re-enables
        ' it.
        If Not _downButton.Control.Enabled Then
            TogglePictureBoxEnabled(_downButton.Control)
        End If

    End Sub

    Private Sub pbDown_Click(sender As Object, e As EventArgs)
        ' Mirrors pbUp_Click: from 0 to 1 greys the down button, and any step down re-enables a
        ' disabled up button.
        _detailPosition += 1
        If _detailPosition = DetailPosition.TabsCollapsed Then
            TogglePictureBoxEnabled(_downButton.Control)
        End If

        If Not _upButton.Control.Enabled Then
            TogglePictureBoxEnabled(_upButton.Control)
        End If

    End Sub

    Private Sub pbMenu_Click(sender As Object, e As EventArgs)
        ' With no selected window or no detail, the web items keep their previous visibility and
        ' the menu still opens.
        If Not Application.CRM.SelectedWindow Is Nothing AndAlso Not Application.CRM.SelectedWindow.PbDetail Is Nothing Then
            Using cm As WeldaVan.Database.ConnectionManager = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
                Dim objectType As String
                objectType = Application.CRM.SelectedWindow.PbDetail.DetailName
                ' The detail name is looked up as an entity id; a null name becomes empty, and
                ' single quotes are doubled for the SQL literal.
                Dim entityType = cm.ExecuteScalar(String.Format("select entitytype from dba.entity where entityid = '{0}'", If(objectType, "").Replace("'", "''")))

                ' The web items appear only for entity type "D"; a null or DBNull result hides
                ' them.
                If Not (entityType Is Nothing OrElse TypeOf entityType Is DBNull) AndAlso entityType = "D" Then
                    _openInWebCRMItem.Visible = True
                    _copyWebLinkItem.Visible = True
                Else
                    _openInWebCRMItem.Visible = False
                    _copyWebLinkItem.Visible = False
                End If
            End Using
        End If

        With _menuButton.Control
            ' Opens the menu 120 pixels left of the button's left edge and level with its bottom.
            _contextMenu.Show(_menuButton.Control, New Point(-120, .Height))
        End With
    End Sub

    Private Sub openInWebCRM()
        If Not Application.CRM.SelectedWindow.PbDetail Is Nothing Then
            ' Only PbDetail is tested here, so SelectedWindow itself must already be set when the
            ' menu item is clicked.
            Dim id = Application.CRM.SelectedWindow.PbDetail.ObjectId
            Dim objectType = Application.CRM.SelectedWindow.PbDetail.DetailName
            Dim link = getWebLink(id, objectType)
            ' Hands the link to the shell, which opens it in the default handler for its scheme.
            Process.Start(link)
        End If
    End Sub

    Private Sub copyLink(ByVal desktop As Boolean)
        If Not Application.CRM.SelectedWindow.PbDetail Is Nothing Then
            Dim link = ""
            Dim id = Application.CRM.SelectedWindow.PbDetail.ObjectId
            Dim objectType = Application.CRM.SelectedWindow.PbDetail.DetailName
            If desktop Then
                ' Both link builders take the id first and the object type second.
                link = getDesktopLink(id, objectType)
            Else
                link = getWebLink(id, objectType)
            End If

            If link <> "" Then
                ' Only a non-empty link is copied, so the clipboard is left unchanged otherwise.
                Clipboard.SetText(link)
            End If

        End If
    End Sub

    Private Function getWebLink(objectId As String, objectType As String)
        ' Puts the installation's 365 domain after "crm." and then the path /view/type/id, with
        ' the object type before the id.
        Return String.Format("https://crm.{0}/view/{1}/{2}", App.SharedInstance.GetInstallation().Get365Domain(), objectType, objectId)
    End Function

    Private Function getDesktopLink(objectId As String, objectType As String)
        ' Builds a pscrm scheme link that carries the object type and id as query parameters.
        Return String.Format("pscrm://openwindow/?objecttype={0}&objectid={1}", objectType, objectId)
    End Function

    Protected Overrides Sub OnCloseClicked()

        MyBase.OnCloseClicked()
        ' The base close handling runs first, and then the close button's Id is sent as a
        ' ButtonClick message.
        Me.SendMessage(CrmMessage.ButtonClick, MyBase.GetButton("close").Id)
    End Sub

    Private Overloads Sub SendMessage(ByVal messageId As CrmMessage, ByVal button As Integer)
        MyBase.SendMessage(CType(messageId, Integer), button)
    End Sub

    Private Sub TitleBarControl_ButtonClicked(ByVal sender As System.Object, ByVal e As MouseEventArgs) Handles MyBase.ButtonClicked
        Try
            ' The sender's Tag supplies the button id, and a failed cast or send is routed to the
            ' exception manager.
            Me.SendMessage(CrmMessage.ButtonClick, CType(CType(sender, Control).Tag, TitleBarButton).Id)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
