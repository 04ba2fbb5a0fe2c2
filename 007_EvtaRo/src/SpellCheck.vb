' Runs an Office spell check over text for a caller that passes a raw window handle. The input,
' the result text and a cancel flag are kept in fields, and the getters read them back after
' CheckSpelling returns.
Imports System.Windows.Forms
Imports WeldaVan.ErrorHandler
Imports EvtaRo.Office

<ComClass(SpellCheck.ClassId, SpellCheck.InterfaceId, SpellCheck.EventsId)> _
Public Class SpellCheck
  Inherits WeldaVan.BaseObject

#Region " com support "
	Public Const ClassId As String = "00e43f42-224f-468e-a21e-d60bf6ad4e2a"
	Public Const InterfaceId As String = "deebe3d7-8faf-458f-b494-111e57a9746b"
	Public Const EventsId As String = "6c16e708-5b1f-4844-8a4e-e22a4a1da397"
#End Region

  Private is_originalText As String
  Private is_updatedText As String
  Private ib_requestCancelled As Boolean = False

	Public Sub New()
		MyBase.New(New WeldaVan.App())
	End Sub

	Public Function GetOriginalText() As String
		Return is_originalText
	End Function

	Public Function GetUpdatedText() As String
		Return is_updatedText
	End Function

	Public Function RequestCancelled() As Boolean
		Return ib_requestCancelled
	End Function

	Public Function CheckSpelling(as_text As String, ab_forceCheck As Boolean, al_handle As Long) As Long

		Me.is_originalText = as_text
		Me.ib_requestCancelled = False

		Dim nw As New NativeWindow

		' Wraps the caller's handle so it can serve as the dialog owner; the Finally releases it
		' so the NativeWindow does not keep it after the call.
		nw.AssignHandle(New IntPtr(al_handle))
		Try

			Using oi As New OfficeIntegration(AppObject)
				' Maps the dialog result to 1 for OK, -1 for Cancel, -2 for Abort and -3 for
				' anything else; exceptions are logged and give -99.
				Select Case oi.CheckSpelling(as_text, ab_forceCheck, nw)
					Case DialogResult.OK
						is_updatedText = as_text
						Return 1

					Case DialogResult.Cancel
						is_updatedText = as_text
						ib_requestCancelled = True
						Return -1

					Case DialogResult.Abort
						Return -2

					Case Else
						Return -3
				End Select
			End Using

		Catch ex As Exception
			AppObject.GetLogger().WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.spellcheck")
			Return -99

		Finally
			nw.ReleaseHandle()

		End Try

	End Function

	Protected Overrides Function GetNewInternalObject() As Object
		Return Nothing
	End Function

End Class
