''' <summary>
''' Wraps an internal schedule-run object that the object factory creates through
''' getintegrationschedulerun, and forwards calls to it. The id overload of Load and LogMessage pass
''' straight through. The array overload hands its arguments to LoadFromArray, with the id overload
''' as the target.
''' </summary>
Public Class ScheduleRun
	Inherits DetailObject

	Public Sub New()
		Me.New(New App(True))
	End Sub

	Public Sub New(appObject As App)
		MyBase.new(appObject)
	End Sub

	Public Overloads Function Load(id As Integer) As Integer
		Return GetInternalObject().load(id)
	End Function

	<System.Runtime.InteropServices.ComVisible(False)>
	Public Overrides Function Load(arguments As Object()) As Integer
		Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
	End Function

	Protected Overrides Function GetNewInternalObject() As Object
		Return GetObjectFactory().getintegrationschedulerun
	End Function

	Public Sub LogMessage(messageType As String, messageText As String)
		GetInternalObject().logmessage(messageType, messageText)
	End Sub

End Class
