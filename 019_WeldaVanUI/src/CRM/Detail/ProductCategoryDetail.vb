' Supplies the product-category parts of a detail screen, which stamp no parent fields, allocate
' no keys and need no value lists. Its only work is turning the single object id into the two
' retrieval arguments that the composite record needs.
Namespace CRM.Detail

	Public Class ProductCategoryDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "prodcatg" )
		End Sub

#Region "Overrides of BaseDetail"

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
		End Sub

		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New XmlApi.ProductCatg(Me.AppObject)
		End Function

		Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
			Return {}
		End Function

		Protected Overrides Sub SetPrimaryKeys()
		End Sub

		''' <summary>
		''' The first character is the opco and the rest is the category. For example, "A12" gives
		''' {"A", "12"} and "A" gives {"A", ""}. First throws if the base returns no arguments.
		''' </summary>
		Protected Overrides Function GetRetrievalArguments() As System.Collections.Generic.IEnumerable(Of Object)
			Dim objectid As String = CStr(Enumerable.First(MyBase.GetRetrievalArguments))
			AppObject.GetLogger.WriteLine( "ObjectID: " & objectid, LOG_SECTION)
			Dim opco As String = Left(objectid, 1)
			AppObject.GetLogger.WriteLine( "Opco: " & opco, LOG_SECTION)
			Dim prodcatg As String
			If objectid.Length >= 2 Then prodcatg = objectid.Substring(1) Else prodcatg = ""
			AppObject.GetLogger.WriteLine( "Prodcateg: " & prodcatg, LOG_SECTION)
			Return New Object() {opco, prodcatg} ' The record is composite and can only be recalled with the opco and the primary key
		End Function


#End Region

	End Class

End Namespace
