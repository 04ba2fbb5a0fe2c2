' Hosts a detail's tab items as tab pages and loads each page lazily. SetDetail takes the item
' list from the detail. On its first call outside the designer, it rebuilds the pages in list
' order through LoadTabs and initialises only the first page. Because page order matches
' _tabPageItems, the selection handler finds a page's item by SelectedIndex. It initialises the
' page on first view or reloads it when flagged, then raises a named CRM event if one is
' registered. When the detail's object id changes, every tab is reloaded: at once for the selected
' one, deferred for the rest.
Imports Sybase.PowerBuilder.DataWindow
Imports WeldaVan.UI.CRM
Imports WeldaVan.SecurityManager
Imports WeldaVan.Core
Imports WeldaVan.Framework
Imports WeldaVan.UI.Forms

Namespace CRM.Detail
Public Class DetailTabControl
    Inherits Forms.TabControl

    Private _tabPageItems As New List(Of BaseDetailTabItem)
    ''' <summary>
    ''' Set after the first page build; later SetDetail calls replace the detail and the item list
    ''' but do not rebuild the pages.
    ''' </summary>
    Private _hasLoadedDetail As Boolean
    Private _args() As Object
    ''' <summary>
    ''' Declared WithEvents so _detail_ObjectIdChanged follows whichever detail was set last.
    ''' </summary>
    Private WithEvents _detail As BaseDetail

    Public Sub SetDetail(ByVal detail As BaseDetail)

        _detail = detail

        ' Get the tab items
        _tabPageItems = _detail.GetTabItems

        If (Not DesignMode AndAlso Not _hasLoadedDetail) AndAlso _detail IsNot Nothing Then

            ' Clear out any existing tabs
            TabPages.Clear()

        End If

        If (Not DesignMode AndAlso Not _hasLoadedDetail) AndAlso _detail IsNot Nothing Then

            Dim li_x As Integer = LoadTabs()
            _hasLoadedDetail = True


        End If


    End Sub

    Public Function GetDetail() As BaseDetail

        Return _detail

    End Function
    Private Sub DetailTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Me.SelectedIndexChanged
        Try
            If DesignMode Then Exit Sub
            If SelectedIndex < 0 Then Exit Sub

            ' Load the tab
            Dim lo_tabitem As BaseDetailTabItem = _tabPageItems.Item(SelectedIndex)
            Dim lo_detailcontrol As DetailTabPageControl = lo_tabitem.GetVisualControl
            ' A page seen for the first time is initialised and then loaded; a page flagged by an
            ' object id change (RequiresRefresh) is only reloaded.
            If Not lo_detailcontrol.HasLoaded Then

                lo_detailcontrol.InitialiseTab()
                _tabPageItems.Item(SelectedIndex).GetVisualControl.LoadTab(New System.ComponentModel.CancelEventArgs, False)

            ElseIf _tabPageItems.Item(SelectedIndex).GetVisualControl.RequiresRefresh Then

                _tabPageItems.Item(SelectedIndex).GetVisualControl.LoadTab(New System.ComponentModel.CancelEventArgs, False)

            End If

            ' The handle has the form "<window name>.tab_summary.<page name>.selected", where the
            ' page name is the item's PbName assigned in LoadTabs.
            Dim ls_eventHandle As String = _detail.GetV6DetailWindowName & ".tab_summary." & SelectedTab.Name & ".selected"
            Dim lo_em As New WeldaVan.XmlApi.EventMessage

            Dim lo_cancelEventArgs As New System.ComponentModel.CancelEventArgs
            If Config.GetCrmEventManager.IsRegisteredEvent(ls_eventHandle) Then
                lo_em.ClearData()
                lo_em.SetDataString(ls_eventHandle & ".text", SelectedTab.Text)
                Config.GetCrmEventManager.ProcessEvent(ls_eventHandle, Nothing, Nothing, lo_cancelEventArgs)
            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Function LoadTabs() As Integer

        If _detail IsNot Nothing Then
            _tabPageItems = MergeTabs(_tabPageItems, _detail.DetailName)

            For Each loo_ti As BaseDetailTabItem In _tabPageItems

                Dim lo_uc As DetailTabPageControl = loo_ti.GetVisualControl

                ' Load the tab
                Dim lo_tp As New Forms.TabPage(loo_ti.Text)
                lo_tp.Name = loo_ti.PbName
                lo_tp.Controls.Add(lo_uc)
                lo_tp.ImageIndex = lo_uc.GetImageIndex
                loo_ti.GetVisualControl.Dock = DockStyle.Fill
                TabPages.Add(lo_tp)

                ' Load the first tab
                If TabPages.Count = 1 Then
                    loo_ti.GetVisualControl.InitialiseTab()
                End If

            Next

        End If

        Return 1

    End Function

    ''' <summary>
    ''' Returns the list unchanged, so tab order stays the order GetTabItems gave.
    ''' </summary>
    Protected Function MergeTabs(ao_tabs As List(Of BaseDetailTabItem), as_name As String) As List(Of BaseDetailTabItem)

        Return ao_tabs

    End Function
    Private Sub _detail_ObjectIdChanged(sender As Object, e As EventArgs) Handles _detail.ObjectIdChanged
        Try
            If DesignMode Then Exit Sub
            If SelectedIndex < 0 Then Exit Sub

            Dim cancelEvent As New ComponentModel.CancelEventArgs
            Dim lb_delayRefresh As Boolean
            Dim i As Integer
            ' Example with three tabs and the second selected: tabs 0 and 2 get delayRefresh True
            ' and tab 1 gets False. Pages whose LoadTab stores this in RequiresRefresh, as the
            ' base does, then reload tabs 0 and 2 when they are next selected.
            For i = 0 To _tabPageItems.Count - 1
                If SelectedIndex = i Then
                    lb_delayRefresh = False
                Else
                    lb_delayRefresh = True
                End If

                Dim lo_tabitem As BaseDetailTabItem = _tabPageItems.Item(i)
                lo_tabitem.GetVisualControl.LoadTab(cancelEvent, lb_delayRefresh)
            Next

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
End Namespace
