Imports WeldaVan.Configuration
Imports WeldaVan.UI.ErrorHandler

''' <summary>
''' Every handler below logs to the Application Event Log and returns an error code. Nothing is
''' rethrown or shown to the user.
''' </summary>
Public Class HelperErrorHandler
'This class is used to handle all errors in the application, 
'log the error to the Application Event Log, 
'instead of throwing the error further up the call stack or 
'showing a Message Box

	Public Shared Function HandleError( _
		ByVal ao_exception As Exception) As Integer

		' With no extra text, the entry holds only the processed exception.
		Return HandleError(ao_exception, "")

	End Function

	Public Shared Function HandleError( _
		ByVal ao_exception As Exception, _
		ByVal as_message As String) As Integer

		'log errors to the application event log
		Dim message As String = If(as_message <> "", _
			as_message + vbCrLf + vbCrLf, "")
		' Any caller text comes first, then a blank line, then the exception details.
		message &= ExceptionManager.ProcessException( _
			ao_exception).ToString()

		' The assembly name is used as the event source.
		System.Diagnostics.EventLog.WriteEntry( _
			My.Application.Info.AssemblyName, _
			message, _
			System.Diagnostics.EventLogEntryType.Error _
			)

		'return value to PowerBuilder
		Return -12000 '12000 used to calculate Windows internal error value

	End Function

End Class
