Imports System.ComponentModel

Namespace Forms
Public Partial Class Label
#Region "Events"
	Public Event ClickedBefore As CancelEventHandler
	Public Event ClickedAfter As EventHandler
#End Region

#Region "Designer"
	Public Sub New()
		MyBase.New()
	End Sub
#End Region

#Region "Overrides"
	''' <summary>
	''' When the control is clicked, call the Before event. 
	''' If cancel is set true in the "before" event, break out of the event.
	''' If the event was not cancelled, continue with base code, then call the After event 
	''' </summary>
	''' <param name="e"></param>
	Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
		' A new args object is made for each click, so a Cancel set during an earlier click never
		' carries over.
		Dim ao_args As New CancelEventArgs
		OnClickBefore(ao_args)
		' If any ClickedBefore handler cancels, both the base Click event and ClickedAfter are
		' skipped.
		If ao_args.Cancel Then
			Exit Sub
		End If

		MyBase.OnClick(e)
		OnClickAfter(EventArgs.Empty)
	End Sub

	Protected Overridable Sub OnClickBefore(ByVal e As CancelEventArgs)
		RaiseEvent ClickedBefore(Me, e)
	End Sub

	Protected Overridable Sub OnClickAfter(ByVal e As EventArgs)
		RaiseEvent ClickedAfter(Me, e)
	End Sub
#End Region

End Class
End Namespace
