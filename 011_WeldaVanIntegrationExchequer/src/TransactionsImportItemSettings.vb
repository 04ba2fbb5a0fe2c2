' Holds the document prefix and type for a transaction import and keeps the validated From/To
' range within codes starting with that prefix.
Imports WeldaVan.Import

Public Class TransactionsImportItemSettings
	Inherits ExchFromToImportItemSettings

	Private is_docPrefix As String
	Private io_docType As Enterprise04.TDocTypes

	Public ReadOnly Property DocumentPrefix() As String

		Get

			Return is_docPrefix

		End Get

	End Property

	Public ReadOnly Property DocumentType() As Integer

		Get

			Return CType(io_docType, Integer)

		End Get

	End Property

	Public Sub New(ByVal as_docPrefix As String, ByVal ao_docType As Enterprise04.TDocTypes, ByVal appObject As WeldaVan.App)

		MyBase.New(appObject)

		is_docPrefix = as_docPrefix
		io_docType = ao_docType

	End Sub


	Public Overrides Function ValidateSettings() As Long

		Dim ll_validateSettings As Long

		ll_validateSettings = MyBase.ValidateSettings

		' Example with prefix "AB": From "AA" becomes "AB" and To "ZZ" becomes "ABZZZZZZ". A
		' failing base result is returned unchanged.
		If ll_validateSettings = 1 Then
			If From < is_docPrefix Then
				From = is_docPrefix
			End If
			If [To] > is_docPrefix & "ZZZZZZ" Then
				[To] = is_docPrefix & "ZZZZZZ"
			End If
		Else
			Return ll_validateSettings
		End If

		Return 1


	End Function


End Class
