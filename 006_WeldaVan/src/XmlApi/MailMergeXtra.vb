Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' These GUIDs must match the constants below.
''' </summary>
<ComClass("c22d64ee-8860-4ca1-b79e-b2197d28cf07", "da31cfad-8fd1-42aa-847d-e49bca9aeb4f", "1126a24e-bf8b-4854-b8a1-d2a48c0c56d6")> _
Public Class MailMergeXtra
	Inherits XtraObject


#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "c22d64ee-8860-4ca1-b79e-b2197d28cf07"
	Public Const InterfaceId As String = "da31cfad-8fd1-42aa-847d-e49bca9aeb4f"
	Public Const EventsId As String = "1126a24e-bf8b-4854-b8a1-d2a48c0c56d6"
#End Region


	''' <summary>
	''' COM creation needs a parameterless constructor; it binds to the shared App instance.
	''' </summary>
	Public Sub New()
		MyClass.New(App.SharedInstance)
	End Sub


	Public Sub New(appobject As App)
		MyBase.New(appobject)
	End Sub


	Public Overloads Function Load(id As Int32) As Int32
		Return Me.GetInternalObject.load(id)
	End Function


	''' <summary>
	''' Hidden from COM, which sees only Load(Int32); this array form forwards there.
	''' </summary>
	<ComVisible(False)> _
	Public Overrides Function Load(arguments() As Object) As Int32
		Return UpdateObject.LoadFromArray(Of Int32)(arguments, AddressOf Load)
	End Function


	Protected Overrides Function GetNewInternalObject() As Object
		Return Me.AppObject.ObjectFactory.getmailmergextra()
	End Function
End Class
End Namespace
