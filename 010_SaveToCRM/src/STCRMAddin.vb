' Saves Outlook mail messages into the CRM as document records, with the message itself attached
' as a .msg blob. Three entry points, HandleItem for the active message, HandleMultipleItems for a
' selection and handleSendMailItem at send time, all funnel into HandleSingleMailItem.
' HandleSingleMailItem connects to the CRM, loads the item's data and calls createDocumentFor to
' create or update the document row. It then writes the message to a temp file and imports it into
' that row. Module-level fields carry the chosen parent record and the open/show preferences from
' record creation to the after-import actions. The XML API connection is disconnected in a Finally
' after every attempt.
Imports Microsoft.Office.Interop
Imports WeldaVan

Module STCRMAddin

    Public ib_FrameworkLoaded As Boolean = False
    ''' <summary>
    ''' Cleared at the start of every createDocumentFor call and read after a successful import to
    ''' decide whether a parent record is opened.
    ''' </summary>
    Public io_parentObject As UI.DataWindow.DrillDownService.DrillDownValue
    ''' <summary>
    ''' These three flags are overwritten from registry settings after each successful import of a
    ''' new document; ib_openInPS is also reset to False by createDocumentFor.
    ''' </summary>
    Public ib_openInPS As Boolean = False
    Public ib_openParentInPS As Boolean = False
    Public ib_showCRM As Boolean = False


    ''' <summary>
    ''' Only mail items are accepted; every other OutlookItemType gives False.
    ''' </summary>
    Public Function canHandle(ByVal type As OutlookItemType) As Boolean
        Select Case type
            Case OutlookItemType.MailItem
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Works on ThisAddIn.io_ActiveMailItem rather than a passed item, with fromSend False so all
    ''' prompts are shown; non-mail types do nothing.
    ''' </summary>
    Public Sub HandleItem(ByVal itemType As OutlookItemType)
        Select Case itemType
            Case OutlookItemType.MailItem
                HandleSingleMailItem(ThisAddIn.io_ActiveMailItem, False)
        End Select
    End Sub

    Public Sub HandleMultipleItems(ByVal folder As Outlook.Folder, ByVal Selection As Outlook.Selection)
        ' The whole selection is classified by its first item only (Outlook collections are
        ' 1-based), so a selection that starts with a mail item sends every selected item down the
        ' mail path.
        Dim itemType As OutlookItemType = HelperFunctions.GetItemType(Selection.Item(1))
        Select Case itemType
            Case OutlookItemType.MailItem
                HandleMultipleMailItems(folder, Selection)
                Exit Sub
        End Select

    End Sub

    Private Sub HandleMultipleMailItems(ByVal folder As Microsoft.Office.Interop.Outlook.Folder, ByVal Selection As Outlook.Selection)
        ' One wrapper is reused for the whole selection: each pass rebinds it with initialise,
        ' saves it, then releases it before the next item is bound.
        Dim newEmail As MailItem = New MailItem


        For i As Integer = 1 To Selection.Count

            newEmail.initialise(Selection(i)) 'save as mailitem rather than telling us its selection.item(i)
            HandleSingleMailItem(newEmail, False)
            newEmail.releaseEmail()

        Next i
    End Sub

    ''' <summary>
    ''' Returns the saved document number. It returns 0 when no document type is chosen or the saved
    ''' number comes back blank, and -1 when loXmlDoc holds no row after the branches below;
    ''' HandleSingleMailItem imports the blob only for results above 0.
    ''' </summary>
    Private Function createDocumentFor(ByRef item As MailItem, ByVal fromSend As Boolean) As Long

        Dim lint_result As Long
        ' Default direction; the update path replaces it with "2" and the new-record path with the
        ' direction combo's index plus one.
        Dim lstr_direction As String = "4"
        Dim loXmlDoc As XmlApi.Document = New XmlApi.Document(HelperFunctions.CRMApp)
        ' Reset so values left from a previous item cannot trigger opening a parent or document
        ' after this save.
        ib_openInPS = False
        io_parentObject = Nothing

        ' A link counts as existing only when the type is "document" and the ID is neither blank
        ' nor "0"; anything else goes to the new-record path.
        If item.PSCRMObjectType01 = "document" And item.PSCRMObjectID01 <> "" And item.PSCRMObjectID01 <> "0" Then
            Dim lmsgResult As MsgBoxResult
            ' When called at send time the update is confirmed without asking.
            If Not fromSend Then
                lmsgResult = MsgBox("This email is already associated with a CRM document (id " & item.PSCRMObjectID01 & ").  This will update that record.  Continue?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Save To Prospect 365 CRM")
            Else
                lmsgResult = MsgBoxResult.Yes
            End If
            If lmsgResult = MsgBoxResult.Yes Then
                lstr_direction = "2"
                ' The Attachments dialog is shown before the record is reloaded, and only when
                ' attachments were auto-removed and at least one exists.
                If item.attachmentsAutoRemoved = True And item.attachmentCount > 0 Then
                    Dim loAttachments As New Attachments
                    loAttachments.initialise(item)
                    loAttachments.ShowDialog()
                End If
                ' A non-numeric ID makes CType throw; the exception reaches HandleSingleMailItem's
                ' Catch.
                loXmlDoc.Load(CType(item.PSCRMObjectID01, Integer))
            End If
        Else
            Dim loSelect As New WeldaVan.UI.CRM.General.DocumentTypeSelection(HelperFunctions.CRMApp)
            ' The system option is split on commas exactly as stored, so "EM,LT" filters the
            ' dialog to {"EM","LT"}; a blank option leaves the dialog unfiltered.
            Dim docTypes As String = HelperFunctions.CRMApp.GetPsSystem.GetSystemOption("filter stcrm std docs")
            ' The document type is chosen once and kept in the registry; while defaultDocType is
            ' non-empty the dialog is skipped.
            If HelperFunctions.defaultDocType = "" Then
                If Trim(docTypes) <> "" Then
                    loSelect.DocTypeFilter = docTypes.Split(","c)
                End If
                If loSelect.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    HelperFunctions.defaultDocType = loSelect.TypeCode
                    SaveSetting("PSCRMSaveToCRM", "Settings", "DefaultDocType", HelperFunctions.defaultDocType)
                End If
                ' Cancelling with no stored default returns 0, so nothing is saved or imported.
                If HelperFunctions.defaultDocType = "" Then
                    Return 0
                End If
            End If

            Dim loForm As New RecordSelect

            loForm.initialise(item)

            ' Resets the cursor so the modal record picker is not shown under any busy cursor
            ' currently set.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            If loForm.ShowDialog() = DialogResult.OK Then

                Dim lstr_description As String = loForm.txtDescription.Text
                Dim l_ob As UI.DataWindow.DrillDownService.DrillDownValue = loForm.SelectedObject
                ' This is kept at module level so the parent can be opened after the upload. It is
                ' only set on the new-record path, so an update leaves it empty.
                io_parentObject = l_ob
                Dim lint_divno As Long = 0
                Dim lstr_contact As String = Nothing
                Dim lstr_lead As String = Nothing
                Dim lstr_problem As String = Nothing
                Dim lstr_quote As String = Nothing

                ' Each parent type fills its own ID plus the ancestor IDs stored on it: a quote
                ' yields contact, lead and problem, a problem yields contact and lead, a lead
                ' yields contact. Any other ObjectType leaves the division at 0 and every link
                ' Nothing.
                Select Case l_ob.ObjectType
                    Case "contact"
                        Dim loXmlContact As XmlApi.Contact = New XmlApi.Contact(HelperFunctions.CRMApp)
                        loXmlContact.Load(CInt(l_ob.ObjectId))
                        lint_divno = CLng(loXmlContact.GetItem(1, "contact_divno"))
                        lstr_contact = l_ob.ObjectId
                    Case "lead"
                        Dim loXmlLead As XmlApi.Lead = New XmlApi.Lead(HelperFunctions.CRMApp)
                        loXmlLead.Load(CInt(l_ob.ObjectId))
                        lint_divno = CLng(loXmlLead.GetItem(1, "lead_divno"))
                        lstr_contact = loXmlLead.GetItem(1, "lead_contno")
                        lstr_lead = l_ob.ObjectId
                    Case "problem"
                        Dim loXmlProblem As XmlApi.Problem = New XmlApi.Problem(HelperFunctions.CRMApp)
                        loXmlProblem.Load(CInt(l_ob.ObjectId))
                        lint_divno = CLng(loXmlProblem.GetItem(1, "problem_divno"))
                        lstr_contact = loXmlProblem.GetItem(1, "problem_contno")
                        lstr_lead = loXmlProblem.GetItem(1, "problem_leadno")
                        lstr_problem = l_ob.ObjectId
                    Case "quote"
                        Dim loXmlQuote As XmlApi.Quote = New XmlApi.Quote(HelperFunctions.CRMApp)
                        loXmlQuote.Load(CInt(l_ob.ObjectId))
                        lint_divno = CLng(loXmlQuote.GetItem(1, "quotehdr_divno"))
                        lstr_contact = loXmlQuote.GetItem(1, "quotehdr_contno")
                        lstr_lead = loXmlQuote.GetItem(1, "quotehdr_leadno")
                        lstr_problem = loXmlQuote.GetItem(1, "quotehdr_probno")
                        lstr_quote = l_ob.ObjectId

                End Select

                ' Offers to copy the email address onto a contact that has none, unless the
                ' PromptForBlankEmail setting (default "True") is changed.
                If Not String.IsNullOrWhiteSpace(lstr_contact) Then
                    If GetSetting("PSCRMSaveToCRM", "Settings", "PromptForBlankEmail", "True") = "True" Then
                        Dim loContact As XmlApi.Contact = New XmlApi.Contact(HelperFunctions.CRMApp)
                        loContact.Load(CInt(lstr_contact))
                        Dim lstr_address As String
                        ' The address used is the counterpart: the recipient for outgoing mail,
                        ' the sender otherwise.
                        If item.getDirection = EmailDirection.Outgoing Then
                            lstr_address = item.toAddress
                        Else
                            lstr_address = item.fromAddress
                        End If
                        lstr_address = lstr_address.Trim(CType(";", Char))
                        ' An address that ends in the configured excluded domain, or that contains
                        ' a space, semicolon or slash, is blanked; the two-recipient example above
                        ' is therefore dropped and no prompt appears.
                        If (lstr_address.EndsWith(HelperFunctions.getExcludedDomain) And HelperFunctions.getExcludedDomain <> "") Or lstr_address.Contains(" ") Or lstr_address.Contains(";") Or lstr_address.Contains("/") Then
                            lstr_address = ""
                        End If
                        If loContact.GetItem(1, "contact_email") = "" And lstr_address <> "" Then
                            Dim lstr_name As String = loContact.GetItem(1, "contact_forename") & " " & loContact.GetItem(1, "contact_surname")
                            Dim updateprompt As New UpdateAddress
                            updateprompt.setaddress(lstr_address, lstr_name)
                            ' The contact is written back only when the user answers Yes.
                            If updateprompt.ShowDialog() = DialogResult.Yes Then
                                loContact.SetItem(1, "contact_email", lstr_address)
                                loContact.Save(True)
                            End If
                        End If
                    End If
                End If

                ' Only non-blank links are set, so a contact-only parent leaves the lead, problem
                ' and quote fields untouched.
                loXmlDoc.NewRecord()
                loXmlDoc.SetItem(1, "document_divno", CStr(lint_divno))
                If Not String.IsNullOrWhiteSpace(lstr_contact) Then loXmlDoc.SetItem(1, "document_contno", lstr_contact)
                If Not String.IsNullOrWhiteSpace(lstr_lead) Then loXmlDoc.SetItem(1, "document_leadno", lstr_lead)
                If Not String.IsNullOrWhiteSpace(lstr_problem) Then loXmlDoc.SetItem(1, "document_probno", lstr_problem)
                If Not String.IsNullOrWhiteSpace(lstr_quote) Then loXmlDoc.SetItem(1, "document_quoteno", lstr_quote)
                ' Combo index 0 gives direction "1", index 1 gives "2", and so on.
                lstr_direction = CStr(loForm.cboDirection.SelectedIndex + 1)
                loXmlDoc.SetItem(1, "document_description", lstr_description)
                loXmlDoc.SetItem(1, "document_doctypecd", HelperFunctions.defaultDocType)
                loXmlDoc.SetItem(1, "document_storagetype", "4")

            End If
            loForm = Nothing
        End If

        lint_result = -1

        ' These fields are written on both the update and the new-record path, so an updated
        ' document takes the message's current subject, addresses, attachment names and timestamp.
        If loXmlDoc.RowCount > 0 Then

            loXmlDoc.SetItem(1, "document_searchtext", item.getPreviewText)
            loXmlDoc.SetItem(1, "document_emailsubject", item.subject)
            loXmlDoc.SetItem(1, "document_toaddress", item.toAddress)
            loXmlDoc.SetItem(1, "document_fromaddress", item.fromAddress)
            loXmlDoc.SetItem(1, "document_ccaddress", item.ccAddress)
            loXmlDoc.SetItem(1, "document_bccaddress", item.bccAddress)
            loXmlDoc.SetItem(1, "document_attachments", item.getAttachmentNames)
            loXmlDoc.SetItem(1, "document_direction", lstr_direction)
            loXmlDoc.SetItem(1, "document_bodylength", CStr(item.bodyText.Length))
            loXmlDoc.SetItem(1, "document_previewhash", item.getPreviewHash())
            loXmlDoc.SetItemDateTime(1, "document_documentdate", item.emailTimeStamp)
            loXmlDoc.Save(True)
            ' The number is read back after Save; a blank value gives 0, which stops the blob
            ' import.
            Dim lstr_result As String = loXmlDoc.GetItem(1, "document_documentno")
            If String.IsNullOrWhiteSpace(lstr_result) Then
                lint_result = 0
            Else
                lint_result = CLng(lstr_result)
            End If
        End If

        Return lint_result

    End Function


    ''' <summary>
    ''' Order matters: connect, load the item's data, create or update the record, and import the
    ''' .msg only for a positive document number. fromSend suppresses the update prompt and the
    ''' final send attempt.
    ''' </summary>
    Private Sub HandleSingleMailItem(ByRef item As MailItem, ByVal fromSend As Boolean)

        Try
            'initialise CRM
            If Not HelperFunctions.InitAppObject() Then
                Exit Sub
            End If

            ' Must run before createDocumentFor, which reads the PSCRM properties, addresses and
            ' body from the loaded data.
            item.loadData()

            Dim lint_result As Long

            lint_result = createDocumentFor(item, fromSend)

            Dim lint_retVal As Long
            If lint_result > 0 Then

                ' SAVE .MSG file to disk
                Dim lstr_fileToImport As String
                lstr_fileToImport = HelperFunctions.getTempFilename
                item.saveToDisk(lstr_fileToImport)

                'import .msg file into CRM attachment
                Dim lXmlDocBlob As XmlApi.DocumentBlob = New XmlApi.DocumentBlob(HelperFunctions.CRMApp)
                ' A negative Load result shows an error box and skips the import.
                lint_retVal = lXmlDocBlob.Load(CInt(lint_result))  'load new document
                If lint_retVal < 0 Then
                    MsgBox("Unable to load document " & lint_result & " to save data into.  Load returned " & lint_retVal & vbCrLf & "Please contact your support provider.", MsgBoxStyle.Critical, "Save To Prospect 365 CRM")
                Else
                    lint_retVal = lXmlDocBlob.ImportFromFile(item.savedName, False, False, True)

                    ' The import result -3 means the message is over the size limit, 1 means
                    ' success, and any other value is reported with its code.
                    Select Case lint_retVal
                        Case -3 'document(s) too large to be improted into CRM
                            MsgBox("This email cannot be saved as it is larger than the maximum document size allowed by the system setings.", MsgBoxStyle.Critical, "Save To Prospect 365 CRM")
                        Case 1
                            ' Flagging happens only when MarkSavedMessages is exactly "1"; its
                            ' default is "0".
                            If GetSetting("PSCRMSaveToCRM", "Settings", "MarkSavedMessages", "0") = "1" Then item.flagMessage()   'mark saved messages with a flag
                            ' A non-empty handle takes the refresh branch and skips the
                            ' confirmation and the open/show actions.
                            If item.PSCRMObjectHandle01 <> "" Then
                                HelperFunctions.refreshDocumentFromDB(item.PSCRMObjectHandle01)
                            Else
                                If GetSetting("PSCRMSaveToCRM", "Settings", "ShowSaveConfirm", "True") = "True" Then
                                    Dim confirmation As New SaveConfirm
                                    confirmation.ShowDialog()

                                End If
                                ' Settings are re-read on every save; CStr(False) is "False", so
                                ' by default the document is not opened while the parent is opened
                                ' and the CRM is shown.
                                ib_openInPS = GetSetting("PSCRMSaveToCRM", "Settings", "OpenInPSDefault", CStr(False)) = "True"
                                ib_openParentInPS = GetSetting("PSCRMSaveToCRM", "Settings", "OpenParentDefault", CStr(True)) = "True"
                                ib_showCRM = GetSetting("PSCRMSaveToCRM", "Settings", "ShowCRM", CStr(True)) = "True"

                                ' Only a new-record save can reach here with a parent; AndAlso
                                ' keeps Nothing from being passed.
                                If ib_openParentInPS AndAlso io_parentObject IsNot Nothing Then
                                    HelperFunctions.openParentInPS(io_parentObject)
                                End If
                                If ib_openInPS Then
                                    HelperFunctions.openDocInPS(CStr(lint_result))
                                End If
                                If ib_showCRM Then
                                    HelperFunctions.showPSCRM()
                                End If
                            End If
                        Case Else
                            MsgBox("Unable to read the file " & item.savedName & " into the database (error code " & lint_retVal & ").  Ensure that this file is accessible and not currently in use. " & vbCrLf & vbCrLf & "If the problem persists, please contact your support provider.", MsgBoxStyle.Critical, "Save To Prospect 365 CRM")
                    End Select
                End If

                ' This runs whatever the import outcome, as long as a positive document number was
                ' returned; it is skipped at send time and when TryToSend is set to anything but
                ' "True".
                If GetSetting("PSCRMSaveToCRM", "Settings", "TryToSend", CStr(True)) = "True" And Not fromSend Then
                    item.tryToSend()
                End If

            End If

        Catch lexception As Exception
            ' Any exception from loading, record creation or import is passed to HandleError and
            ' not rethrown.
            HelperFunctions.HandleError(lexception)

        Finally
            'ensure xmlapi connection is disconnected to prevent connection timing out
            HelperFunctions.CRMApp.DisconnectXMLAPI()

        End Try

    End Sub

    ''' <summary>
    ''' Always returns False. The message is saved without a prompt when it carries a CRM handle;
    ''' when it only carries an ID or address lookup data, the user is asked first, and otherwise
    ''' nothing is saved.
    ''' </summary>
    Public Function handleSendMailItem() As Boolean

        ThisAddIn.io_ActiveMailItem.loadData()

        ' Checks run in priority order: handle first, then object ID, then recipient lookup.
        If ThisAddIn.io_ActiveMailItem.PSCRMObjectHandle01 <> "" Then
            HandleSingleMailItem(ThisAddIn.io_ActiveMailItem, True)
        Else
            If ThisAddIn.io_ActiveMailItem.PSCRMObjectID01 <> "" Then
                Dim lmsg_result As MsgBoxResult
                lmsg_result = MsgBox("This message was created from Prospect 365 CRM. Would you like to save it to the Prospect 365 CRM database?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Save To Prospect 365 CRM")
                If lmsg_result = MsgBoxResult.Yes Then
                    HandleSingleMailItem(ThisAddIn.io_ActiveMailItem, True)
                End If
            ElseIf ThisAddIn.io_ActiveMailItem.PSCRMEmailAddressLookup <> "" Then
                Dim lmsg_result As MsgBoxResult
                lmsg_result = MsgBox("One or more of this message's recipients were selected from Prospect 365 CRM. Would you like to save the message to Prospect 365 CRM?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Save To Prospect 365 CRM")
                If lmsg_result = MsgBoxResult.Yes Then HandleSingleMailItem(ThisAddIn.io_ActiveMailItem, True)
            End If

        End If

        Return False

    End Function

End Module
