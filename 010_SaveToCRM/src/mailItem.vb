' Wraps one Outlook mail item so its subject, addresses, body and attachments can be read into
' plain fields, matched against the CRM and written to disk. Callers first call initialise with an
' item, then loadData, which saves the item, copies its properties, builds the address slots,
' reads CRM values stored under the item's MessageID in the settings store and marks oversized
' attachments for removal. The lookup helpers work on those loaded fields, while saveToDisk,
' flagMessage, tryToSend and the recipient setters act on the wrapped item itself. The item is
' held WithEvents so a user's send is routed to the CRM handler unless tryToSend started it.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.Office
Imports psCRMCli
Imports Microsoft.Office.Interop
Imports Tools = Microsoft.Office.Tools.Outlook
Imports System.Text

''' <summary>
''' Wraps an Outlook mail item for saving into the CRM.
''' </summary>
''' <remarks></remarks>
Public Class MailItem

    Private Const EX_NOT_INITIALISED As String = "MailItem is not initialised.  Call Initialise() with a mail item."
    ''' <summary>
    ''' Held WithEvents so its Send event reaches mo_internalItem_Send; cleardata sets it to
    ''' Nothing, which also stops those events.
    ''' </summary>
    Private WithEvents mo_internalItem As Outlook.MailItem
    ''' <summary>
    ''' Holds the stripped copy only while saveToDisk runs, and is reset to Nothing afterwards.
    ''' </summary>
    Private mo_internalCopy As Outlook.MailItem
    Public subject As String
    Public toName As String
    Public toAddress As String
    Public ccName As String
    Public ccAddress As String
    Public bccName As String
    Public bccAddress As String
    Public fromAddress As String
    Public fromName As String
    Public bodyText As String
    Public attachmentCount As Long
    Public size As Long
    Public MessageID As String
    ''' <summary>
    ''' Slot 0 holds the counterpart: the sender for incoming mail, otherwise empty, as the
    ''' recipients are the counterparts. Slots 1..n hold the recipients in Outlook's order.
    ''' </summary>
    Public emailAddresses(0) As String
    ''' <summary>
    ''' Sized to the attachment count plus one by loadAttachments; slot 0 stays unused so indices
    ''' match Outlook's 1-based Attachments collection.
    ''' </summary>
    Public attachments(0) As attachment
    Public emailTimeStamp As Date
    ''' <summary>
    ''' MD5 of the preview text, computed once by getPreviewHash and cleared by cleardata.
    ''' </summary>
    Private previewhash As String
    Public attachmentsModified As Boolean = False
    ''' <summary>
    ''' Set when loadAttachments marks any attachment for removal; only cleardata resets it.
    ''' </summary>
    Public attachmentsAutoRemoved As Boolean = False
    ''' <summary>
    ''' Decides what processAttachmentSaving does with marked attachments before they are stripped;
    ''' loadAttachments resets it to DISCARD.
    ''' </summary>
    Public discardAction As DISCARD_ACTIONS = DISCARD_ACTIONS.DISCARD
    Public savedName As String
    ''' <summary>
    ''' True once loadData's save succeeded; it limits that save to once per item and tells ToString
    ''' whether fields are loaded.
    ''' </summary>
    Private dataloaded As Boolean
    ''' <summary>
    ''' Raised by tryToSend around its own Send call so the Send handler skips CRM processing for
    ''' that send.
    ''' </summary>
    Private ignoresend As Boolean = False

    'custom properties
    Public PSCRMObjectID01 As String
    Public PSCRMObjectID02 As String
    Public PSCRMObjectType01 As String
    Public PSCRMObjectType02 As String
    Public PSCRMSaveToCRM As String
    Public PSCRMObjectHandle01 As String
    Public PSCRMEmailAddressLookup As String

    Public Enum DISCARD_ACTIONS
        DISCARD = 0
        SAVE_TO_FOLDER = 1
        SAVE_INDIVIDUALLY = 2
    End Enum

    ''' <summary>
    ''' Zero-based selector taken by setRecipient and getRecipient.
    ''' </summary>
    Public Enum RecipientType
        RcpTo = 0
        RcpCC = 1
        RcpBCC = 2
    End Enum

    Public Enum RECIPIENT_TYPE
        RECIPIENT_TO = 1
        RECIPIENT_CC = 2
        RECIPIENT_BCC = 3
    End Enum

    ''' <summary>
    ''' Per-attachment record filled by loadAttachments; remove marks it for stripping from the
    ''' saved copy, embedded means it carries a content-id header.
    ''' </summary>
    Public Structure attachment
        Dim filename As String
        Dim filesize As Long
        Dim remove As Boolean
        Dim embedded As Boolean
    End Structure

    ''' <summary>
    ''' Initialises a specified mail item.
    ''' </summary>
    ''' <param name="item">The outlook mail item to set as the current item.</param>
    ''' <remarks></remarks>
    Public Sub initialise(ByVal item As Outlook.MailItem)
        ' A different item resets all cached fields, while the same item keeps them. Unsaved items
        ' have an empty EntryID, so for them a changed subject is the only sign that a different
        ' item arrived.
        If (mo_internalItem Is Nothing OrElse (mo_internalItem.EntryID <> item.EntryID)) OrElse (item.EntryID = "" AndAlso mo_internalItem.Subject <> Me.subject) Then
            cleardata()
            mo_internalItem = item
        End If
    End Sub

    ''' <summary>
    ''' Loads the current mail item into memmory and populates the object's fields.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub loadData()
        If Not mo_internalItem Is Nothing Then

            'saving the mail item to ensure that the message id is correct.
            If dataloaded = False Then
                Try
                    mo_internalItem.Save()
                    dataloaded = True
                Catch ex As Exception
                End Try
            End If

            'loading data so we can work with the mail item
            subject = If(mo_internalItem.Subject = Nothing, "", mo_internalItem.Subject)
            toName = If(mo_internalItem.To = Nothing, "", mo_internalItem.To)
            ccName = If(mo_internalItem.CC = Nothing, "", mo_internalItem.CC)
            bccName = If(mo_internalItem.BCC = Nothing, "", mo_internalItem.BCC)
            fromAddress = getSenderAddress()
            fromName = If(mo_internalItem.SenderName = Nothing, "", mo_internalItem.SenderName)
            ' Reading Body can throw for some items; the fallback takes the HTML body and strips
            ' everything between angle brackets with a lazy match, e.g. "<p>Hi</p>" becomes "Hi".
            Try
                bodyText = If(mo_internalItem.Body = Nothing, "", mo_internalItem.Body)
            Catch ex As Exception
                bodyText = If(mo_internalItem.HTMLBody = Nothing, "", mo_internalItem.HTMLBody)
                bodyText = System.Text.RegularExpressions.Regex.Replace(bodyText, "<(.|\n)*?>", "")
            End Try
            attachmentCount = mo_internalItem.Attachments.Count
            size = mo_internalItem.Size
            ' Unsent items have no meaningful SentOn, so the current time is used instead.
            If mo_internalItem.Sent = True Then
                emailTimeStamp = mo_internalItem.SentOn
            Else
                emailTimeStamp = Now()
            End If

            ' Must run after fromAddress is set, because slot 0 of emailAddresses takes the sender
            ' for incoming mail.
            getRecipientAddresses()

            'load user properties/ handle data
            Dim objectProp As Outlook.UserProperty
            ' The MessageID user property names the settings section holding this item's CRM
            ' links; without it the PSCRM fields keep the values they already had.
            objectProp = mo_internalItem.UserProperties.Find("MessageID")
            If Not objectProp Is Nothing Then
                MessageID = objectProp.Value
                loadRegistryData(MessageID)
            End If

            ' Written by markContactLookupUsed; an absent property reads as an empty string.
            objectProp = mo_internalItem.UserProperties.Find("PSCRMEmailAddressLookup")
            If Not objectProp Is Nothing Then
                PSCRMEmailAddressLookup = objectProp.Value
            Else
                PSCRMEmailAddressLookup = ""
            End If


            loadAttachments(mo_internalItem)
        Else
            Throw New Exception(EX_NOT_INITIALISED)
        End If
    End Sub


    ''' <summary>
    ''' Reads CRM link values from the per-user settings store under a section named after the
    ''' MessageID; each key defaults to the field's current value, so a missing key leaves that
    ''' field unchanged.
    ''' </summary>
    Private Sub loadRegistryData(ByVal id As String)
        If id <> "" Then
            PSCRMObjectID01 = GetSetting(AppName:="PSCRMSaveToCRM", Section:=id, Key:="PSCRMObjectID01", Default:=PSCRMObjectID01)
            PSCRMObjectID02 = GetSetting(AppName:="PSCRMSaveToCRM", Section:=id, Key:="PSCRMObjectID02", Default:=PSCRMObjectID02)
            PSCRMObjectType01 = GetSetting(AppName:="PSCRMSaveToCRM", Section:=id, Key:="PSCRMObjectType01", Default:=PSCRMObjectType01)
            PSCRMObjectType02 = GetSetting(AppName:="PSCRMSaveToCRM", Section:=id, Key:="PSCRMObjectType02", Default:=PSCRMObjectType02)
            PSCRMSaveToCRM = GetSetting(AppName:="PSCRMSaveToCRM", Section:=id, Key:="PSCRMSaveToCRM", Default:=PSCRMSaveToCRM)
            PSCRMObjectHandle01 = GetSetting(AppName:="PSCRMSaveToCRM", Section:=id, Key:="PSCRMObjectHandle01", Default:=PSCRMObjectHandle01)
        End If
    End Sub

    Private Sub loadAttachments(ByVal item As Outlook.MailItem)
        Dim sourceAttachmentID As String = "urn:schemas:mailheader:content-id"
        ' Threshold in kilobytes, default 100; CLng throws if the stored setting is not numeric.
        Dim attachmentSizeKB As Long = CLng(GetSetting(AppName:="PSCRMSaveToCRM", _
                                                    Section:="Settings", _
                                                    Key:="LargeAttachmentSizeKB", _
                                                    Default:="100"))

        ' Auto-removal is on only when the stored setting is exactly "True"; any other text turns
        ' it off.
        Dim autoRemove As Boolean = (GetSetting(AppName:="PSCRMSaveToCRM", _
                                      Section:="Settings", _
                                      Key:="AutoRemoveAttachments", Default:="True") = "True")

        Dim sourceAttachmentValue As String = ""

        'run through attachments adding markers for removal if they are too big.
        ReDim attachments(item.Attachments.Count)
        ' Slot i mirrors Outlook attachment i, so later index-based removal lines up with this
        ' array.
        For i = 1 To item.Attachments.Count
            If item.Attachments.Item(i).Type = Outlook.OlAttachmentType.olOLE Then
                attachments(i).filename = "[OLE Attachment]"
            Else
                attachments(i).filename = item.Attachments.Item(i).FileName
            End If
            attachments(i).filesize = item.Attachments.Item(i).Size

            Try
                sourceAttachmentValue = CStr(item.Attachments.Item(i).PropertyAccessor.GetProperty(sourceAttachmentID))
            Catch
                sourceAttachmentValue = ""
            End Try
            ' An attachment counts as embedded when it has a content-id header; a failed property
            ' read counts as not embedded.
            attachments(i).embedded = (sourceAttachmentValue <> "")

            ' Size is compared in KB: a 150,000-byte file is about 146.5 KB, above the default
            ' 100, so it is marked when auto-removal is on.
            If (attachments(i).filesize / 1024 > attachmentSizeKB) And autoRemove Then
                attachments(i).remove = True
                attachmentsAutoRemoved = True
            Else
                attachments(i).remove = False
            End If
        Next
        ' Each load starts with the user's attachment edits and discard choice reset.
        attachmentsModified = False
        discardAction = DISCARD_ACTIONS.DISCARD
    End Sub

    ''' <summary>
    ''' Resets every loaded field and drops the wrapped item; attachmentsModified and discardAction
    ''' are left for loadAttachments to reset.
    ''' </summary>
    Private Sub cleardata()
        mo_internalItem = Nothing
        subject = ""
        toName = ""
        toAddress = ""
        ccName = ""
        ccAddress = ""
        bccName = ""
        bccAddress = ""
        fromAddress = ""
        fromName = ""
        bodyText = ""
        attachmentCount = 0
        size = 0
        MessageID = ""
        savedName = ""
        previewhash = ""
        attachmentsAutoRemoved = False
        PSCRMObjectID01 = ""
        PSCRMObjectID02 = ""
        PSCRMObjectType01 = ""
        PSCRMObjectType02 = ""
        PSCRMSaveToCRM = ""
        PSCRMObjectHandle01 = ""
        PSCRMEmailAddressLookup = ""

        ReDim emailAddresses(0)
        ReDim attachments(0)

        dataloaded = False
    End Sub

    ''' <summary>
    ''' Clears the wrapper, then runs two collections around a wait for finalisers so the runtime
    ''' callable wrappers of dropped Outlook objects are finalised and their COM references
    ''' released.
    ''' </summary>
    Public Sub releaseEmail()
        cleardata()
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()
    End Sub

    Public Function getSearchAddressList() As String
        Dim addresses As String = ""
        Dim excludedDomain As String = HelperFunctions.getExcludedDomain()

        For i = 0 To UBound(emailAddresses)
            If Not emailAddresses(i) Is Nothing AndAlso emailAddresses(i) <> "" And (Not emailAddresses(i).EndsWith(excludedDomain) Or excludedDomain = "") Then
                If addresses <> "" Then
                    addresses = addresses + " OR " + emailAddresses(i)
                Else
                    addresses = addresses + emailAddresses(i)
                End If
            End If
        Next

        Return addresses
    End Function

    Public Function getPreviewText() As String
        ' The preview is capped at the first 32,000 characters of the body.
        Return Left(bodyText, 32000)
    End Function

    Public Function getPreviewHash() As String
        ' Cached after the first call; only cleardata clears it, so a reload of the same item
        ' keeps the earlier hash.
        If previewhash = "" Then
            previewhash = HelperFunctions.GetMd5Hash(getPreviewText())
        End If
        Return previewhash
    End Function

    ''' <summary>
    ''' Slot 0 is checked first, so for incoming mail the sender wins; the same domain rule as
    ''' getSearchAddressList applies, and "__NOPRIMARYEMAIL__" marks that no address qualified.
    ''' </summary>
    Public Function getPrimaryEmail() As String
        'get the first address in the emailAddresses array
        Dim excludedDomain As String = HelperFunctions.getExcludedDomain()
        For i = 0 To UBound(emailAddresses)
            If emailAddresses(i) <> "" And (Not emailAddresses(i).EndsWith(excludedDomain) Or excludedDomain = "") Then
                Return emailAddresses(i)
            End If
        Next
        Return "__NOPRIMARYEMAIL__"
    End Function

    Public Function getPrefixedCode(ByVal prefix As String) As String
        Dim id As String
        Try
            id = ""
            ' The prefix goes into the pattern unescaped, so regex characters in it act as pattern
            ' syntax; with prefix "JOB" the subject "Re: JOB 1234" yields "1234". The subject is
            ' searched before the body, and any regex error returns an empty string.
            Dim pattern As String = prefix & "\s*([0-9]+)"
            If System.Text.RegularExpressions.Regex.Match(subject, pattern).Success Then
                id = System.Text.RegularExpressions.Regex.Match(subject, pattern).Groups(1).Captures(0).Value
            ElseIf System.Text.RegularExpressions.Regex.Match(bodyText, pattern).Success Then
                id = System.Text.RegularExpressions.Regex.Match(bodyText, pattern).Groups(1).Captures(0).Value
            Else
                id = ""
            End If
            getPrefixedCode = id
        Catch ex As Exception
            getPrefixedCode = ""
        End Try
    End Function

    Private Function getSenderAddress() As String
        Try
            Dim address As String = ""
            ' Exchange senders carry an internal address, so it is resolved to the user's primary
            ' SMTP address; if resolving fails or anything throws, the raw sender address is
            ' returned, and never Nothing.
            If mo_internalItem.SenderEmailType = "EX" Then
                Dim oRecip As Outlook.Recipient
                oRecip = ThisAddIn.outlookApp.Session.CreateRecipient(mo_internalItem.SenderEmailAddress)
                If oRecip.Resolve Then
                    address = oRecip.AddressEntry.GetExchangeUser().PrimarySmtpAddress
                Else
                    address = mo_internalItem.SenderEmailAddress
                End If
            Else
                address = mo_internalItem.SenderEmailAddress
            End If
            Return If(address = Nothing, "", address)
        Catch ex As Exception
            Return If(mo_internalItem.SenderEmailAddress = Nothing, "", mo_internalItem.SenderEmailAddress)
        End Try
    End Function

    Private Sub getRecipientAddresses()
        'initialise the address array to contain addresses.
        Dim PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"
        Dim recpt As Outlook.Recipient

        ' Resolving and saving first lets each recipient expose its SMTP address property.
        mo_internalItem.Recipients.ResolveAll()
        mo_internalItem.Save()

        ' One slot per recipient plus slot 0 for the counterpart.
        ReDim emailAddresses(mo_internalItem.Recipients.Count)

        'handles counting of addresses of each type (built afresh on each load). Reset before slot 0
        ' is set, so an outgoing item's slot 0 is empty on every load, not the list a reload built.
        toAddress = "" : ccAddress = "" : bccAddress = ""
        ' For outgoing mail toAddress was just emptied, so slot 0 is empty; for incoming mail it
        ' is the sender loaded by loadData.
        If getDirection() = EmailDirection.Outgoing Then
            emailAddresses(0) = toAddress
        Else
            emailAddresses(0) = fromAddress
        End If


        For countAddress = 1 To mo_internalItem.Recipients.Count
            Try
                ' Falls back to the recipient's Address when the SMTP property cannot be read.
                emailAddresses(countAddress) = mo_internalItem.Recipients(countAddress).PropertyAccessor.GetProperty(PR_SMTP_ADDRESS)
            Catch
                emailAddresses(countAddress) = mo_internalItem.Recipients(countAddress).Address
            End Try

            'Test for the recipient type.
            If emailAddresses(countAddress) IsNot Nothing And (emailAddresses(countAddress) <> "") Then
                Select Case mo_internalItem.Recipients(countAddress).Type
                    Case Outlook.OlMailRecipientType.olTo
                        toAddress += emailAddresses(countAddress) + ";"
                    Case Outlook.OlMailRecipientType.olCC
                        ccAddress += emailAddresses(countAddress) + ";"
                    Case Outlook.OlMailRecipientType.olBCC
                        bccAddress += emailAddresses(countAddress) + ";"
                End Select
            End If

            ' Nothing is stored as an empty string so later string tests on the slot see text.
            If emailAddresses(countAddress) Is Nothing Then
                emailAddresses(countAddress) = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' Names are taken from slot 1 up, one per line, in Outlook's order.
    ''' </summary>
    Public Function getAttachmentNames() As String
        Dim names As String = ""
        For i = 1 To UBound(attachments)
            If names <> "" Then
                names += vbCrLf
            End If
            names += attachments(i).filename
        Next
        Return names
    End Function


    ''' <summary>
    ''' Unsent items count as outgoing; sent items count as outgoing only when their parent folder
    ''' is named Drafts, Sent Mail, Outbox or Sent Items, compared case-sensitively. Any other
    ''' parent, or any error, gives Incoming.
    ''' </summary>
    Public Function getDirection() As EmailDirection
        Try
            If mo_internalItem.Sent = True Then
                If TypeOf (mo_internalItem.Parent) Is Outlook.Folder Then
                    Dim pText As String = CType(mo_internalItem.Parent, Outlook.Folder).Name
                    If pText = "Drafts" OrElse pText = "Sent Mail" OrElse pText = "Outbox" OrElse pText = "Sent Items" Then
                        Return EmailDirection.Outgoing
                    Else
                        Return EmailDirection.Incoming
                    End If
                Else
                    Return EmailDirection.Incoming
                End If
            Else
                Return EmailDirection.Outgoing
            End If
        Catch ex As Exception
            Return EmailDirection.Incoming
        End Try
    End Function

    ''' <summary>
    ''' Removes marked attachments from the given item, which must hold the same attachments in the
    ''' same order as the loaded item. With three attachments and 1 and 3 marked: index 1 is
    ''' removed, the old 2 shifts to 1 and is kept, then index 2 (the old 3) is removed.
    ''' </summary>
    Private Sub processAttachments(ByVal item As Outlook.MailItem)
        Dim currentAttachmentIndex As Long = 1
        For i = 1 To item.Attachments.Count
            If attachments(i).remove Then
                'delete attachment, keeping the current index because the
                'following attachments move down into its place.
                item.Attachments.Remove(currentAttachmentIndex)
            Else
                'increment the current attachment index because we have kept
                'this attachment in the email.
                currentAttachmentIndex += 1
            End If
        Next
    End Sub

    Private Function hasAttachmentsToRemove(ByVal item As Outlook.MailItem) As Boolean
        For i = 1 To item.Attachments.Count
            ' After loadAttachments the array holds Count+1 slots, so every Outlook index is
            ' covered; a cleared one-slot array matches nothing.
            If attachments.Count > i Then
                If attachments(i).remove Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs against the original item before the copy is stripped, saving marked attachments
    ''' according to discardAction; DISCARD saves nothing.
    ''' </summary>
    Private Sub processAttachmentSaving(ByVal item As Outlook.MailItem)
        Dim folderName As String = ""
        Dim folderDialog As New FolderBrowserDialog
        folderDialog.Description = "Please specify the location that the attachments should be saved to:"
        Dim fileDialog As New SaveFileDialog
        fileDialog.Filter = "All Files (*.*)|*.*"
        fileDialog.Title = "Save Attachment"
        Dim saveFile As String = ""
        For i = 1 To item.Attachments.Count
            If attachments(i).remove Then
                Select Case discardAction
                    Case Is = DISCARD_ACTIONS.SAVE_TO_FOLDER
                        ' The folder is asked for once and reused; if the user cancels, folderName
                        ' stays empty and the dialog appears again for the next marked attachment.
                        If folderName = "" Then
                            If folderDialog.ShowDialog = DialogResult.OK Then
                                folderName = folderDialog.SelectedPath
                            End If
                        End If

                        If folderName <> "" Then
                            item.Attachments.Item(i).SaveAsFile(folderName + "\" + item.Attachments.Item(i).FileName)
                        End If
                    Case Is = DISCARD_ACTIONS.SAVE_INDIVIDUALLY
                        ' Each attachment gets its own dialog prefilled with its file name;
                        ' cancelling skips only that attachment.
                        fileDialog.FileName = item.Attachments.Item(i).FileName
                        If fileDialog.ShowDialog() = DialogResult.OK Then
                            saveFile = fileDialog.FileName
                            If saveFile <> "" Then
                                item.Attachments.Item(i).SaveAsFile(saveFile)
                            End If
                        End If
                End Select
            End If
        Next
        folderDialog.Dispose()
        fileDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Reports one of three states: not initialised, initialised but not loaded, or the loaded
    ''' fields.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim out As String
        out = "[WeldaVan Outlook Mail Item]" + vbCrLf
        If mo_internalItem Is Nothing Then
            out += "OBJECT IS NOT INITIALISED" + vbCrLf
            out += "Call the initialise() function with a mail item"
        ElseIf dataloaded = False Then
            out += "OBJECT IS NOT LOADED" + vbCrLf
            out += "Call the loadData() function on this object"
        Else
            out += "Subject: " + subject + vbCrLf
            out += "Addresses (" + CStr(emailAddresses.Count) + "): " + getSearchAddressList() + vbCrLf
            out += "From: " + fromName + " [" + fromAddress + "]" + vbCrLf
            out += "Body Length: " + CStr(bodyText.Length) + vbCrLf
            out += "Attachments: " + CStr(attachmentCount) + vbCrLf
            out += "Total Size: " + CStr(size) + vbCrLf

            out += vbCrLf

            out += "MessageID: " + MessageID + vbCrLf
            out += "Object01: " + PSCRMObjectID01 + " " + PSCRMObjectType01 + vbCrLf
            out += "Object02: " + PSCRMObjectID02 + " " + PSCRMObjectType02 + vbCrLf
        End If
        Return out
    End Function

    ''' <summary>
    ''' With OverrideCategoryMark at its default "0" the item gets the Yellow Category appended; any
    ''' other value sets a yellow follow-up flag instead. A failed save only warns, since the CRM
    ''' save has already happened.
    ''' </summary>
    Public Sub flagMessage()

        If (GetSetting(AppName:="PSCRMSaveToCRM", _
                       Section:="Settings", _
                       Key:="OverrideCategoryMark", _
                       Default:="0") = "0") Then
            mo_internalItem.Categories = mo_internalItem.Categories + ",Yellow Category"
        Else
            mo_internalItem.FlagStatus = Outlook.OlFlagStatus.olFlagMarked
            mo_internalItem.FlagIcon = Outlook.OlFlagIcon.olYellowFlagIcon
        End If

        Try
            mo_internalItem.Save()

        Catch ex As Exception
            MsgBox("Although this message was saved into the CRM successfully, it could not be marked.  You may need to mark it manually." + vbCrLf + vbCrLf + "Details: " + ex.Message, MsgBoxStyle.OkOnly, "Unable to mark message")
        End Try


    End Sub

    ''' <summary>
    ''' Writes the item to path. When attachments are marked, it saves them per discardAction,
    ''' copies the item, moves the copy to Deleted Items, strips the marked attachments from it,
    ''' saves that copy to path and deletes it, so the original keeps all its attachments. savedName
    ''' is set only when no exception was raised.
    ''' </summary>
    Public Sub saveToDisk(ByVal path As String)
        Try
            If Not mo_internalItem Is Nothing Then


                If hasAttachmentsToRemove(mo_internalItem) Then
                    'save whatever we need to save
                    processAttachmentSaving(mo_internalItem)

                    'copy outlook object as we're going to strip out the attachments we no longer wish to keep.
                    mo_internalCopy = mo_internalItem.Copy

                    'get deleted items folder in outlook into .net object, so we can move the copy to it.
                    Dim oDeletedFolder As Outlook.Folder = ThisAddIn.outlookApp.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems)

                    'move the copy to the deleted items folder.
                    mo_internalCopy = mo_internalCopy.Move(oDeletedFolder)

                    'remove the attachments from this copy.
                    processAttachments(mo_internalCopy)

                    'save the copy as a new object.
                    mo_internalCopy.SaveAs(path)

                    'delete the copy from the deleted items folder.
                    Try
                        ' Deletes the copy by looking it up by EntryID; a failed delete leaves it
                        ' in Deleted Items without stopping the save.
                        CType(ThisAddIn.outlookApp.Session.GetItemFromID(mo_internalCopy.EntryID), Outlook.MailItem).Delete()
                    Catch
                    End Try

                    mo_internalCopy = Nothing

                Else
                    'no attachments to remove - just save the object.
                    mo_internalItem.SaveAs(path)
                End If

                savedName = path
            Else
                Throw New Exception(EX_NOT_INITIALISED)
            End If

        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 when it sent the item, 0 when the item was already sent, and -1 when sending
    ''' failed. Casting to _MailItem selects the Send method rather than the Send event of the same
    ''' name.
    ''' </summary>
    Public Function tryToSend() As Long
        Try
            If mo_internalItem.Sent = False Then
                ' Makes mo_internalItem_Send skip the CRM hook for this send; the flag is cleared
                ' on both success and failure.
                ignoresend = True
                CType(mo_internalItem, Outlook._MailItem).Send()
                ignoresend = False
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            ignoresend = False
            Return -1
        End Try
    End Function

    Public Sub setRecipient(ByVal address As String, ByVal field As RecipientType)
        Select Case field
            Case RecipientType.RcpTo
                mo_internalItem.To = address
            Case RecipientType.RcpCC
                mo_internalItem.CC = address
            Case RecipientType.RcpBCC
                mo_internalItem.BCC = address
        End Select
    End Sub

    Public Function getRecipient(ByVal field As RecipientType) As String
        Select Case field
            Case RecipientType.RcpTo
                Return mo_internalItem.To
            Case RecipientType.RcpCC
                Return mo_internalItem.CC
            Case RecipientType.RcpBCC
                Return mo_internalItem.BCC
            Case Else
                ' Values outside RecipientType get an empty string.
                Return ""
        End Select
    End Function

    Public Sub save()
        mo_internalItem.Save()
    End Sub

    ''' <summary>
    ''' Adds the yes/no property only when it is absent, which is what loadData tests for; like
    ''' other item changes it is stored when the item is next saved.
    ''' </summary>
    Public Sub markContactLookupUsed()
        Dim objectProp As Outlook.UserProperty
        objectProp = mo_internalItem.UserProperties.Find("PSCRMEmailAddressLookup")
        If objectProp Is Nothing Then
            objectProp = mo_internalItem.UserProperties.Add("PSCRMEmailAddressLookup", Outlook.OlUserPropertyType.olYesNo, True)
            objectProp.Value = True
        End If
    End Sub

    ''' <summary>
    ''' Runs when the user sends the wrapped item. initialise keeps loaded data for the same item,
    ''' and the CRM handler's result becomes Cancel, so True stops the send; errors are reported and
    ''' the send goes ahead.
    ''' </summary>
    Private Sub mo_internalItem_Send(ByRef Cancel As Boolean) Handles mo_internalItem.Send
        Try
            If Not ignoresend Then
                initialise(mo_internalItem)
                Cancel = STCRMAddin.handleSendMailItem()
            End If
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        End Try
    End Sub

End Class
