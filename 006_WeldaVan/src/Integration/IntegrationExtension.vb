' Base class for integration extensions, and the factory that finds them under the key
' "Integration:IntegrationExtension". Subclasses must supply connection managers. Their
' detail-object type defaults to Nothing. The factory casts each result with DirectCast, so an
' extension of another type raises InvalidCastException.
Imports WeldaVan.Database

Namespace Integration
Public MustInherit Class BaseIntegrationExtension
	Inherits Extensibility.BaseExtension

	Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	Public MustOverride Function GetNewConnectionManager(ByVal connectionName As String, ByVal connectionFactory As ConnectionFactory) As ConnectionManager

	''' <summary>
	''' Nothing tells the caller that this extension supplies no detail-object type for the module.
	''' </summary>
	Public Overridable Function GetDetailObject(ByVal moduleName As String, ByVal opco As String, ByVal connected As Boolean) As Type
		Return Nothing
	End Function

End Class

Public Class IntegrationExtensionFactory
	Inherits Extensibility.ExtensionFactory

	Public Sub New()
		Me.New(App.SharedInstance)
	End Sub

	Public Sub New(ByVal appObject As App)
		MyBase.New("Integration:IntegrationExtension", appObject)
	End Sub

	Public Overloads Function GetExtension(ByVal extensionName As String) As BaseIntegrationExtension
		Return DirectCast(MyBase.GetExtension(extensionName), BaseIntegrationExtension)
	End Function
End Class
End Namespace
