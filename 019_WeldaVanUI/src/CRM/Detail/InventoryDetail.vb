' Supplies the inventory-specific parts of a detail screen. It links a new inventory record to its
' parent division, names the status, manufacturer and type value lists the screen needs, and
' allocates an inventory id when one is missing.
Imports System.ServiceModel
Imports WeldaVan.Resources
Imports System.Linq
Imports System.Collections.Generic
Imports WeldaVan.Configuration
Imports WeldaVan.CaseManager
Imports System.Collections
Imports WeldaVan.XmlApi
Imports WeldaVan.UI.CrmCore.Dialog
Imports WeldaVan.DataWindow
Imports WeldaVan.Core

Namespace CRM.Detail

	Public Class InventoryDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "inventory" )
		End Sub


#Region "Base Property Overrides"

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
			' The division lookup and its check run only when the ancestor table has rows. With
			' rows present, a missing or non-positive division id raises KeyNotFoundException.
			If parentAncestorDataStore.GetDataTable.Rows.Count > 0 Then
				Dim parentObjectId As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType( "division" )
				If IsNumeric(parentObjectId) AndAlso CInt(parentObjectId) > 0 Then
					MyBase.GetDetailReport().SetItem(1, "inventory_divno", parentObjectId)
				Else
					Throw New Collections.Generic.KeyNotFoundException("Failed to locate the parent division for this new inventory")
				End If
			Else

			End If
		End Sub


		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New Inventory( Me.AppObject )
		End Function

		Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
			Return {"datavalues\inventorystatus", "datavalues\inventorymanufacturer", "datavalues\inventorytype"}
		End Function

		''' <summary>
		''' Allocates an id from the "inventory.inventoryid" sequence only when the current value is
		''' not a positive number, such as "" or "0", then records it on row 1 and through
		''' SetObjectId.
		''' </summary>
		Protected Overrides Sub SetPrimaryKeys()
			Dim invId As String = GetDetailReport.GetItem( 1, "inventory_inventoryid" )
			AppObject.GetLogger.WriteLine("inventoryid: " & invId, LOG_SECTION)
			If Not IsNumeric(invId) OrElse CInt(invId) < 1 Then
				invId = AppObject.GetPsSystem.GetNextPrimary( "inventory.inventoryid" )
				AppObject.GetLogger.WriteLine("New inventoryid: " & invId, LOG_SECTION)
				GetDetailReport.SetItem( 1, "inventory_inventoryid", invId )
				SetObjectId( invId, False )
			End If
		End Sub

#End Region


	End Class

End Namespace
