' Connects a data window control and its context menu so that each menu choice acts on the
' control, mostly through the control's style service. A right mouse-down records the row and
' column under the pointer, and the filter and sort handlers later read those two fields, so the
' mouse-down must come before the menu click for them to act on the clicked cell. Most handlers
' catch any exception and pass it to ExceptionManager.HandleError, so a failed action does not
' leave the click handler by an exception.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports WeldaVan.UI.ErrorHandler

Namespace DataWindow
	''' <summary>
	''' Handles the context menu item clicks on a datawindow
	''' </summary>
	Public Class DWContextMenuService

#Region "Private Variables"
		''' <summary>
		''' Declared WithEvents so the Handles clauses attach as soon as the constructor assigns
		''' these fields; the handlers receive no events before that.
		''' </summary>
		Private WithEvents io_dataWindowControl As DataWindowControl
		Private WithEvents io_dwContextMenu As DWContextMenu
		''' <summary>
		''' Set only by a qualifying right click, so it stays 0 and is_columnName stays Nothing
		''' until the first one, and keeps the previous values when a later right click is skipped.
		''' </summary>
		Private ii_rowNumber As Integer
		Private is_columnName As String
		Private io_eventHandler As EventHandler
		Private is_drillDownField As String
		Private io_drillDownContextMenuItem, io_drillDownMainMenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region

#Region "Constructor"
		Public Sub New(ByVal ao_dataWindowControl As DataWindowControl)
			io_dataWindowControl = ao_dataWindowControl
			' The menu is fetched once from the control, and the Handles clauses below bind to
			' this instance only.
			io_dwContextMenu = ao_dataWindowControl.GetContextMenu()
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		'''  Records the row and column under the mouse when the control is right clicked
		'''  and the custom CoreUI style service is loaded
		''' </summary>
		Private Sub DataWindowControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles io_dataWindowControl.MouseDown
			If e.Button = MouseButtons.Right Then

				'Don't use the custom menu if the style service is not loaded
				If (io_dataWindowControl.GetStyleService() Is Nothing) OrElse (io_dataWindowControl.ObjectUnderMouse.Gob Is Nothing) Then
					' Returning here keeps the row and column from the last qualifying click, so a
					' following filter or sort still targets that earlier cell.
					Return
				Else

					ii_rowNumber = io_dataWindowControl.ObjectUnderMouse.RowNumber
					is_columnName = io_dataWindowControl.ObjectUnderMouse.Gob.Name

					' The row number is always recorded, but only a positive value makes it the
					' control's current row; 0 or less leaves the current row unchanged.
					If ii_rowNumber > 0 Then io_dataWindowControl.SetRow(ii_rowNumber)

				End If
			End If
		End Sub

#End Region

#Region "DWContextMenu control event handlers"
		Private Sub io_dwContextMenu_FilterBySelectionMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.FilterBySelectionMenuItemClicked
			Try
				' Both the recorded row and the recorded column are passed, so the style service
				' works from the clicked cell, not from the current row.
				io_dataWindowControl.GetStyleService().FilterBySelection(ii_rowNumber, is_columnName)
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_FilterExcludingSelectionMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.FilterExcludingSelectionMenuItemClicked
			Try
				io_dataWindowControl.GetStyleService().FilterExcludingSelection(ii_rowNumber, is_columnName)
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_OrigialFilterMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.OrigialFilterMenuItemClicked
			Try
				io_dataWindowControl.GetStyleService().RestoreOriginalFilterSelection(ii_rowNumber, is_columnName)
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_PrintMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.PrintMenuItemClicked
			Try
				io_dataWindowControl.ShowPrintDialog()
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_RemoveFilterSelectionMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.RemoveFilterSelectionMenuItemClicked
			Try
				io_dataWindowControl.GetStyleService().RemoveFilterSelection(ii_rowNumber, is_columnName)
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_SaveAsMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.SaveAsMenuItemClicked
			Try
				io_dataWindowControl.ShowSaveAsDialog()
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_ApplyDefaultSortMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.OriginalSortMenuItemClicked
			Try
				' The reset comes before RefreshStyle, so the refresh sees the restored original
				' sort. This handler is bound to the original-sort menu event.
				io_dataWindowControl.GetStyleService().ResetToOriginalSort()

				io_dataWindowControl.GetStyleService().RefreshStyle()
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub
		Private Sub io_dwContextMenu_SortAscendingMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.SortAscendingMenuItemClicked
			Try
				' Sorting needs only the recorded column; the recorded row is not used here.
				io_dataWindowControl.GetStyleService().Sort(is_columnName, WeldaVan.Database.SortDirection.Ascending)
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_SortDescendingMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.SortDescendingMenuItemClicked
			Try
				io_dataWindowControl.GetStyleService().Sort(is_columnName, WeldaVan.Database.SortDirection.Descending)
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_mainContextMenu_ChooseMoveColumnMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.ChooseMoveColumnMenuItemClicked
			Try
				Using lo_moveColumnDialog As New ChooseMoveColumns
					' The two trailing arguments are passed as empty strings. The Using block
					' disposes the dialog once the modal ShowDialog returns.
					lo_moveColumnDialog.SetDataWindow(io_dataWindowControl, io_dataWindowControl.GetDataWindowName, "", "")
					lo_moveColumnDialog.ShowDialog(io_dataWindowControl)
				End Using
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_OpenDetailsMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.OpenDetailsMenuItemClicked
			Try
				' When drill-down is disabled, the click does nothing and raises no error.
				If io_dataWindowControl.DrillDownEnabled Then
					io_dataWindowControl.OnDrillDown()
				End If
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_NotifyMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.NotifyMenuItemClicked
			Try
				Using lo_notifyDialog As New Messaging.NotifyDialog(App.SharedInstance)
					' The dialog receives the control's full state as its argument and is disposed
					' after it closes.
					lo_notifyDialog.ShowDialog(io_dataWindowControl.GetFullState)
				End Using
			Catch ex As Exception
				ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub io_dwContextMenu_SendToActivityItemClicked(ByVal sender As Object, ByVal e As EventArgs) Handles io_dwContextMenu.SendToActivityItemClicked
			' An empty control makes the click do nothing. This handler has no Try block, so any
			' exception from the action goes straight to the code that raised the menu event.
			If io_dataWindowControl.RowCount > 0 Then
				Actions.AddContactsToActivityAction.SelectActivityAddContacts(io_dataWindowControl)
			End If
		End Sub

#End Region

	End Class

End Namespace
