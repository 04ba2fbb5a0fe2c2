' Detail object for an integration schedule whose internal object comes from the App's object
' factory. Loading by id goes to the internal object's late-bound load. The array overload unpacks
' its arguments and sends them to the Integer overload.
Imports System.Runtime.InteropServices

Namespace Integration
Public Class IntegrationSchedule
	Inherits DetailObject

	Public Sub New()
		MyClass.New(App.SharedInstance)
	End Sub

	Public Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	Public Overloads Function Load(ByVal id As Integer) As Integer
		Return GetInternalObject.load(id)
	End Function

	<ComVisible(False)> _
	Public Overrides Function Load(ByVal arguments() As Object) As Integer
		Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
	End Function

	Protected Overrides Function GetNewInternalObject() As Object
		Return AppObject.ObjectFactory.getintegrationschedule()
	End Function
End Class
End Namespace
