' Supplies the product-item parts of a detail screen. With no parent fields, keys or value lists
' to handle, it only splits the object id into the opco and product reference used to retrieve the
' composite record.
Namespace CRM.Detail

	Public Class ProductDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "proditem" )
		End Sub

#Region "Overrides of BaseDetail"

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
		End Sub

		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New XmlApi.ProductItem(Me.AppObject)
		End Function

		Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
			Return {}
		End Function

		Protected Overrides Sub SetPrimaryKeys()
			' Do Nothing for Product Item
		End Sub

		''' <summary>
		''' Takes the first base retrieval argument as text. Its first character becomes the opco
		''' and everything after it the prodref, so "B9001" yields {"B", "9001"} and a one-character
		''' id yields an empty prodref.
		''' </summary>
		Protected Overrides Function GetRetrievalArguments() As System.Collections.Generic.IEnumerable(Of Object)
			Dim objectid As String = CStr(Enumerable.First(MyBase.GetRetrievalArguments))
			AppObject.GetLogger.WriteLine( "ObjectID: " & objectid, LOG_SECTION)
			Dim opco As String = Left(objectid, 1)
			AppObject.GetLogger.WriteLine( "Opco: " & opco, LOG_SECTION)
			Dim prodref As String
			If objectid.Length >= 2 Then prodref = objectid.Substring(1) Else prodref = ""
			AppObject.GetLogger.WriteLine( "Prodref: " & prodref, LOG_SECTION)
			Return New Object() {opco, prodref} ' The record is composite and can only be recalled with the opco and the primary key
		End Function


#End Region

	End Class

End Namespace
