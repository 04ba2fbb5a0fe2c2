' Lets the user pick the CRM record (suggested, contact, lead, problem or quote) that a mail item
' is saved against. The caller must run initialise first: it stores the mail item, fills the
' description, preview, attachment summary and suggested-search arguments, and hides the form.
' Load and Shown then build the module tree, seed the searches and make the form visible again.
' Each search control routes drill-downs, the Enter key and the OK button into btnOK_Click, which
' validates the choice and copies it into SelectedObject. The active tab decides which search
' control supplies the selection.
Imports WeldaVan.UI.DataWindow.DrillDownService

Public Class RecordSelect
    
    Private mo_currentitem As MailItem
    Private ib_contactrecommend As Boolean = False
    Private ib_recentrecommend As Boolean = False
    Private ib_leadrecommend As Boolean = False
    Private ib_problemrecommend As Boolean = False
    Private ib_quoterecommend As Boolean = False
    ''' <summary>
    ''' Retrieval arguments for the suggested report, six slots (indexes 0 to 5), filled by
    ''' generateSuggestedArray. The position of each value is what the report reads.
    ''' </summary>
    Private is_suggestedarray(5) As String
    Private ib_defaultsLoaded As Boolean = False
    ''' <summary>
    ''' Document number of an earlier save with the same preview hash; an empty string means no
    ''' duplicate was found.
    ''' </summary>
    Private is_dupedocument As String = ""
    ''' <summary>
    ''' Set by btnOK_Click once a row is chosen, for the caller to read after the dialog closes.
    ''' </summary>
    Public SelectedObject As DrillDownValue
    ''' <summary>
    ''' Description text as first generated from the subject, compared on OK to detect that the user
    ''' never edited it.
    ''' </summary>
    Private is_defaultDescription As String

    Public Sub New()

        InitializeComponent()
        ' always load at 100% dpi
        Me.ScaleCore(1, 1)

    End Sub

    ''' <summary>
    ''' Runs after initialise, so mo_currentitem is already set here.
    ''' </summary>
    Private Sub RecordSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' set module icons
            Dim ilist As ImageList = New ImageList
            ' Images are indexed in the order added: problem 0, lead 1, quote 2, contact 3, find
            ' 4.
            ilist.ImageSize = New System.Drawing.Size(32, 32)
            ilist.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            ilist.Images.Add(WeldaVan.UI.Resources.PSCRM32.icons_objects_problem_32_problem_png)
            ilist.Images.Add(WeldaVan.UI.Resources.PSCRM32.icons_objects_lead_32_lead_png)
            ilist.Images.Add(WeldaVan.UI.Resources.PSCRM32.icons_objects_quote_32_quote_png)
            ilist.Images.Add(WeldaVan.UI.Resources.PSCRM32.icons_objects_contact_32_contact_png)
            ilist.Images.Add(WeldaVan.UI.Resources.PSCRM32.icons_general_find_32_find_png)
            ' PB14977
            Me.tvType.ImageList = ilist

            ' check for add ons
            ' PB13012, PB14436 - pass in mail object to determine suggested
            configureScreenForValidModules()

            ' Check for row, highlight suggested if exists
            If SuggestedSearchReportControl.GetRowCount() > 0 Then
                ' select first row
                SuggestedSearchReportControl.SelectRow(1, True)
            End If

            ' Check attachment pop up
            Dim lae_setting As GlobalConstants.ATTACH_POP_SETTING = HelperFunctions.getAttachmentPopSetting()

            ' PB13259
            If lae_setting = GlobalConstants.ATTACH_POP_SETTING.ALWAYS And mo_currentitem.attachmentCount > 0 Then
                ' Opens the attachment dialog automatically when the setting is ALWAYS and the
                ' mail has attachments, or when it is REMOVED and some attachments were removed
                ' automatically.
                showManageAttachments()
            ElseIf lae_setting = GlobalConstants.ATTACH_POP_SETTING.REMOVED And mo_currentitem.attachmentsAutoRemoved Then
                showManageAttachments()
            End If

        Catch ex As Exception
            ' Any failure while loading reports the error and closes the dialog, while Finally
            ' still restores the opacity that initialise set to 0.
            HelperFunctions.HandleError(ex)
            Me.Close()
        Finally
            ' show the form again
            Me.Opacity = 1
        End Try
    End Sub

    Private Sub RecordSelect_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Enforce resize at 100% dpi
        Me.ScaleCore(1, 1)

        ' The flag makes the four search boxes get seeded with the mail's address list only once.
        If Not ib_defaultsLoaded Then
            LeadSearchReportControl.SetSearchText(mo_currentitem.getSearchAddressList())
            ProblemSearchReportControl.SetSearchText(mo_currentitem.getSearchAddressList())
            ContactSearchReportControl.SetSearchText(mo_currentitem.getSearchAddressList())
            QuoteSearchReportControl.SetSearchText(mo_currentitem.getSearchAddressList())
            ib_defaultsLoaded = True
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A current row of zero or less means nothing is selected in the active search control.
        If getSelectedSearchControl().CurrentRow() <= 0 Then
            ' cancel
            ' PB7410
            MsgBox("You must select a CRM record to save against.", MsgBoxStyle.Exclamation, "Save To CRM")
            ' Resetting DialogResult to None keeps the form open, which cancels the OK that the
            ' button or a caller set.
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            ' Stored before the unchanged-subject prompt, so it stays set even if that prompt
            ' resets the dialog result.
            SelectedObject = getSelectedObject()

            ' PB14803 - checking if subject not a response has been changed
            If GetSetting("PSCRMSaveToCRM", "Settings", "PromptWhenDefaultDescription", "True") = "True" And
            is_defaultDescription = txtDescription.Text Then
                ' Asks for confirmation only when the setting is on (it defaults to "True" when
                ' absent) and the description still equals the generated one; any answer other
                ' than Yes keeps the dialog open.
                Dim suc As New SubjectUnchanged
                If suc.ShowDialog <> Windows.Forms.DialogResult.Yes Then
                    ' reset form
                    Me.DialogResult = Windows.Forms.DialogResult.None
                End If
            End If


        End If
    End Sub

    Private Sub btnManageAttachments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManageAttachments.Click
        ' Same dialog as the automatic pop-up; the summary label is rebuilt only if it returns OK.
        showManageAttachments()
    End Sub

    Private Sub lblDupelicateDoc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblDupelicateDoc.Click
        ' Does nothing when no duplicate was found, because the label is hidden and the id is
        ' empty in that case.
        If is_dupedocument <> "" Then
            HelperFunctions.openDocInPS(is_dupedocument)
            HelperFunctions.showPSCRM()
        End If
    End Sub

    ''' <summary>
    ''' Each typed search control gets its search configuration, has its close button hidden and
    ''' sends drill-downs to ReportDrillDown. Errors are reported without closing the form.
    ''' </summary>
    Private Sub ContactSearchReportControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContactSearchReportControl.Load
        Try
            Dim search As WeldaVan.UI.CRM.Search.Configuration.ContactSearch = New WeldaVan.UI.CRM.Search.Configuration.ContactSearch
            ContactSearchReportControl.SetSearch(search)
            ContactSearchReportControl.SetCloseVisible(False)
            AddHandler ContactSearchReportControl.DrillDown, AddressOf Me.ReportDrillDown
        Catch ex As Exception
            ' PB14436
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

    Private Sub LeadSearchReportControl_Load(sender As Object, e As EventArgs) Handles LeadSearchReportControl.Load
        Try
            Dim search As WeldaVan.UI.CRM.Search.Configuration.LeadSearch = New WeldaVan.UI.CRM.Search.Configuration.LeadSearch
            LeadSearchReportControl.SetSearch(search)
            LeadSearchReportControl.SetCloseVisible(False)
            AddHandler LeadSearchReportControl.DrillDown, AddressOf Me.ReportDrillDown
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub


    Private Sub QuoteSearchReportControl_Load(sender As Object, e As EventArgs) Handles QuoteSearchReportControl.Load
        Try
            Dim search As WeldaVan.UI.CRM.Search.Configuration.QuoteSearch = New WeldaVan.UI.CRM.Search.Configuration.QuoteSearch
            QuoteSearchReportControl.SetSearch(search)
            QuoteSearchReportControl.SetCloseVisible(False)
            AddHandler QuoteSearchReportControl.DrillDown, AddressOf Me.ReportDrillDown
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

    Private Sub ProblemSearchReportControl_Load(sender As Object, e As EventArgs) Handles ProblemSearchReportControl.Load
        Try
            Dim search As WeldaVan.UI.CRM.Search.Configuration.ProblemSearch = New WeldaVan.UI.CRM.Search.Configuration.ProblemSearch
            ProblemSearchReportControl.SetSearch(search)
            ProblemSearchReportControl.SetCloseVisible(False)
            AddHandler ProblemSearchReportControl.DrillDown, AddressOf Me.ReportDrillDown
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the visible tab to match the selected tree node when the tree gains focus.
    ''' </summary>
    Private Sub tvType_GotFocus(sender As Object, e As EventArgs) Handles tvType.GotFocus
        showSearchTab()
    End Sub


    Private Sub btnOptions_Click(sender As Object, e As EventArgs) Handles btnOptions.Click
        Dim options As New OptionsForm
        options.ShowDialog()
    End Sub

    Private Sub SuggestedSearchReportControl_KeyDown(sender As Object, e As KeyEventArgs) Handles SuggestedSearchReportControl.KeyDown

        ' SuppressKeyPress also stops a KeyPress from being raised for this Enter, so the
        ' form-level KeyPress handler does not handle the same key again.
        If e.KeyCode = Keys.Enter Then
            ' select item
            e.SuppressKeyPress = True
            ' Setting OK first lets btnOK_Click either keep it, closing the dialog, or reset it to
            ' None when validation fails.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            btnOK_Click(Me, Nothing)
        ElseIf e.KeyCode = Keys.Escape Then
            ' cancel
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

        End If
    End Sub

    Private Sub lblBodyPreview_Click(sender As Object, e As EventArgs) Handles lblBodyPreview.Click
        Dim epf As New EmailBodyPreview
        ' Shows the full body without blocking, passing the preview label and this form to the
        ' preview window.
        epf.initialise(mo_currentitem.bodyText, lblBodyPreview, Me)
        epf.Show()
    End Sub


    ''' <summary>
    ''' Relies on initialise having filled is_suggestedarray before this control loads, because the
    ''' array is passed as retrieval arguments before the search is run.
    ''' </summary>
    Private Sub SuggestedSearchReportControl_Load(sender As Object, e As EventArgs) Handles SuggestedSearchReportControl.Load
        Dim search As New WeldaVan.UI.CRM.Search.Configuration.ReportSearch
        search.SetReportFromDatabase("sr_stcrm_suggested", "Suggested")
        SuggestedSearchReportControl.SetRetrievalArguments(is_suggestedarray)
        SuggestedSearchReportControl.SetSearch(search)
        SuggestedSearchReportControl.PerformSearch()
        SuggestedSearchReportControl.SetCloseVisible(False)
        AddHandler SuggestedSearchReportControl.DrillDown, AddressOf Me.ReportDrillDown

    End Sub

    ''' <summary>
    ''' After the new-record prompt, goes back to the Suggested node and reruns that search so its
    ''' rows reflect any record just created.
    ''' </summary>
    Private Sub newCRMRecord(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim nrptf As New NewRecordPrompt
        ' PB13245
        nrptf.initialise(getSelectedObject().ObjectType)
        nrptf.ShowDialog()
        selectnode("Suggested")
        SuggestedSearchReportControl.PerformSearch()
    End Sub

    ''' <summary>
    ''' A drill-down is cancelled as a navigation and treated as choosing the row instead, so OK
    ''' validation runs through btnOK_Click.
    ''' </summary>
    Private Sub ReportDrillDown(ByVal sender As Object, ByVal e As DrillDownEventArgs)
        ' PB13502
        e.Cancel = True
        Dim ldv_drilldown As DrillDownValue = e.Value
        If Not ldv_drilldown Is Nothing Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            btnOK_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Enter acts as OK only when focus is outside the active search control, so that control keeps
    ''' its own Enter handling.
    ''' </summary>
    Private Sub RecordSelect_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            ' PB15074, if control has focus then use default (do not override enter)
            ' call clicking ok button

            If Not IsControlSelected(getSelectedSearchControl()) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                btnOK_Click(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must run before the form is shown, since Load, Shown and the suggested search all read state
    ''' set here.
    ''' </summary>
    Public Sub initialise(ByRef item As MailItem)
        mo_currentitem = item

        ' Only an upper-case "RE:" or "FW:" prefix is stripped. For example, "RE: Invoice 12"
        ' becomes "Invoice 12" after the cut and Trim.
        txtDescription.Text = item.subject
        ' remove RE: and FW: from start of subject line
        If Microsoft.VisualBasic.Left(txtDescription.Text, 3) = "RE:" Or Microsoft.VisualBasic.Left(txtDescription.Text, 3) = "FW:" Then
            txtDescription.Text = Trim(Microsoft.VisualBasic.Right(txtDescription.Text, txtDescription.Text.Length - 3))
        End If

        ' PB14803 - set default description
        is_defaultDescription = txtDescription.Text

        ' set email preview
        lblBodyPreview.Text = "Body: " & Microsoft.VisualBasic.Left(Replace(item.bodyText, vbCrLf, " "), 100) _
                              & If(item.bodyText.Length > 100, "... (click for full)", "")
        ' set attachment description
        generateAttachDesc()

        ' set correct reference
        cboDirection.SelectedIndex = item.getDirection()
        ' PB14436
        generateSuggestedArray()

        ' Selecting the Suggested node also switches to its tab through showSearchTab.
        selectnode("Suggested")
        ' get duplicate
        is_dupedocument = getDuplicateDocumentId(item.getPreviewHash())
        ' The label is shown only when a document with the same preview hash exists.
        If is_dupedocument = "" Then
            Me.lblDupelicateDoc.Visible = False
        Else
            Me.lblDupelicateDoc.Visible = True
        End If

        ' PB14190 - fix label issues
        lblDupelicateDoc.UseCompatibleTextRendering = False
        lblAttachDesc.UseCompatibleTextRendering = False
        lblBodyPreview.UseCompatibleTextRendering = False

        ' hide the form while its initialised (shown later at load)
        Me.Opacity = 0

    End Sub

    ''' <summary>
    ''' Get the correct selected object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getSelectedObject() As DrillDownValue
        ' get based on active tab
        Dim ActiveTab As String = TabControl.SelectedTab.Name
        ' Matches the selected tab by name to pick the search control. If no tab name matches, the
        ' function ends without a Return and yields Nothing.
        If ActiveTab = tabSuggested.Name Then
            ' Suggested
            Return SuggestedSearchReportControl.GetSelectedValue()
        ElseIf ActiveTab = tabContact.Name Then
            ' Contact
            Return ContactSearchReportControl.GetSelectedValue()
        ElseIf ActiveTab = tabLead.Name Then
            ' Lead
            Return LeadSearchReportControl.GetSelectedValue()
        ElseIf ActiveTab = tabProblem.Name Then
            ' Problem
            Return ProblemSearchReportControl.GetSelectedValue()
        ElseIf ActiveTab = tabQuote.Name Then
            ' Quote
            Return QuoteSearchReportControl.GetSelectedValue()
        End If
    End Function

    ''' <summary>
    ''' Check is control or child control is selected
    ''' </summary>
    ''' <param name="control"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsControlSelected(ByVal control As Control) As Boolean
        ' Check if control has focused
        If control.Focused Then
            ' Depth-first search: true if the control itself or any descendant, at any depth,
            ' currently has focus.
            Return True
        End If

        ' Check if any children are focused
        For Each childControl As Object In control.Controls
            ' Children are typed as Object and passed to a Control parameter, so each one is
            ' converted when the call is made.
            If IsControlSelected(childControl) Then
                Return True
            End If
        Next

        ' No focused controls found
        Return False
    End Function

    ''' <summary>
    ''' Removes the tree nodes of unlicensed modules so their tabs cannot be chosen. Contact and
    ''' Suggested always stay.
    ''' </summary>
    Private Sub configureScreenForValidModules()

        ' PB13695

        ' PB13108, PB13219, PB13512
        If Not HelperFunctions.CRMApp.GetPsSystem.IsModuleLicensed(WeldaVan.PscrmModules.Problem) Then
            removenode("Problem")
        End If

        If Not HelperFunctions.CRMApp.GetPsSystem.IsModuleLicensed(WeldaVan.PscrmModules.Lead) Then
            removenode("Lead")
        End If

        If Not HelperFunctions.CRMApp.GetPsSystem.IsModuleLicensed(WeldaVan.PscrmModules.Quote) Then
            removenode("Quote")
        End If
    End Sub

    ''' <summary>
    ''' Maps the node text to its tab. Suggested gets focus, since its rows were retrieved at load,
    ''' while the other controls get TriggerShown. Any other text changes nothing.
    ''' </summary>
    Private Sub showSearchTab()
        Select Case tvType.SelectedNode.Text
            Case "Suggested"
                TabControl.SelectedTab = tabSuggested
                SuggestedSearchReportControl.Focus()
            Case "Contact"
                ' get first record
                TabControl.SelectedTab = tabContact
                ContactSearchReportControl.TriggerShown()

            Case "Problem"
                'get first record
                TabControl.SelectedTab = tabProblem
                ProblemSearchReportControl.TriggerShown()

            Case "Lead"
                ' get first record
                TabControl.SelectedTab = tabLead
                LeadSearchReportControl.TriggerShown()

            Case "Quote"
                'get first record
                TabControl.SelectedTab = tabQuote
                QuoteSearchReportControl.TriggerShown()

        End Select

    End Sub

    ''' <summary>
    ''' The dialog works on mo_currentitem directly, and generateAttachDesc then reads the
    ''' attachment flags it may have changed.
    ''' </summary>
    Private Sub showManageAttachments()
        ' PB13259 - show attachments pop up for page
        Dim af As New Attachments
        af.initialise(mo_currentitem)
        If af.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' regenerate attach desc
            generateAttachDesc()

        End If
    End Sub

    ''' <summary>
    ''' Looks up an existing document by preview hash and returns the document number of the first
    ''' result row, or "" when none exist.
    ''' </summary>
    Private Function getDuplicateDocumentId(ByVal hash As String) As String
        ' PB12999
        Dim documentList As New WeldaVan.XmlApi.DocumentList(HelperFunctions.CRMApp)

        ' Single quotes in the hash are doubled so the value stays inside the SQL string literal.
        documentList.AddSelectCriteriaSql("document.previewhash = '" & Replace(hash, "'", "''") & "'")
        Dim result As Integer = documentList.Retrieve
        Dim documentid As String

        If result > 0 Then
            documentid = (documentList.GetItem(1, "document_documentno"))
        Else
            documentid = ""
        End If

        Return documentid

    End Function

    ''' <summary>
    ''' Populate suggested array
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub generateSuggestedArray()
        ' Suggested, PB13080
        is_suggestedarray(0) = mo_currentitem.PSCRMObjectType02
        ' Order matters for the report's arguments: object type and id, then the three prefixed
        ' codes, then the primary e-mail address.
        is_suggestedarray(1) = mo_currentitem.PSCRMObjectID02
        is_suggestedarray(2) = mo_currentitem.getPrefixedCode(HelperFunctions.pidPrefix)
        is_suggestedarray(3) = mo_currentitem.getPrefixedCode(HelperFunctions.lidPrefix)
        is_suggestedarray(4) = mo_currentitem.getPrefixedCode(HelperFunctions.qidPrefix)
        is_suggestedarray(5) = mo_currentitem.getPrimaryEmail()
        
    End Sub


    Private Sub selectnode(ByVal nodetext As String)
        ' Only top-level nodes are compared; the first match is selected and its tab shown.
        For Each NodeItem As Object In tvType.Nodes
            If NodeItem.text = nodetext Then
                tvType.SelectedNode = NodeItem
                showSearchTab()
                Exit For
            End If
        Next NodeItem
    End Sub

    Private Sub removenode(ByVal nodetext As String)
        For Each NodeItem As TreeNode In tvType.Nodes
            If NodeItem.Text = nodetext Then
                ' Leaving the loop right after Remove avoids going on with an enumerator whose
                ' collection has just changed.
                NodeItem.Remove()
                Exit For
            End If
        Next NodeItem

    End Sub

    Private Sub generateAttachDesc()

        ' Starts from the enabled, blue state each time, since earlier calls may have set red or
        ' disabled it.
        btnManageAttachments.Enabled = True
        lblAttachDesc.ForeColor = System.Drawing.Color.RoyalBlue

        Dim ls_attachdesc As String
        Dim il_removecount As Long = 0
        Dim il_removesize As Long = 0
        Dim il_attachcount As Long = 0
        Dim il_attachsize As Long = 0

        ' The loop starts at index 1, so element 0 of attachments is never counted. When UBound is
        ' 0 the loop does not run and the "no attachments" text is used.
        For i As Integer = 1 To UBound(mo_currentitem.attachments)
            il_attachsize = il_attachsize + mo_currentitem.attachments(i).filesize
            il_attachcount = il_attachcount + 1
            If mo_currentitem.attachments(i).remove Then
                il_removecount = il_removecount + 1
                il_removesize = il_removesize + mo_currentitem.attachments(i).filesize
            End If
        Next

        If il_attachcount > 0 Then
            If il_attachcount = 1 Then
                ls_attachdesc = "There is 1 attachment "
            Else
                ls_attachdesc = "There are " & il_attachcount & " attachments "
            End If
            ls_attachdesc = ls_attachdesc + "(total size: " + HelperFunctions.formatBytes(il_attachsize) + "). "

            If il_removecount > 0 Then
                ls_attachdesc = ls_attachdesc & il_removecount & " will be "
                ' "Automatically" and red text mark removals the user has not reviewed. For
                ' example, with 3 attachments, one flagged for removal and attachmentsModified
                ' False, the text reads "There are 3 attachments (...). 1 will be automatically
                ' removed (...)."
                If Not mo_currentitem.attachmentsModified Then
                    ls_attachdesc = ls_attachdesc + "automatically "
                    lblAttachDesc.ForeColor = System.Drawing.Color.Red
                End If
                ls_attachdesc = ls_attachdesc + "removed (size: " + HelperFunctions.formatBytes(il_removesize) + "). "
                ' Any discard action other than DISCARD or SAVE_INDIVIDUALLY is described as
                ' saving to a folder.
                If mo_currentitem.discardAction = MailItem.DISCARD_ACTIONS.DISCARD Then
                    ls_attachdesc = ls_attachdesc + "Removed attachments will be discarded. "
                ElseIf mo_currentitem.discardAction = MailItem.DISCARD_ACTIONS.SAVE_INDIVIDUALLY Then
                    ls_attachdesc = ls_attachdesc + "Removed attachments will be saved individually. "
                Else
                    ls_attachdesc = ls_attachdesc + "Removed attachments will be saved to a folder. "
                End If
            Else
                ls_attachdesc = ls_attachdesc + "No attachments will be removed. "
            End If

            ls_attachdesc = ls_attachdesc + "Click 'Manage Attachments' to change this. "

        Else

            ls_attachdesc = "There are no attachments."
            ' With nothing to manage, the Manage Attachments button is disabled.
            btnManageAttachments.Enabled = False

        End If
        lblAttachDesc.Text = ls_attachdesc
    End Sub

    ''' <summary>
    ''' Retrieve actively selected search control
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getSelectedSearchControl() As WeldaVan.UI.CRM.Search.Controls.SearchControl
        ' get correct search control
        Dim ActiveTab As String = TabControl.SelectedTab.Name
        ' Same tab-to-control mapping as getSelectedObject. It returns Nothing when no tab
        ' matches, and btnOK_Click and the Enter handling call members on the result.
        If ActiveTab = tabSuggested.Name Then
            ' Suggested
            Return SuggestedSearchReportControl
        ElseIf ActiveTab = tabContact.Name Then
            ' Contact
            Return ContactSearchReportControl
        ElseIf ActiveTab = tabLead.Name Then
            ' Lead
            Return LeadSearchReportControl
        ElseIf ActiveTab = tabProblem.Name Then
            ' Problem
            Return ProblemSearchReportControl
        ElseIf ActiveTab = tabQuote.Name Then
            ' Quote
            Return QuoteSearchReportControl
        End If

    End Function
    
End Class
