Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' These GUIDs must match the constants below.
''' </summary>
<ComClass("d8817b55-e5b3-41c7-9a65-03d1a7b051b9", "38d0ceed-45d9-40bd-a6b5-71c60bcb14ce", "8125485c-7e7c-4419-8a83-5a3b29251ec1")> _
Public Class ProblemActionLog
	Inherits DetailObject


#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "d8817b55-e5b3-41c7-9a65-03d1a7b051b9"
	Public Const InterfaceId As String = "38d0ceed-45d9-40bd-a6b5-71c60bcb14ce"
	Public Const EventsId As String = "8125485c-7e7c-4419-8a83-5a3b29251ec1"
#End Region


	''' <summary>
	''' Parameterless so COM clients can create it; binds to the shared App instance.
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
	''' Hidden from COM; forwards the array to Load(Int32).
	''' </summary>
	<ComVisible(False)> _
	Public Overrides Function Load(arguments() As Object) As Int32
		Return UpdateObject.LoadFromArray(Of Int32)(arguments, AddressOf Load)
	End Function


	Protected Overrides Function GetNewInternalObject() As Object
		Return Me.AppObject.ObjectFactory.getproblemactionlog()
	End Function


	''' <summary>
	''' Unlike Problem.SetProblemStatus, this one is visible to COM and takes the problem number
	''' explicitly.
	''' </summary>
	Public Overloads Function SetProblemStatus(row As Int32, probno As Int32, statuscode As String, statusdetailcode As String) As Int32
		Return Me.GetInternalObject.setproblemstatus(row, probno, statuscode, statusdetailcode)
	End Function

	''' <summary>NewRecord's answer when the record was created.</summary>
	Public Enum Status
		Success = 1
	End Enum

	''' <summary>The row a status change is recorded on: the log's new record.</summary>
	Public Enum ChangeStatusAction
		ProblemStatusChange = 1
	End Enum
End Class
End Namespace
