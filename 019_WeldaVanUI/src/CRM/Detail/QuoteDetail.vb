' Prepares and saves quote headers. When a new quote is parented, SetParentRecordIds stamps the
' division, contact, lead and problem numbers and picks a salesperson from the lead or the nearest
' ancestor. It then sets an expiry date from a system option, settles the operating company and
' sales ledger (asking the user when the division has several ledgers), and copies that ledger's
' discount and settlement terms onto the quote. A quote number is allocated only when missing, and
' an empty salesperson becomes null before saving.
Imports System.ServiceModel
Imports WeldaVan.CaseManager
Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration
Imports WeldaVan.Core
Imports WeldaVan.IntegratedAccounts
Imports WeldaVan.Resources
Imports WeldaVan.XmlApi

Namespace CRM.Detail

	Public Class QuoteDetail
		Inherits BaseDetail

		Public Sub New()
			MyBase.New( "quote" )
		End Sub

		Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
			Return {
				"datavalues\leadsrc",
				"datavalues\user"
			}
		End Function

#Region "Base Property Overrides"

		Protected Overrides Function GetNewDetailObject() As DetailObject
			' Do not return the WSDL enumerated class, but the enhanced class
			Return New XmlApi.Quote( Me.AppObject )
		End Function

		Public Overrides Function Save(fullStates() As Sybase.DataWindow.DataWindowFullState) As Integer
			Return MyBase.Save(fullStates)
		End Function

		''' <summary>
		''' Only an exactly empty salesperson is nulled, for instance when neither a lead nor any
		''' ancestor supplied one. The base BeforeSave then runs.
		''' </summary>
		Protected Overloads Overrides Sub BeforeSave(detail As WeldaVan.DataWindow.DataStore)
			Dim value As String = detail.GetItem(1, "quotehdr_salesperson")
			If value = "" Then
				detail.SetItemNull(1, "quotehdr_salesperson")
			End If
			MyBase.BeforeSave(detail)
		End Sub

		Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
			' Quotes can be attached to one of: contact, lead, problem, sledger or inventory. But in the final save, it MUST be attached to a contact
			Dim parentContno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("contact")
			Dim leadno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("lead")
			Dim probno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("problem")
			Dim parentDivno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
			Dim sledgerid As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("sledger")
			Dim opco As String
			Dim rowCount As Integer
			Dim salesPerson As String = ""
			Dim quoteFlag As Boolean

			' quoteFlag marks a missing division. The exception below fires only when the contact
			' is missing too, so at least one of the two must be a positive number.
			If IsNumeric(parentDivno) AndAlso CInt(parentDivno) > 0 Then
				GetDetailReport.SetItem( 1, "quotehdr_divno", parentDivno )
			Else
				quoteFlag = True
			End If

			If IsNumeric(parentContno) AndAlso CInt(parentContno) > 0 Then
				GetDetailReport.SetItem( 1, "quotehdr_contno", parentContno )
			Else
				If quoteFlag Then
					Throw New KeyNotFoundException("Failed to locate the parent divno for this new quote: " & parentDivno)
				End If
			End If
			' With a positive lead number, the lead must load or KeyNotFoundException is raised.
			' Its salesperson and enquiry-source fields are copied, and the ancestor fallback
			' below is skipped.
			If IsNumeric(leadno) AndAlso CInt(leadno) > 0 Then
				GetDetailReport.SetItem( 1, "quotehdr_leadno", leadno )
				Using lead As New XmlApi.Lead( Me.AppObject )
					rowCount = lead.Load( CInt(leadno))
					If rowCount < 1 Then
						Throw New KeyNotFoundException("Failed to locate the parent leadno for this new quote: " & leadno)
					End If
					salesPerson = lead.GetItem(1, "lead_salesperson")
					GetDetailReport.SetItem(1, "quotehdr_enquirysource", lead.GetItem(1, "lead_leadsrccd") )
					GetDetailReport.SetItem(1, "quotehdr_enquirysourceother", lead.GetItem(1, "lead_leadsourceother") )
					GetDetailReport.SetItem(1, "quotehdr_enquirysourceactivity", lead.GetItem(1, "lead_leadsourceactivity") )
				End Using
			Else
				' Without a lead, the salesperson falls back from division desc3 to company desc3
				' to contact desc4, treating values made only of spaces as missing.
				salesPerson = parentAncestorDataStore.GetAncestorValue("division", "desc3")
				If Trim(salesPerson) = "" Then
					salesPerson = parentAncestorDataStore.GetAncestorValue("company", "desc3")
				End If
				If Trim(salesPerson) = "" Then
					salesPerson = parentAncestorDataStore.GetAncestorValue("contact", "desc4")
				End If
			End If
			GetDetailReport.SetItem( 1, "quotehdr_salesperson", salesPerson )

			If IsNumeric(probno) AndAlso CInt(probno) > 0 Then
				GetDetailReport.SetItem( 1, "quotehdr_probno", probno )
			Else
				' Quotes can be made to multiple problems, so a missing problem is not an error
			End If
			' A numeric option sets the end date to today plus that many days, stored as text. A
			' non-numeric option leaves the end date unchanged.
			Dim value As String = AppObject.GetPsSystem.GetSystemOption("quote expiry default days")
			If IsNumeric(value) Then
				GetDetailReport.SetItem( 1, "quotehdr_enddate", Date.Today.AddDays(CInt(value)) & "" )
			End If
			' With no division, the division is taken from the contact when the contact loads
			' exactly one row. CInt on parentContno is only reached after the contact check above
			' passed, because a missing division with a missing contact has already thrown.
			If Not IsNumeric(parentDivno) OrElse CInt(parentDivno) <= 0 Then
				Using contact As New XmlApi.ContactB2C( Me.AppObject )
					rowCount = contact.Load(CInt(parentContno))
					If rowCount = 1 Then
						parentDivno = contact.GetItem(1, "contact_divno")
					End If
				End Using
			End If

			' The ledger list is read through the cache manager in ObtainFromDatabase mode. It is
			' retrieved for the division found so far, which is still the original value if the
			' contact lookup did not return one row.
			Dim op As New Configuration.CacheManager.LoadCachedReportParameters
			With op
				.ReportName = "d_list_sledgers_forquote"
				.LoadType = CacheManager.LoadCachedMode.ObtainFromDatabase
				.RemoveFlag( CacheManager.LoadCachedReportFlags.UpdateToolbar )
			End With
			Using list As WeldaVan.DataWindow.DataStore = App.SharedInstance.GetCacheManager.LoadCachedReport(  op )
				rowCount = list.Retrieve(parentDivno)
				' One ledger fills the opco, currency and sledgerid directly. Several ledgers open
				' a selection dialog, where cancelling throws UserCancelledException. No ledger at
				' all asks only for an operating company, leaving sledgerid as the ancestor's
				' value.
				If list.RowCount = 1 Then
					GetDetailReport.SetItem(1, "quotehdr_opco_code", list.GetItem(1, "opco") )
					GetDetailReport.SetItem(1, "quotehdr_fcurr", list.GetItem(1, "currencycode") )
					sledgerid = list.GetItem(1, "sledgerid")
				ElseIf list.RowCount > 1 Then
					' Open Dialog Box
					Application.DoEvents()
					Using newForm As New CrmCore.Dialog.SelectSledgerForQuoteForm
						newForm.SetDivision( list )
						Dim result As DialogResult = newForm.ShowDialog()
						If result = DialogResult.OK Then
							GetDetailReport.SetItem(1, "quotehdr_opco_code", newForm.GetOpco() )
							GetDetailReport.SetItem(1, "quotehdr_targetledger", newForm.GetSalesLedger() )
							GetDetailReport.SetItem(1, "quotehdr_fcurr", newForm.GetCurrencyCode() )
							sledgerid = newForm.GetSalesLedger()
						Else
							Throw New UserCancelledException
						End If
					End Using
				Else
					opco = UI.CRM.General.DialogFactory.SelectOperatingCompany
					If Trim(opco) = "" Then
						Throw New UserCancelledException
					Else
						GetDetailReport.SetItem(1, "quotehdr_opco_code", opco)
					End If
				End If
			End Using

			' Now collect the default payment discount arrangement from the Sales Ledger chosen
			opco = GetDetailReport.GetItem(1, "quotehdr_opco_code")
			' The discount terms are read from the chosen ledger with opco and sledgerid as
			' parameters. If no row matches, the quote's discount fields are left as they were.
			Dim sql As String = "select compoundoveralldiscount, overalldiscount, settlementdiscount1, settlementdiscount2, settlementdays1, settlementdays2 " &
				"FROM dba.sledger where opco = ? and sledgerId = ?"
			Using reader As IDataReader = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteReader( sql, opco, sledgerid )
				If reader.Read Then
					value = reader.GetValue(0)
					GetDetailReport.SetItem(1, "quotehdr_compoundoveralldiscount", value )
					' A compound flag of "-1" stores 0 as the overall discount; for example, flag
					' -1 with an overall discount of 5 gives 0. Any other flag copies the ledger's
					' overall discount.
					If value = "-1" Then
						' Compound Overall Discount is "compound off invoice totals". Do not carry through the overall discount
						value = "0"
					Else
						value = reader.GetValue(1)
					End If
					GetDetailReport.SetItem(1, "quotehdr_overalldiscountpercent", value )
					value = reader.GetValue(2)
					GetDetailReport.SetItem(1, "quotehdr_settlementdiscountpercent1", value )
					value = reader.GetValue(3)
					GetDetailReport.SetItem(1, "quotehdr_settlementdiscountpercent2", value )
					value = reader.GetValue(4)
					GetDetailReport.SetItem(1, "quotehdr_settlementdays1", value )
					value = reader.GetValue(5)
					GetDetailReport.SetItem(1, "quotehdr_settlementdays2", value )
				End If
			End Using

		End Sub

		''' <summary>
		''' Allocates a quoteno from the "quotehdr" sequence only when the current value is not a
		''' positive number, then records it on row 1 and through SetObjectId.
		''' </summary>
		Protected Overrides Sub SetPrimaryKeys()
			Dim quoteno As String = GetDetailReport.GetItem( 1, "quotehdr_quoteno" )
			AppObject.GetLogger.WriteLine("quoteno: " & quoteno, LOG_SECTION)
			If Not IsNumeric(quoteno) OrElse CInt(quoteno) < 1 Then
				quoteno = AppObject.GetPsSystem.GetNextPrimary( "quotehdr" )
				AppObject.GetLogger.WriteLine("New quoteno: " & quoteno, LOG_SECTION)
				GetDetailReport.SetItem( 1, "quotehdr_quoteno", quoteno )
				SetObjectId( quoteno, False )
			End If
		End Sub

#End Region


	End Class

End Namespace
