' Edits one ScheduleItem's display name, operating company and catalogue code through a text box
' and two drop-downs. The operating-company list is filled with company codes from the shared
' system object, and the catalogue list is filled from the d_list_prodcatalogue data store.
' LoadSettings copies item values into the controls, and SaveSettings copies them back.
' SetScheduleItem must run before the control's Load event, because the lists are only filled when
' an item is already set.
Imports System.Collections.Generic
Imports WeldaVan.Configuration

Public Class ScheduleSettingsControl

	''' <summary>
	''' Holds a catalogue code with its description. Because ToString returns the description, the
	''' drop-down shows descriptions while the code stays available for saving.
	''' </summary>
	Private Class CatalogueCode
		Private is_code As String
		Private is_description As String

		Public Sub New(as_code As String, as_description As String)
			is_code = as_code
			is_description = as_description
		End Sub

		Public Overrides Function ToString() As String
			Return is_description
		End Function

		Public ReadOnly Property Description As String
			Get
				Return is_description
			End Get
		End Property

		Public ReadOnly Property Code As String
			Get
				Return is_code
			End Get
		End Property
	End Class

	Private ib_isNew As Boolean
	Protected io_scheduleItem As ScheduleItem
	Protected io_scheduleExtension As ScheduleExtension

	Private ib_hasLoaded As Boolean = False

	Public Sub SetScheduleExtension(ao_scheduleExtension As ScheduleExtension)
		io_scheduleExtension = ao_scheduleExtension
		ib_hasLoaded = True
	End Sub

	Public Sub SetScheduleItem(ao_scheduleItem As ScheduleItem)
		io_scheduleItem = ao_scheduleItem
		ib_isNew = False

		LoadSettings()
	End Sub

	Private Sub LoadOperatingComapanies()
		Dim lo_OperatingCompanies As List(Of OperatingCompany)
		Dim lo_OperatingCompany As OperatingCompany

		cmbOperatingCompany.Items.Clear()

		lo_operatingCompanies = App.SharedInstance.GetPsSystem().GetOperatingCompanies()

		' Add accounts to list
		For Each lo_operatingCompany In lo_operatingCompanies
			cmbOperatingCompany.Items.Add(lo_operatingCompany.Code)
		Next

		' Preselects the first company. LoadSettings may replace this with the item's own company
		' afterwards.
		cmbOperatingCompany.SelectedIndex = 0
	End Sub

	Private Sub LoadCatalogueCodes()
		Using lo_dataStore As New WeldaVan.DataWindow.DataStore("d_list_prodcatalogue")
			Dim ll_result As Long, ll_count, ll_index As Integer

			ll_result = lo_dataStore.Retrieve()

			cmbCatalogueCode.Items.Clear()
			ll_count = lo_dataStore.RowCount
			' DataStore rows are numbered from 1, so the loop runs from 1 to RowCount and adds
			' nothing when zero rows are retrieved.
			For ll_index = 1 To ll_count
				cmbCatalogueCode.Items.Add(New CatalogueCode(lo_dataStore.GetItem(ll_index, "cataloguecode"), lo_dataStore.GetItem(ll_index, "cataloguedesc")))
			Next ll_index

			cmbCatalogueCode.SelectedIndex = 0
		End Using
	End Sub

	Public Overridable Sub SaveSettings()
		io_scheduleItem.DisplayName = txtDisplayName.Text
		io_scheduleItem.OperatingCompany = cmbOperatingCompany.SelectedItem.ToString
		' Only the code is stored on the item, never the description. The selected item must be a
		' CatalogueCode object.
		io_scheduleItem.CatalogueCode = DirectCast(cmbCatalogueCode.SelectedItem, CatalogueCode).Code
	End Sub

	Public Overridable Sub LoadSettings()
		txtID.Text = io_scheduleItem.ScheduleItemID
		txtDisplayName.Text = io_scheduleItem.DisplayName
		cmbOperatingCompany.SelectedItem = io_scheduleItem.OperatingCompany
		SelectCatalogueCode(io_scheduleItem.CatalogueCode)
	End Sub

	''' <summary>
	''' Searches by Code because the list holds CatalogueCode objects rather than strings. If
	''' nothing matches, the current selection is left unchanged.
	''' </summary>
	Private Sub SelectCatalogueCode(as_catalogueCode As String)
		Dim li_index As Integer

		For li_index = 0 To cmbCatalogueCode.Items.Count - 1
			If DirectCast(cmbCatalogueCode.Items(li_index), CatalogueCode).Code = as_catalogueCode Then
				cmbCatalogueCode.SelectedIndex = li_index
				Exit For
			End If
		Next
	End Sub

	Private Sub ImportControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		Try
			' LoadSettings runs again here because a call from SetScheduleItem before Load meets
			' empty drop-downs, so its selections cannot match anything.
			If io_scheduleItem IsNot Nothing Then
				LoadOperatingComapanies()
				LoadCatalogueCodes()
				LoadSettings()
			End If
		Catch loe_error As Exception
			WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(loe_error)
		End Try
	End Sub
End Class
