Imports System.ServiceModel
Imports WeldaVan.Resources
Imports System.Linq
Imports System.Collections.Generic
Imports WeldaVan.Configuration
Imports WeldaVan.CaseManager
Imports System.Collections
Imports WeldaVan.XmlApi
Imports WeldaVan.Core

Namespace CRM.Detail

	''' <summary>
	''' Detail handler for support problems, linked to a division or contact and optionally to an
	''' inventory item and a lead.
	''' </summary>
	Public Class ProblemDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "problem" )
		End Sub

#Region "Base Property Overrides"

		Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
			Return {"datavalues\probanal1", "datavalues\probanal2", "datavalues\probanal3", 
				"datavalues\probanal4", "datavalues\probanal5", "datavalues\probsource", 
				"datavalues\probstts", "datavalues\probtype", "datavalues\probtype5", 
				"datavalues\probtypematrix", "datavalues\psttsdtl", "datavalues\psttsseq"}
		End Function

		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New XmlApi.Problem( Me.AppObject )
		End Function

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
			' Take note that the problem record COULD be linked to either a lead or a contact
			' But by virtue of being a problem, it should be linked to either a division or an inventory
			Dim parentInvno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("inventory")
			Dim parentDivno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
			Dim parentContno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("contact")
			Dim leadno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("lead")
			' Under an inventory item, the item is loaded to copy its id and serial number. When
			' there is no contact ancestor, the contact is taken from the main support contact,
			' then from the main user contact.
			If IsNumeric(parentInvno) AndAlso CInt(parentInvno) > 0 Then
				' However, if we are dealing with an inventory, we need to read any parent division and contact numbers from it
				Using inventory As New Inventory(AppObject)
					Dim n As Integer = inventory.Load(CInt(parentInvno))
					If n < 1 Then
						' Failure to read recrd must be considered a serious error
						Throw New KeyNotFoundException("The inventory ID for the parent record cannot be loaded: " & parentInvno)
					Else
						Dim parentSerial As String = inventory.GetItem(1, "inventory_serialno")
						GetDetailReport.SetItem(1, "problem_inventoryid", parentInvno)
						GetDetailReport.SetItem(1, "problem_serial_or_version_ref", parentSerial)

						' Get contno from the product
						If Not IsNumeric(parentContno) OrElse CInt(parentContno) <= 0 Then
							parentContno = inventory.GetItem(1, "inventory_mainsupportcontno")
						End If
						If Not IsNumeric(parentContno) OrElse CInt(parentContno) <= 0 Then
							parentContno = inventory.GetItem(1, "inventory_mainusercontno")
						End If
					End If
				End Using
			End If
			' The problem needs a division or a contact, and the contact may come from the
			' inventory item. It throws only when neither is found, so an item with a support
			' contact is enough without a division.
			Dim timeout As Boolean
			If IsNumeric(parentDivno) AndAlso CInt(parentDivno) > 0 Then
				GetDetailReport.SetItem( 1, "problem_divno", parentDivno )
			Else
				timeout = True
			End If

			If IsNumeric(parentContno) AndAlso CInt(parentContno) > 0 Then
				GetDetailReport.SetItem( 1, "problem_contno", parentContno )
			Else
				If timeout Then
					Throw New KeyNotFoundException("Failed to locate the parent divno for this new problem: " & parentDivno)
				End If
			End If

			' The lead link is optional, and a missing lead is not an error.
			If IsNumeric( leadno) AndAlso CInt(leadno) > 0 Then
				GetDetailReport.SetItem( 1, "problem_leadno", leadno )
			End If

			' Insert the default case manager and owner
			GetDetailReport.SetItem( 1, "problem_owner", AppObject.GetUserID )
			GetDetailReport.SetItem( 1, "problem_respuser", AppObject.GetUserID )
		End Sub

		''' <summary>
		''' A positive probno is kept. Otherwise a new one comes from the "problem" sequence and
		''' becomes the object id.
		''' </summary>
		Protected Overrides Sub SetPrimaryKeys()
			Dim probno As String = GetDetailReport.GetItem( 1, "problem_probno" )
			AppObject.GetLogger.WriteLine("probno: " & probno, LOG_SECTION)
			If Not IsNumeric(probno) OrElse CInt(probno) < 1 Then
				probno = AppObject.GetPsSystem.GetNextPrimary( "problem" )
				AppObject.GetLogger.WriteLine("New probno: " & probno, LOG_SECTION)
				GetDetailReport.SetItem( 1, "problem_probno", probno )
				SetObjectId( probno, False )
			End If
		End Sub

#End Region


	End Class

End Namespace
