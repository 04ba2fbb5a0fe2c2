' Supplies the mail-merge parts of a detail screen. No parent fields are stamped and no value
' lists are required, so the only work is giving a new record its id.
Imports System.ServiceModel
Imports WeldaVan.Resources
Imports System.Collections.Generic
Imports WeldaVan.Configuration
Imports WeldaVan.CaseManager
Imports System.Collections
Imports WeldaVan.XmlApi
Imports WeldaVan.Core

Namespace CRM.Detail

	Public Class MailMergeDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "mailmerge" )
		End Sub

#Region "Base Property Overrides"

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
		End Sub

		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New XmlApi.MailMerge(Me.AppObject)
		End Function

		Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
			Return {}
		End Function

		''' <summary>
		''' A mailmergeid that is not numeric or is below 1 is replaced with the next "mailmerge"
		''' value, written to row 1 and passed to SetObjectId. A positive id is kept.
		''' </summary>
		Protected Overrides Sub SetPrimaryKeys()
			Dim mailmergeId As String = GetDetailReport.GetItem( 1, "mailmerge_mailmergeid" )
			AppObject.GetLogger.WriteLine("SetPrimaryKeys-mailmergeid: " & mailmergeId, LOG_SECTION)
			If Not IsNumeric(mailmergeId) OrElse CInt(mailmergeId) < 1 Then
				mailmergeId = AppObject.GetPsSystem.GetNextPrimary( "mailmerge" )
				AppObject.GetLogger.WriteLine("SetPrimaryKeys-New mailmergeid: " & mailmergeId, LOG_SECTION)
				GetDetailReport.SetItem( 1, "mailmerge_mailmergeid", mailmergeId )
				SetObjectId( mailmergeId, False )
			End If
		End Sub

#End Region

	End Class

End Namespace
