' Creates a new business or individual contact record from two DataWindow panels: rvMain holds the
' contact, company and division columns, and rvAddress holds the address. Checking a record-type
' radio button loads a detail object, and that object's two reports supply the layout and blank
' data for both panels. OK accepts the edits, copies company values into the division columns and
' checks required fields. It then saves snapshots of both panels inside ProgressForm.Run and, on
' success, opens the record or posts a follow-up action. The save outcome passes back to the click
' handler through _lastSaveResult and _saveErrorText.
Imports WeldaVan.Core
Imports Sybase.DataWindow
Imports WeldaVan.XmlApi
Imports WeldaVan.Integration
Imports WeldaVan.DataWindow
Imports WeldaVan.CrmCoreHelper
Imports WeldaVan.UI
Imports WeldaVan.UI.Forms
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.WindowAction
Imports WeldaVan.UI.Drilldown
Imports WeldaVan.UI.CRM.Detail

Namespace CrmCore.UI.General
Public Class NewRecordForm
    Inherits BaseForm

#Region "Members"
    ''' <summary>
    ''' Current detail object; it supplies both report layouts and performs the save, and it is
    ''' disposed whenever another record type is loaded.
    ''' </summary>
    Private _detail As BaseDetail
    ''' <summary>
    ''' Shared application instance, used here for the current user ID and the module licence
    ''' checks.
    ''' </summary>
    Private _app As App = App.SharedInstance

    ''' <summary>
    ''' Assigned in the Load handler, so their events are only handled once the form has loaded.
    ''' </summary>
    Private WithEvents _mainDw As WeldaVan.UI.DataWindow.DataWindowControl
    Private WithEvents _addressDw As WeldaVan.UI.DataWindow.DataWindowControl
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Load Detail"
    ''' <summary>
    ''' Disposes any previous detail first, then calls CreateNew(Nothing) so the new detail's
    ''' reports hold a fresh record. Their full states are then copied into the panels: the detail
    ''' report into rvMain and the second report into rvAddress. Redraw stays off until every step
    ''' below has run.
    ''' </summary>
    Private Sub SetDetail(ByVal detail As BaseDetail)
        If _detail IsNot Nothing Then
            _detail.Dispose()
            _detail = Nothing
        End If
        _detail = detail
        _detail.CreateNew(Nothing)

        rvMain.SetRedrawOff()
        rvAddress.SetRedrawOff()

        rvMain.DataWindowControl.SetFullState(_detail.GetDetailReport().GetFullState())
        rvMain.DataWindowControl.FullStateDwName = _detail.GetDetailReport().GetDataWindowName()

        rvAddress.DataWindowControl.SetFullState(_detail.GetDetail2Report().GetFullState())
        rvAddress.DataWindowControl.FullStateDwName = _detail.GetDetail2Report().GetDataWindowName()

        With rvMain.DataWindowControl
            Dim divisionOpCoDdw As DataWindowChild = .GetChild("division_opcompany")
            ' With exactly one division/op company choice, row 1 is filled with its opco_code and
            ' the column leaves the tab order (TabSequence 0); with zero or several choices the
            ' user must pick.
            If divisionOpCoDdw.RowCount = 1 Then
                .SetItem(1, "division_opcompany", divisionOpCoDdw.GetItemString(1, "opco_code"))
                .GetControlObject(Of DWColumnDDDW)("division_opcompany").TabSequence = 0
            End If
        End With

        rvMain.CompatibilityName = "dw_main"
        rvAddress.CompatibilityName = "dw_address"

        rvMain.DataWindowControl.ShowEditColumns()
        rvAddress.DataWindowControl.ShowEditColumns()

        Me.CompatibilityName = "w_popup_newrecord"
        Me.FullName = Me.CompatibilityName
        ' Runs on every record-type switch, because each switch loads a new full state into
        ' rvMain.
        FilterAccountManagers()
        rvMain.SetRedrawOn()
        rvAddress.SetRedrawOn()
    End Sub

    Private Sub LoadB2b()
        Dim detail As New NewRecordDetail
        SetDetail(detail)
    End Sub

    Private Sub LoadB2c()
        Dim detail As New ContactB2cDetail
        SetDetail(detail)
    End Sub
#End Region

#Region "Filter Account Manager Dropdown"
    ''' <summary>
    ''' Limits the company_owner dropdown to rows whose request_user is the trimmed current user ID
    ''' or empty. Single quotes are doubled so that a user ID such as O'Neil becomes 'O''Neil'
    ''' inside the filter expression.
    ''' </summary>
    Public Sub FilterAccountManagers()
        Dim accountManagerDdw As DataWindowChild = Me.rvMain.DataWindowControl.GetChild("company_owner")
        Dim validUserName As String = Replace(Trim(_app.GetUserID()), "'", "''")
        Dim changeFilter As String = "request_user = '" & validUserName & "' OR request_user = ''"
        accountManagerDdw.SetFilter(changeFilter)
        accountManagerDdw.Filter()
    End Sub
#End Region

#Region "Window Events"
    Private _lastSaveResult As Integer
    Private _saveErrorText As String

    ''' <summary>
    ''' Checking rbBusiness here raises its CheckedChanged event, which loads the business detail.
    ''' If the account module is unlicensed, no radio button is checked, so no detail is loaded
    ''' until the user picks Individual.
    ''' </summary>
    Private Sub NewRecordForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _mainDw = rvMain.DataWindowControl
            _addressDw = rvAddress.DataWindowControl
            rvMain.AllowFullRowSelect = False
            rvAddress.AllowFullRowSelect = False

            rvMain.DataWindowControl.DrillDownEnabled = False
            rvAddress.DataWindowControl.DrillDownEnabled = False

            If _app.GetPsSystem().IsModuleLicensed(PscrmModules.CRM_Account) Then
                Me.rbBusiness.Checked = True
            Else
                Me.rbBusiness.Enabled = False
            End If

            If _app.GetPsSystem().IsModuleLicensed(PscrmModules.CRM_Contact) = False Then
                Me.rbIndividual.Enabled = False
            End If

            ' Follow-up actions are enabled only for licensed modules; an unlicensed option stays
            ' visible but cannot be chosen.
            Me.rbCreateLead.Enabled = _app.GetPsSystem().IsModuleLicensed(PscrmModules.CRM_Lead)
            Me.rbCreateProblem.Enabled = _app.GetPsSystem().IsModuleLicensed(PscrmModules.CRM_Problem)
            Me.rbCreateQuoteOrder.Enabled = _app.GetPsSystem().IsModuleLicensed(PscrmModules.Quotes)

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "Commit"
    ''' <summary>
    ''' Validates, saves and closes; the window stays open whenever the save result is anything
    ''' other than 1.
    ''' </summary>
    Private Sub cbOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOK.Click
        Try
            rvAddress.AcceptText()
            rvMain.AcceptText()

            ' accept text may change columns etc, so we need to copy them
            ' because the detail process is in a new thread, causing drilldown incompatibilities
            ' because this is a child thread
            rvMain.AcceptText()
            rvAddress.AcceptText()

            ' For a business record, division name and account manager are copied from the company
            ' name and owner before the states are captured, so the saved division matches the
            ' company.
            If rbBusiness.Checked Then
                Dim newCompanyRecord As String = rvMain.GetItem(1, "company_compname")
                rvMain.SetItem(1, "division_divname", newCompanyRecord)
                newCompanyRecord = rvMain.GetItem(1, "company_owner")
                rvMain.SetItem(1, "division_account_mgr", newCompanyRecord)
            End If

            ' The full states are captured here, before ProgressForm.Run, and handed to Save, so
            ' the save works on these snapshots rather than on the live panels.
            Dim fsMain As DataWindowFullState = rvMain.DataWindowControl.GetFullState()
            Dim fsAddress As DataWindowFullState = rvAddress.DataWindowControl.GetFullState()

            ' Missing required fields from both panels are merged into one list and reported in a
            ' single message shown through the main panel; in that case no save is attempted.
            Dim mandatoryFields As List(Of DWColumn) = rvMain.DataWindowControl.GetMissingRequiredFields()
            mandatoryFields.AddRange(rvAddress.DataWindowControl.GetMissingRequiredFields())
            If mandatoryFields.Count > 0 Then
                rvMain.DataWindowControl.ShowMissingRequiredFieldsMessage(mandatoryFields)
                Exit Sub
            End If

            ' Cleared so that only an error text set by this save attempt is shown below.
            _saveErrorText = ""
            ProgressForm.Run(
            Sub()
                Try
                    Save(fsMain, fsAddress)

                Catch ex As Exception
                    WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
                    _lastSaveResult = -1
                End Try
            End Sub, "Creating new record...")


            ' checks to see if the record saved correctly, only then close the window
            If _lastSaveResult = 1 Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If

            ' Save sets this text only when the detail's Save returns a value other than 1.
            If Trim(_saveErrorText) <> "" Then
                MessageBox.Show(Config.ParentForm, _saveErrorText, Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only a result of 1 counts as success and triggers the follow-up action. Any other result
    ''' fetches the detail's save error text, and an exception records -1 so the window stays open.
    ''' </summary>
    Private Sub Save(ByVal fsMain As DataWindowFullState, ByVal fsAddress As DataWindowFullState)
        Try
            Dim result As Integer = _detail.Save({fsMain, fsAddress})
            _lastSaveResult = result
            If _lastSaveResult = 1 Then
                DoNextAction()
            Else
                _saveErrorText = _detail.GetSaveErrorText()
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            _lastSaveResult = -1
        End Try
    End Sub

    ''' <summary>
    ''' Reads the new contact number from row 1 of the detail report after the save. Each follow-up
    ''' option posts a string built from it; for example, contact 1042 with Create Lead posts
    ''' "new:contact:1042:lead". With none of the four options checked, nothing happens.
    ''' </summary>
    Private Sub DoNextAction()
        Dim contactNumber As String = _detail.GetDetailReport.GetItem(1, "contact_contno")
        If rbNoFurtherAction.Checked Then
            LoadRecordInWeldaVanCRM("contact", contactNumber, Nothing)
        ElseIf rbCreateLead.Checked Then
            Application.CRM.PostAction("newrecord", "new:contact:" & contactNumber & ":lead")
        ElseIf rbCreateProblem.Checked Then
            Application.CRM.PostAction("newrecord", "new:contact:" & contactNumber & ":problem")
        ElseIf rbCreateQuoteOrder.Checked Then
            Application.CRM.PostAction("newrecord", "new:contact:" & contactNumber & ":quote")
        End If
    End Sub

    Private Sub cbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "Radio Checked Changed Events"
    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, so acting only on the checked side
    ''' loads the detail once per switch.
    ''' </summary>
    Private Sub rbBusiness_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbBusiness.CheckedChanged
        Try
            If rbBusiness.Checked Then
                LoadB2b()
                rvMain.Focus()
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub rbIndividual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbIndividual.CheckedChanged
        Try
            If rbIndividual.Checked Then
                LoadB2c()
                rvMain.Focus()
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "DataWindow Item Change Events"
    ''' <summary>
    ''' Runs as the user types, so derived columns follow each keystroke. The salutation is rebuilt
    ''' as title, a space, then surname; for example, "Dr" and "Lee" give "Dr Lee". The source is
    ''' copied to company and division only for business records, and the company name always
    ''' mirrors into the division name.
    ''' </summary>
    Private Sub _mainDw_EditChanged(ByVal sender As Object, ByVal e As EditChangedEventArgs) Handles _mainDw.EditChanged
        Try
            Select Case LCase(e.ColumnName)
                Case "contact_title"
                    _mainDw.SetItem(1, "contact_salutation", e.Data & " " & _mainDw.GetItem(1, "contact_surname"))
                Case "contact_surname"
                    _mainDw.SetItem(1, "contact_salutation", _mainDw.GetItem(1, "contact_title") & " " & e.Data)
                Case "contact_source"
                    If rbBusiness.Checked Then
                        _mainDw.SetItem(1, "company_source", e.Data)
                        _mainDw.SetItem(1, "division_source", e.Data)
                    End If
                Case "company_compname"
                    _mainDw.SetItem(1, "division_divname", e.Data)
            End Select
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "Address Lookup"
    ''' <summary>
    ''' Name of the event looked up in the host's event manager before an address lookup is raised.
    ''' </summary>
    Dim EVENT_ADDRESS_LOOKUP As String = "address.lookup.before"

    Private Sub rvAddress_ItemChanged(sender As Object, e As Sybase.DataWindow.ItemChangedEventArgs) Handles rvAddress.ItemChanged
        Try
            Select Case LCase(e.ColumnName)
                Case "address_address1", "address_postcode"
                    FireAddressLookupEvent(LCase(e.ColumnName), e.Data, e)
            End Select
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless the event is registered. Otherwise it fills a message with the current
    ''' address columns and the entered value, processes the event, and then writes all seven
    ''' address columns back from the message.
    ''' </summary>
    Private Sub FireAddressLookupEvent(ByVal field As String, ByVal value As String, ByVal e As Sybase.DataWindow.ItemChangedEventArgs)
        Dim manager As WeldaVan.CrmCore.Integration.EventManager = CrmHostForm.Instance.GetEventManager()
        If manager.IsRegisteredEvent(EVENT_ADDRESS_LOOKUP) = True Then
            Dim msg As New EventMessage
            msg.ClearData()
            msg.SetDataString("address1", Me.rvAddress.GetItem(1, "address_address1"))
            msg.SetDataString("address2", Me.rvAddress.GetItem(1, "address_address2"))
            msg.SetDataString("address3", Me.rvAddress.GetItem(1, "address_address3"))
            msg.SetDataString("address4", Me.rvAddress.GetItem(1, "address_address4"))
            msg.SetDataString("address5", Me.rvAddress.GetItem(1, "address_address5"))
            msg.SetDataString("country", Me.rvAddress.GetItem(1, "address_country"))
            msg.SetDataString("postcode", Me.rvAddress.GetItem(1, "address_postcode"))
            msg.SetDataString("enteredvalue", value)

            manager.ProcessEvent(EVENT_ADDRESS_LOOKUP)

            ' The field name loses its "address_" prefix (8 characters, so Mid starts at 9); for
            ' example, "address_postcode" becomes "postcode". If the message's value under that
            ' key differs from the entered value, the edit is rejected but focus may still move.
            If value <> msg.GetDataValueString(Mid(field, Len("address_") + 1)) Then
                e.Action = Sybase.DataWindow.ItemChangedAction.RejectAndAllowFocusChange
            End If

            Me.rvAddress.SetItem(1, "address_address1", msg.GetDataValueString("address1"))
            Me.rvAddress.SetItem(1, "address_address2", msg.GetDataValueString("address2"))
            Me.rvAddress.SetItem(1, "address_address3", msg.GetDataValueString("address3"))
            Me.rvAddress.SetItem(1, "address_address4", msg.GetDataValueString("address4"))
            Me.rvAddress.SetItem(1, "address_address5", msg.GetDataValueString("address5"))
            Me.rvAddress.SetItem(1, "address_country", msg.GetDataValueString("country"))
            Me.rvAddress.SetItem(1, "address_postcode", msg.GetDataValueString("postcode"))
        End If
    End Sub
#End Region

End Class
End Namespace
