' Watches one Outlook explorer. On Activate it hands the explorer to
' ThisAddIn.io_ActiveExplorerHandler.initialise, and on Close it drops its reference.
Imports Microsoft.Office

Public Class ExplorerHandler

    Public WithEvents io_explorer As Microsoft.Office.Interop.Outlook.Explorer

    Private Sub io_explorer_Activate() Handles io_explorer.Activate
        Try
            ' This runs on every activation, so initialise is called again each time the window
            ' regains focus.
            initialise()
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Sub initialise()
        ThisAddIn.io_ActiveExplorerHandler.initialise(io_explorer)
    End Sub

    Private Sub io_explorer_Close() Handles io_explorer.Close
        Try
            ' Clearing the WithEvents field also detaches this object's handlers from the closed
            ' explorer.
            io_explorer = Nothing
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

End Class
