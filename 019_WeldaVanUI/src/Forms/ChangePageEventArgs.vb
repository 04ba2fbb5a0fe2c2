Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel

Namespace Forms
	''' <summary>
	''' ChangePageEventArgs is used to determine which page the pagecontrol will change to.
	''' </summary>
	Public Class ChangePageEventArgs
		Inherits CancelEventArgs

		Private is_page As String = ""

		Public Sub New(ByVal as_page As String)
			Me.New(as_page, False)
		End Sub

		''' <summary>
		''' Handlers can set Cancel or replace NextPage. The one-argument constructor starts with
		''' Cancel false.
		''' </summary>
		Public Sub New(ByVal as_page As String, ByVal ab_cancel As Boolean)
			MyBase.New(ab_cancel)

			is_page = as_page
		End Sub

		Public Property NextPage() As String
			Get
				Return is_page
			End Get
			Set(ByVal value As String)
				is_page = value
			End Set
		End Property

	End Class
End Namespace
