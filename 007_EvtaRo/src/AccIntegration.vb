' Exposes integration extensions to COM callers as integer status codes, through an
' IntegrationExtensionFactory created the first time Manager is read. LoadAllExtensions calls
' Initialise on that factory, while the other methods only read its Extensions collection, looking
' ids up after upper-casing them. Product calls get a product factory from the chosen extension
' and dispose of it through Using. They return -1 for an unknown extension, -100 for
' NotImplementedException, and -2 for other failures after passing them to ExceptionManager.
Imports System.Runtime.InteropServices
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.Integration

<ComClass(AccIntegration.ClassId, AccIntegration.InterfaceId, AccIntegration.EventsId)>
Public Class AccIntegration
	Public Const ClassId As String = "91929edc-f637-4132-81fc-7435a615b7d2"
	Public Const InterfaceId As String = "58fd9ee9-4614-4e94-8e03-9d9f38dc332a"
	Public Const EventsId As String = "ebf0aa16-78eb-4dc3-b021-94bb727b0104"

	Private _manager As IntegrationExtensionFactory
	''' <summary>
	''' Creates the factory on first read, so every public method on one AccIntegration object
	''' shares the same instance.
	''' </summary>
	Private Property Manager() As IntegrationExtensionFactory
		Get
			If _manager Is Nothing Then _manager = New IntegrationExtensionFactory
			Return _manager
		End Get
		Set(value As IntegrationExtensionFactory)
			_manager = value
		End Set
	End Property

	Public Function InitialiseFramework() As Integer
		'always return true, we are loading the extensions as needed in order to keep the memory usage down
		Return 1
	End Function

	''' <summary>
	''' Returns the number of extensions after Initialise, or -1 once the error has been reported.
	''' </summary>
	Public Function LoadAllExtensions() As Integer
		Try
			Manager.Initialise()
			Return Manager.Extensions.Count

		Catch ex As Exception
			ExceptionManager.HandleError(ex)
			Return -1

		End Try
	End Function

	Public Function HasExtensionBeenLoaded(as_extensionId As String) As Boolean
		' Upper-cases the id first, so "abc" and "ABC" test the same key.
		Return Manager.Extensions.ContainsKey(UCase(as_extensionId))
	End Function

	Public Function GetLoadedExtensions() As String()
		Dim list As New List(Of String)

		For Each entry In Manager.Extensions
			list.Add(entry.Key)
		Next
		Return list.ToArray()
	End Function

	Public Function DoesProductExist(as_opco As String, as_prodref As String, as_extension As String) As Integer

		Try
			Dim extensionToUse As String = UCase(as_extension)
			If Not Manager.Extensions.ContainsKey(extensionToUse) Then Return -1

			'Very important - ensure that factory is disposed to release all resources
			Using p = CType(Manager.GetExtension(extensionToUse), IntegrationExtension).GetProductFactory()
				If p.DoesProductExist(as_opco, as_prodref) Then
					Return 1
				Else
					Return 0
				End If
			End Using

		Catch ex As NotImplementedException
			'Application has not been updated to work with xml api yet
			Return -100

		Catch ex As Exception
			ExceptionManager.HandleError(ex)
			Return -2

		End Try
	End Function

	''' <summary>
	''' -3 is reached only when something fails outside the inner Try, such as the key lookup;
	''' failures from the product factory give -2 or -100.
	''' </summary>
	Public Function UpdateProduct(as_opco As String, as_prodref As String, as_extension As String) As Integer
		Try
			Dim extensionToUse As String = UCase(as_extension)
			If Not Manager.Extensions.ContainsKey(extensionToUse) Then Return -1

			Try
				Using p = CType(Manager.GetExtension(extensionToUse), IntegrationExtension).GetProductFactory()
					p.UpdateProduct(as_opco, as_prodref)
				End Using
				Return 1
			Catch ex As NotImplementedException
				'Application has not been updated to work with xml api yet
				Return -100

			Catch ex As Exception
				ExceptionManager.HandleError(ex)
				Return -2

			End Try

		Catch ex As Exception
			ExceptionManager.HandleError(ex)
			Return -3

		End Try
	End Function

	''' <summary>
	''' The extension lookup sits outside the Try, so an exception thrown by it reaches the COM
	''' caller instead of becoming -2.
	''' </summary>
	Public Function CreateProduct(quoteno As Integer, ai_lineId As Integer, as_extension As String) As Integer
		Dim extensionToUse As String = UCase(as_extension)
		If Not Manager.Extensions.ContainsKey(extensionToUse) Then Return -1

		Try
			Using ql As New WeldaVan.XmlApi.QuoteLine
				Dim liReturn As Integer = ql.Load(ai_lineId)
				' A Load result below 1 is handed back unchanged, so callers see the loader's own
				' code; otherwise the product is built from row 1's reference and opco columns.
				If liReturn < 1 Then Return liReturn

				Dim prodReference As String = ql.GetItem(1, "quotelne_cn_ref")
				Dim opco As String = ql.GetItem(1, "quotelne_opco_code")

				Using p = CType(Manager.GetExtension(extensionToUse), IntegrationExtension).GetProductFactory()
					Return p.CreateProduct(opco, prodReference)
				End Using
			End Using

		Catch ex As NotImplementedException
			'Application has not been updated to work with xml api yet
			Return -100

		Catch ex As Exception
			ExceptionManager.HandleError(ex)
			Return -2
		End Try
	End Function

End Class
