' Registers this integration as a schedule plugin. It reports a fixed assembly name, which also
' serves as the plugin name, along with the running assembly's version and display strings. It
' creates this integration's ScheduleItem instances and lists operating companies through an
' IntegrationExtension.
Imports WeldaVan.Integration

Public Class ScheduleExtension

	Inherits WeldaVan.Integration.ScheduleExtension

	Public Sub New(ByVal appObject As WeldaVan.App)
		MyBase.New(appObject)
	End Sub

#Region "Overridden Methods"

	Public Overrides Function GetAssemblyName() As String
		Return "WeldaVan.Integration.AccessDimensions.ScheduleExtension"
	End Function

	Public Overrides Function GetNewScheduleItemInstance() As WeldaVan.Integration.ScheduleItem
		Return New ScheduleItem(MyBase.AppObject)
	End Function

	Public Overrides Function GetPluginName() As String
		Return GetAssemblyName()
	End Function

	Public Overrides Function GetPluginVersion() As String
		Return My.Application.Info.Version.ToString()
	End Function

	Public Overrides Function GetOperatingCompanyList() As IEnumerable(Of String)
		' The Using block disposes the extension as soon as the company list is returned.
		Using extension As New IntegrationExtension(MyBase.AppObject)
			Return extension.GetOperatingCompanies()
		End Using
	End Function

	Public Overrides Function GetDeveloperName() As String
		Return "WeldaVan"
	End Function

	Public Overrides Function GetFriendlyName() As String
		Return "WeldaVan Access Dimensions Integration"
	End Function

#End Region

End Class
