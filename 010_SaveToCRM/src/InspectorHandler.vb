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
            ' released, when the shared handler still points at this window.
            Dim lb_isActive As Boolean = ThisAddIn.io_ActiveInspectorHandler.io_inspector Is io_inspector
            io_inspector = Nothing
            If lb_isActive Then ThisAddIn.io_ActiveInspectorHandler.releaseEmail()
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

End Class
