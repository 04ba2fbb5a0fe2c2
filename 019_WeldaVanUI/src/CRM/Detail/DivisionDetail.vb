' Supplies the division-specific parts of a detail screen: a division row stamped with its parent
' company and account manager, plus a second address DataStore that is saved alongside it.
' CreateNew prepares both stores. Save applies the two full states and saves the address first,
' then the division, copying the address number across so the division points at the saved
' address. New division and address numbers come from GetNextPrimary only when the current value
' is not a positive number.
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

	Public Class DivisionDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "division" )
		End Sub

#Region "Base Property Overrides"

		''' <summary>
		''' The base CreateNew runs first. The address store built here is a fresh one-row store
		''' marked NewModified, which is the status Save checks to decide whether an address number
		''' must be allocated.
		''' </summary>
		Public Overrides Sub CreateNew(parentAncestorDataStore As XmlApi.Ancestor)
			MyBase.CreateNew(parentAncestorDataStore)

			Dim addressCache As WeldaVan.DataWindow.DataStore = GetNewDetail2Report()
			addressCache.InsertRow()
			addressCache.SetRowStatus( 1, Sybase.DataWindow.DataBuffer.Primary, Sybase.DataWindow.RowStatus.NewModified )
			SetDetail2Report( addressCache )

			' The account manager defaults to the parent company's desc3 value. When that value is
			' an empty string, the fixed marker below is stored instead.
			Dim opco As String = parentAncestorDataStore.GetAncestorValue("company", "desc3")
			If opco = "" Then
				opco = "_*_"
			End If
			GetDetailReport.SetItem( 1, "division_account_mgr", opco )
		End Sub

		''' <summary>
		''' Expects fullStates(0) for the division store and fullStates(1) for the address store, so
		''' an array with fewer than two items is rejected before anything is touched.
		''' </summary>
		Public Overrides Function Save(fullStates() As Sybase.DataWindow.DataWindowFullState) As Integer
			If fullStates.Count < 2 Then
				Throw New ArgumentException( "FullStates should bave two items in the array when saving." )
			End If

			' Save the Address DataStore
			Dim retVal As Integer
			' Save the address DataStore first if dealing with a new division, as the address number may change
			Dim address As WeldaVan.DataWindow.DataStore = Me.GetDetail2Report
			address.SetFullState( fullStates(1) )
			Dim addrno As String
			' Only a new address row gets a number here. For example, an addrno of "" or "0" fails
			' the positive-number test and is replaced by the next GetNextPrimary("address")
			' value, while "57" is kept.
			If address.GetRowStatus( 1, Sybase.DataWindow.DataBuffer.Primary ) = Sybase.DataWindow.RowStatus.NewModified Then
				addrno = address.GetItem( 1, "address_addrno" )
				AppObject.GetLogger.WriteLine( "Address: " & addrno, LOG_SECTION )
				If Not IsNumeric( addrno ) OrElse CInt( addrno ) < 1 Then
					addrno = AppObject.GetPsSystem.GetNextPrimary( "address" )
					AppObject.GetLogger.WriteLine( "New Address: " & addrno, LOG_SECTION )
					address.SetItem( 1, "address_addrno", addrno )
				End If
			End If
			' A result below 1 means the address save failed. The method returns that result at
			' once, so the division is not written against an unsaved address.
			retVal = address.Save( True )
			If retVal < 1 Then
				Return retVal ' Save failed
			End If

			' Save Main DataStore
			Dim detail As WeldaVan.DataWindow.DataStore = Me.GetDetailReport
			detail.SetFullState( fullStates(0) )
			' Primary keys are allocated only for a new division row; an existing row keeps its
			' divno.
			If detail.GetRowStatus( 1, Sybase.DataWindow.DataBuffer.Primary ) = Sybase.DataWindow.RowStatus.NewModified Then
				Me.SetPrimaryKeys() ' Primary Key fields need to be set prior to save
			End If

			' IF the application failed to record the addrno of the new address on 
			' the new division, this extra safety check should save the day
			addrno = address.GetItem( 1, "address_addrno" )
			' The division's addrno is compared with the address row's value, so a number
			' allocated above is copied onto the division before it is saved.
			If detail.GetItem( 1, "division_addrno" ) <> addrno Then
				detail.SetItem( 1, "division_addrno", addrno )
			End If

			retVal = detail.Save( True )
			Return retVal
		End Function

		''' <summary>
		''' A new division must sit under a company. The company ancestor id has to be a positive
		''' number, otherwise KeyNotFoundException is raised and no compno is stored.
		''' </summary>
		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
			Dim parentObjectId As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("company")
			If IsNumeric(parentObjectId) AndAlso CInt(parentObjectId) > 0 Then
				MyBase.GetDetailReport().SetItem(1, "division_compno", parentObjectId)
			Else
				Throw New Collections.Generic.KeyNotFoundException("Failed to locate the parent company for this new division")
			End If
		End Sub


		''' <summary>
		''' Builds the address store from the cached report, with the country value list loaded as a
		''' dependant section and retrieval arguments of -1, -1.
		''' </summary>
		Protected Overrides Function GetNewDetail2Report() As WeldaVan.DataWindow.DataStore
			Dim params As New CacheManager.LoadCachedReportParameters
			With params
				.ReportName = "d_detail_address_division"
				.DependantSections = New String() {"datavalues\country"}
				.RetrievalArguments = New Object() {-1, -1}
			End With
			Return AppObject.GetCacheManager.LoadCachedReport( params )
		End Function

		Protected Overrides Function GetNewDetailObject() As DetailObject
			Return New Division( Me.AppObject )
		End Function

		Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
			Return {"datavalues\turnover", "datavalues\divlimited", "datavalues\homecurrency", "datavalues\fcurrency", "datavalues\siccode", "datavalues\user" }
		End Function
		''' <summary>
		''' Called from Save for new rows. A divno that is already a positive number is left alone;
		''' otherwise a new one is allocated, written to row 1 and passed to SetObjectId.
		''' </summary>
		Protected Overrides Sub SetPrimaryKeys()
			Dim divno As String = GetDetailReport.GetItem( 1, "division_divno" )
			AppObject.GetLogger.WriteLine("Divno: " & divno, LOG_SECTION)
			If Not IsNumeric(divno) OrElse CInt(divno) < 1 Then
				divno = AppObject.GetPsSystem.GetNextPrimary( "division" )
				AppObject.GetLogger.WriteLine("New Divno: " & divno, LOG_SECTION)
				GetDetailReport.SetItem( 1, "division_divno", divno )
				SetObjectId( divno, False )
			End If
		End Sub

#End Region


	End Class

End Namespace
