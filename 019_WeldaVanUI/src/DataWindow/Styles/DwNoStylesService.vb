Imports WeldaVan.DataWindow

Namespace DataWindow.Styles
	''' <summary>
	''' Class to apply no particular style to the datawindow
	''' </summary>
	''' <remarks></remarks>
	Public Class DwNoStylesService
		Inherits DwStyleService

	End Class
End Namespace
