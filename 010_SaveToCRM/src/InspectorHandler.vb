Imports outlook = Microsoft.Office.Interop.Outlook

Public Class InspectorHandler
    Public WithEvents io_inspector As outlook.Inspector

    Private Sub io_inspector_Activate() Handles io_inspector.Activate
        Try
            ' Points the shared active handler at this window each time it gains focus.
            ThisAddIn.io_ActiveInspectorHandler.initialise(io_inspector)
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

    Private Sub io_inspector_Close() Handles io_inspector.Close
        Try
            ' Clearing the WithEvents field stops events from this window before its email is
            ' released.
            io_inspector = Nothing
            ThisAddIn.io_ActiveInspectorHandler.releaseEmail()
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

End Class
