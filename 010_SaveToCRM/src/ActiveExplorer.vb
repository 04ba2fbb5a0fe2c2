' Adds a "Save to CRM" button to a command bar on an Outlook explorer window. When the button is
' clicked, it sends the explorer's current folder and selection to STCRMAddin, but only if that
' add-in accepts the type of the first selected item. initialise must run first: it stores the
' explorer and creates the button, whose Click event reaches the handler through the WithEvents
' field. Failures in the click path go to HandleError.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports WeldaVan.Core

Public Class ActiveExplorer

    Public WithEvents io_explorer As Microsoft.Office.Interop.Outlook.Explorer

    Private WithEvents io_explorerSTCRMButton As Microsoft.Office.Core.CommandBarButton

    Public Sub initialise(ByVal Explorer As Microsoft.Office.Interop.Outlook.Explorer)
        io_explorer = Explorer

        Dim commandBar As Microsoft.Office.Core.CommandBar
        commandBar = createCommandBar("WeldaVan CRM", io_explorer)
        If Not commandBar Is Nothing Then
            commandBar.Visible = True
            ' The button is kept in a WithEvents field so its Click event is handled below. If no
            ' command bar came back, no button is stored and no clicks arrive.
            io_explorerSTCRMButton = createCRMButton(commandBar, "Save to CRM", "Save to Prospect 365 CRM")
        End If
    End Sub

    Private Sub io_explorerButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles io_explorerSTCRMButton.Click
        Try
            ' This local hides the field. The explorer is found through the button's owner chain
            ' (button, then command bar, then window), not taken from the stored reference.
            Dim io_explorer As Microsoft.Office.Interop.Outlook.Explorer
            If TypeOf Ctrl.Parent.Parent Is Microsoft.Office.Interop.Outlook.Explorer Then
                io_explorer = Ctrl.Parent.Parent
            Else
                MsgBox("Unknown Parent Object", MsgBoxStyle.OkOnly, "Save To Prospect 365 CRM")
                Exit Sub
            End If

            Dim CurrentFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = io_explorer.CurrentFolder
            If CurrentFolder Is Nothing Then
                Exit Sub
            End If

            ' Outlook selections are 1-based. Only the first item's type is checked, and the whole
            ' selection is then passed on, mixed types included.
            If STCRMAddin.canHandle(GetItemType(io_explorer.Selection(1))) Then
                STCRMAddin.HandleMultipleItems(CurrentFolder, io_explorer.Selection)
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            HandleError(ex)
        Catch ex As System.Exception
            HandleError(ex)
        End Try
    End Sub

End Class
