' When it loads, fills a grid with one row for each event registration, showing the plugin name,
' the event id and the sequence number as text. It reads the registrations from the host form's
' EventManager through CrmHostForm.Instance rather than from a manager passed in.
Imports WeldaVan.UI

Namespace CrmCore.Integration
Public Class PluginEventsForm

    Private Sub PluginEventsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            rvMain.SetDataStore(New DataWindow.DataStore("d_system_compluginregister_events", SharedInstance), False)

            With rvMain.DataWindowControl
                Dim row As Integer

                For Each registration As EventManager.EventRegistration In WeldaVan.CrmCore.UI.CrmHostForm.Instance.GetEventManager.Events
                    row = .InsertRow()
                    .SetItem(row, "pluginname", registration.PluginName)
                    .SetItem(row, "eventid", registration.EventId)
                    ' The sequence is stored as a string because the column is filled with CStr.
                    .SetItem(row, "pluginnumber", CStr(registration.Sequence))
                Next

                ' Clears the change flags so the inserted rows do not count as edits.
                rvMain.DataWindowControl.ResetUpdateStatus()
            End With

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

End Class
End Namespace
