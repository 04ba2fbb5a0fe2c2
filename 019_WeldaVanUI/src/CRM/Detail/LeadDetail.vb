' A new lead is stamped with the current user and with a salesperson taken from the nearest
' ancestor that has one. It is then linked to its parent division or contact and given a leadno
' when it has none. Before saving, an empty salesperson is stored as null, which covers the case
' where no ancestor supplied one.
Imports System.ServiceModel
Imports WeldaVan.Resources
Imports System.Collections.Generic
Imports WeldaVan.Configuration
Imports WeldaVan.CaseManager
Imports System.Collections
Imports WeldaVan.XmlApi
Imports WeldaVan.Core

Namespace CRM.Detail

	Public Class LeadDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "lead" )
		End Sub

#Region "Base Property Overrides"

		Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
			Return {"datavalues\leadsize", "datavalues\leadsrc", "datavalues\leadstts", "datavalues\leadtype", "datavalues\lsttsdtl", "datavalues\lsttsseq"}
		End Function


		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New XmlApi.Lead(Me.AppObject)
		End Function

		Public Overrides Sub CreateNew(parentAncestorDataStore As XmlApi.Ancestor)
			MyBase.CreateNew(parentAncestorDataStore)

			GetDetailReport.SetItem( 1, "lead_createdby", AppObject.GetUserID )

			' The salesperson falls back from division desc3 to company desc3 to contact desc4,
			' and Trim makes a value made only of spaces count as missing. If all three are blank,
			' the last value read is stored.
			Dim salesPerson As String = parentAncestorDataStore.GetAncestorValue("division", "desc3")
			If Trim(salesPerson) = "" Then
				salesPerson = parentAncestorDataStore.GetAncestorValue("company", "desc3")
			End If
			If Trim(salesPerson) = "" Then
				salesPerson = parentAncestorDataStore.GetAncestorValue("contact", "desc4")
			End If
			GetDetailReport.SetItem( 1, "lead_salesperson", salesPerson )
		End Sub

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
			Dim loggerWriteLine As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
			AppObject.GetLogger.WriteLine("Division: " & loggerWriteLine)
			' timeout records that no valid division was found. An exception is raised only when
			' the contact is also missing, so a lead needs at least one of the two.
			Dim timeout As Boolean
			If IsNumeric(loggerWriteLine) AndAlso CInt(loggerWriteLine) > 0 Then
				GetDetailReport.SetItem( 1, "lead_divno", loggerWriteLine )
			Else
				timeout = True
			End If

			Dim parentObjectId As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("contact")
			AppObject.GetLogger.WriteLine("Contact: " & parentObjectId)
			If IsNumeric(parentObjectId) AndAlso CInt(parentObjectId) > 0 Then
				GetDetailReport.SetItem( 1, "lead_contno", parentObjectId )
			Else
				If timeout Then
					Throw New KeyNotFoundException("Failed to locate the parent company for this new lead")
				End If
			End If
		End Sub

		Protected Overrides Sub SetPrimaryKeys()
			Dim leadno As String = GetDetailReport.GetItem( 1, "lead_leadno" )
			AppObject.GetLogger.WriteLine("leadno: " & leadno, LOG_SECTION)
			If Not IsNumeric(leadno) OrElse CInt(leadno) < 1 Then
				leadno = AppObject.GetPsSystem.GetNextPrimary( "lead" )
				AppObject.GetLogger.WriteLine("New leadno: " & leadno, LOG_SECTION)
				GetDetailReport.SetItem( 1, "lead_leadno", leadno )
				SetObjectId( leadno, False )
			End If
		End Sub

		''' <summary>
		''' Only an exactly empty salesperson is nulled; a value made of spaces passes through
		''' unchanged. The base BeforeSave runs afterwards on the adjusted row.
		''' </summary>
		Protected Overloads Overrides Sub BeforeSave(detail As WeldaVan.DataWindow.DataStore)
			Dim value As String = detail.GetItem(1, "lead_salesperson")
			If value = "" Then
				detail.SetItemNull(1, "lead_salesperson")
			End If
			MyBase.BeforeSave(detail)
		End Sub

#End Region


	End Class

End Namespace
