' Supplies the purchase-ledger parts of a detail screen. Nothing is stamped, allocated or loaded
' as a value list. Retrieval splits the stored object id into an opco and a ledger id because the
' record has a composite key.
Namespace CRM.Detail

	Public Class PurchaseLedgerDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "pledger" )
		End Sub

#Region "Overrides of BaseDetail"

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
		End Sub

		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New XmlApi.PurchaseLedger(Me.AppObject)
		End Function

		Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
			Return {}
		End Function

		Protected Overrides Sub SetPrimaryKeys()
		End Sub

		''' <summary>
		''' Splits the base's first retrieval argument after its first character, so "C100" becomes
		''' {"C", "100"}. An id shorter than two characters gives an empty pledgerId, and
		''' Enumerable.First throws when the base supplies no arguments.
		''' </summary>
		Protected Overrides Function GetRetrievalArguments() As System.Collections.Generic.IEnumerable(Of Object)
			Dim objectid As String = CStr(Enumerable.First(MyBase.GetRetrievalArguments))
			AppObject.GetLogger.WriteLine( "ObjectID: " & objectid, LOG_SECTION)
			Dim opco As String = Left(objectid, 1)
			AppObject.GetLogger.WriteLine( "Opco: " & opco, LOG_SECTION)
			Dim pledgerId As String
			If objectid.Length >= 2 Then pledgerId = objectid.Substring(1) Else pledgerId = ""
			AppObject.GetLogger.WriteLine( "PledgerId: " & pledgerId, LOG_SECTION)
			Return New Object() {opco, pledgerId} ' The record is composite and can only be recalled with the opco and the primary key
		End Function


#End Region

	End Class

End Namespace
