' Shows the plugins held by an EventManager, together with a custom EBF check list retrieved from
' the database. SetEventManager must be called before the form loads, because LoadPlugins reads
' _eventManager.Plugins and a missing manager would end up in the Load handler's Catch. The link
' opens PluginEventsForm as a modal child.
Imports System.Windows.Forms
Imports WeldaVan.UI

Namespace CrmCore.Integration
Public Class LoadedPluginsForm
    Private _eventManager As EventManager

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetEventManager(ByVal eventManager As EventManager)
        _eventManager = eventManager
    End Sub

    Private Sub LoadedEventsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            rvPlugins.SetDataStore(New DataWindow.DataStore("d_list_loaded_plugins", SharedInstance), False)
            LoadPlugins()
            rvEbfs.SetDataStore(New DataWindow.DataStore("d_checkcustomebfs", SharedInstance), False)
            rvEbfs.DataWindowControl.Retrieve()

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one grid row for each entry in the plugin dictionary, filling it from the entry's
    ''' PluginContainer.
    ''' </summary>
    Private Sub LoadPlugins()
        For Each item As KeyValuePair(Of String, EventManager.PluginContainer) In _eventManager.Plugins
            With rvPlugins.DataWindowControl
                Dim row As Integer = .InsertRow()
                .SetItem(row, "pluginname", item.Value.Name)
                ' Maps the Enabled flag to the display text "Active" or "Inactive".
                .SetItem(row, "pluginstatus", If(item.Value.Enabled, "Active", "Inactive"))
                .SetItem(row, "pluginversion", item.Value.Version)
                .SetItem(row, "plugindesc", item.Value.Description)
            End With
        Next

        ' Marks the rows built in code as unmodified, so they are not treated as pending changes.
        rvPlugins.DataWindowControl.ResetUpdateStatus()
    End Sub

    Private Sub llViewPluginEvents_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llViewPluginEvents.LinkClicked
        Try
            ' The Using block disposes the dialog once ShowDialog returns.
            Using loadedEvents As PluginEventsForm = New PluginEventsForm()
                loadedEvents.ShowDialog(Me)
            End Using

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
