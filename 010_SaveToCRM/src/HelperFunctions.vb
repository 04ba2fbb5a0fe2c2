Imports System.Runtime.InteropServices
Imports System.Text
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core

''' <summary>
''' Shared state for the add-in: the CRM app object, the saved login info and the defaults read
''' after sign-in.
''' </summary>
Module HelperFunctions

    Public CRMApp As WeldaVan.App = WeldaVan.App.SharedInstance
    
    Private _initInfo As WeldaVan.STS.ClientInfo
    'defaults
    Public defaultDocType As String
    Public pidPrefix As String
    Public lidPrefix As String
    Public qidPrefix As String

    ''' <summary>
    ''' creates an md5 hash from a string value
    ''' </summary>
    ''' <param name="input">string to be hashed</param>
    ''' <returns>hash</returns>
    Public Function GetMd5Hash(input As String) As String
        ' Each input byte becomes two lowercase hex digits, so the result is always 32 characters;
        ' the string is hashed as UTF-8.
        Dim md5Hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        Dim data As Byte() = md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(input))
        Dim sBuilder As New StringBuilder()
        Dim i As Integer
        For i = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("x2"))
        Next i
        Return sBuilder.ToString()
    End Function

    ''' <summary>
    ''' gets the id prefixes
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub getPrefixes()
        ' Only empty prefixes are read, so values already set are kept on later sign-ins.
        Dim ls_system As WeldaVan.PsSystem = CRMApp.GetPsSystem

        If pidPrefix = "" Then
            pidPrefix = ls_system.GetSystemOption("problem id prefix")
        End If

        If lidPrefix = "" Then
            lidPrefix = ls_system.GetSystemOption("lead id prefix")
        End If

        If qidPrefix = "" Then
            qidPrefix = ls_system.GetSystemOption("quote id prefix")
        End If

        'if the prefixes are still empty, use the defaults
        If pidPrefix = "" Then
            pidPrefix = "PID:"
        End If
        If lidPrefix = "" Then
            lidPrefix = "LID:"
        End If
        If qidPrefix = "" Then
            qidPrefix = "QID:"
        End If
    End Sub


    ''' <summary>
    ''' initializes the app object
    ''' </summary>
    ''' <remarks></remarks>
    Public Function InitAppObject() As Boolean
        ' Starting at -1 means the first call, with no saved login info, always goes through the
        ' login dialog.
        Dim ai_returned As Integer = -1

        ' After an earlier sign-in, try again silently with the saved login info, and show the
        ' login only if that fails.
        If _initInfo IsNot Nothing Then
            CRMApp.SetCredentials("<APP_KEY>", "<APP_SECRET>", _initInfo)
            ai_returned = CRMApp.Initialise()
        End If

        If ai_returned < 0 Then
            Dim loginProvider = New WeldaVan.UI.Login.LoginProvider
            _initInfo = loginProvider.ShowSplash(False, Nothing, Nothing, False)

            ai_returned = loginProvider.InitialiseAppObject(CRMApp, "<APP_KEY>", "<APP_SECRET>", _initInfo, False, Nothing, "Save to CRM", True)
            loginProvider.HideSplash()
            Try
                ' This may throw; the catch closes the splash before rethrowing so it is not left
                ' on screen.
                WeldaVan.Utilities.HandleAppInitialiseReturn(ai_returned, CRMApp)

                If ai_returned < 0 Then
                    Return False
                End If
            Catch ex As Exception
                loginProvider.CloseSplash()
                Throw
            End Try
            ' Telemetry, prefixes and the default template are only set up on a full login, after
            ' initialisation has succeeded.
            WeldaVan.Configuration.Diagnostics.InitTelemetry("SaveToCRM", _initInfo.Compno, _initInfo.Contno, _initInfo.Email, CInt(CRMApp.GetProfile),
                     CRMApp.GetPublisher, CRMApp.GetUserID, CRMApp.GetVersion)
            loginProvider.SetSplashStatus("Loading Settings")
            getPrefixes()
            If defaultDocType = "" Then
                ' The system template is only read if no default document type has been set.
                defaultDocType = CRMApp.GetPsSystem().GetSystemOption("email import template")
            End If

            loginProvider.SetSplashStatus("Initialising Config")
            WeldaVan.UI.Config.Initialise("Save to CRM")
            loginProvider.HideSplash()
            ' Config dialogs are parented to the email client's main window.
            WeldaVan.UI.Config.SetParentForm(System.Diagnostics.Process.GetCurrentProcess.MainWindowHandle)
        End If
        Return True
    End Function

    ''' <summary>
    ''' creates a CRM button if it doesn't exist already
    ''' </summary>
    ''' <param name="ao_commandBar">command bar</param>
    ''' <param name="caption">caption for the button</param>
    ''' <param name="tooltip">tooltip for the button</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateCRMButton(ByRef ao_commandBar As Office.CommandBar, ByVal caption As String, ByVal tooltip As String) As Office.CommandBarButton
        ' An existing button is found by caption and returned, so repeated calls do not add
        ' duplicates.
        Dim lco_lookupClick As Office.CommandBarButton = Nothing
        'loop through existing buttons first
        For i As Integer = 1 To ao_commandBar.Controls.Count
            lco_lookupClick = CType(ao_commandBar.Controls.Item(i), Office.CommandBarButton)
            If lco_lookupClick.Caption = caption Then
                Return lco_lookupClick
            End If
        Next
        ' The button is added at position 1 and marked temporary, so it is not kept when the
        ' client closes.
        lco_lookupClick = CType(ao_commandBar.Controls.Add(Office.MsoControlType.msoControlButton, 1, "", 1, True), Office.CommandBarButton)
        lco_lookupClick.Caption = caption
        lco_lookupClick.TooltipText = tooltip
        ' Captions other than the two below keep this built-in icon.
        lco_lookupClick.FaceId = 271
        lco_lookupClick.Style = Office.MsoButtonStyle.msoButtonIconAndCaption

        If caption = "CRM Contact Lookup" Then
            ' Only the contact lookup button gets a tag.
            lco_lookupClick.Tag = "crm_clookup"
            setImage(lco_lookupClick, My.Resources.Contact)
        ElseIf caption = "Save to CRM" Then
            setImage(lco_lookupClick, My.Resources.Save)
        End If
        Return lco_lookupClick
    End Function

    ''' <summary>
    ''' Sets the button picture and builds its mask, where white pixels are transparent and black
    ''' pixels are shown.
    ''' </summary>
    Private Sub setImage(ByRef button As Office.CommandBarButton, ByVal image As System.Drawing.Icon)
        Try
            'Load Image
            Dim lo_imglst As New ImageList
            ' The 16x16 size here is what the 0 to 15 pixel loops below rely on.
            lo_imglst.ColorDepth = ColorDepth.Depth32Bit
            lo_imglst.ImageSize = New System.Drawing.Size(16, 16)
            lo_imglst.Images.Add(image)

            'Create Picture
            button.Picture = ConvertImage.Convert(lo_imglst.Images(0))

            'Create Mask
            Dim lo_bmpMask As System.Drawing.Bitmap = CType(lo_imglst.Images(0).Clone(), System.Drawing.Bitmap)
            'Make transparent pixels white and all others black
            For x As Integer = 0 To 15
                For y As Integer = 0 To 15
                    'If it's transparent, then set it to white
                    If lo_bmpMask.GetPixel(x, y).A = 0 _
                    Or lo_bmpMask.GetPixel(x, y).Name = "0" Then
                        lo_bmpMask.SetPixel(x, y, System.Drawing.Color.White)
                    Else
                        lo_bmpMask.SetPixel(x, y, System.Drawing.Color.Black)
                    End If
                Next
            Next

            'Set Mask
            button.Mask = ConvertImage.Convert(lo_bmpMask)
            lo_bmpMask.Dispose()
            lo_imglst.Dispose()
        Catch ex As System.Exception
            ' On failure the error is shown and the button keeps whatever icon it already had.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' if the document is open in CRM, refresh the view
    ''' </summary>
    ''' <param name="windowHandle">window handle to open the window</param>
    ''' <remarks></remarks>
    Public Sub refreshDocumentFromDB(ByVal windowHandle As String)
        Try
            Dim wa As New WeldaVan.UI.WindowAction
            wa.SetAction("w_sheet_detail_document.refreshfromDB")
            ' A handle that is not numeric or does not fit an Integer throws here and is ignored
            ' like a closed window.
            wa.SetWindowHandle(CInt(CLng(windowHandle)))
            wa.PostAction()
        Catch ex As Exception
            'assume that the window was not open and do nothing
        End Try
    End Sub

    'show PS CRM
    Public Sub showPSCRM()
        Dim wa As New WeldaVan.UI.WindowAction

        ' Handle 0 means the CRM application itself rather than a given window.
        wa.SetWindowHandle(0)
        ' The CRM is started if it is not running; otherwise it is brought to the front.
        If Not wa.IsAppRunning Then
            wa.StartApplication()
        Else
            wa.ShowApplication()
        End If
    End Sub

    ''' <summary>
    ''' The CRM under its product name, as the new record prompt calls it.
    ''' </summary>
    Public Sub showMIBELOR()
        showPSCRM()
    End Sub

    ''' <summary>
    ''' opens a contact, lead or problem in PS CRM
    ''' </summary>
    ''' <param name="record">drilldown record</param>
    ''' <remarks></remarks>
    Public Sub openParentInPS(record As WeldaVan.UI.DataWindow.DrillDownService.DrillDownValue)
        ' Failures are ignored, so nothing is opened and no error is shown.
        Try
            Dim wa As New WeldaVan.UI.WindowAction
            wa.SetAction("OpenWindow")
            wa.SetParameter("ObjectType", record.ObjectType)
            wa.SetParameter("ObjectID", record.ObjectId)
            wa.SetWindowHandle(0)
            wa.DoAction()
        Catch ex As Exception
            'window is not open in PS
        End Try
    End Sub

    ''' <summary>
    ''' opens a document in CRM
    ''' </summary>
    ''' <param name="docid">document id</param>
    ''' <remarks></remarks>
    Public Sub openDocInPS(docid As String)
        Try
            Dim wa As New WeldaVan.UI.WindowAction
            wa.SetAction("OpenWindow")
            wa.SetParameter("ObjectType", "document")
            wa.SetParameter("ObjectID", docid)
            wa.SetWindowHandle(0)
            wa.DoAction()
        Catch ex As Exception
            'window is not open in PS
        End Try
    End Sub

    ''' <summary>
    ''' creates a command bar and returns it if it exists
    ''' </summary>
    ''' <param name="as_name">command bar name</param>
    ''' <param name="ao_parent">parent of the command bar</param>
    ''' <returns>command bar</returns>
    ''' <remarks></remarks>
    Public Function CreateCommandBar(ByVal as_name As String, ByVal ao_parent As Object) As Office.CommandBar

        ' Any failure returns Nothing, so callers must check the result before use.
        Try
            Dim ao_commandBars As Office.CommandBars = ao_parent.CommandBars
            ' An existing bar with the same name is reused rather than added again.
            For i As Integer = 1 To ao_commandBars.Count
                If ao_commandBars.Item(i).Name = as_name Then
                    Return ao_commandBars.Item(i)
                End If
            Next
            ' The new bar is docked at the top, is not a menu bar and is temporary.
            Return ao_parent.CommandBars.Add(as_name, Office.MsoBarPosition.msoBarTop, False, True)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' gets the outlook item type
    ''' </summary>
    ''' <param name="ao_item">outlook item</param>
    ''' <returns>outlook item type</returns>
    ''' <remarks></remarks>
    Public Function GetItemType(ByVal ao_item As Object) As OutlookItemType

        ' Items of none of these types come back as Unknown.
        If TypeOf ao_item Is Microsoft.Office.Interop.Outlook.MailItem Then
            Return OutlookItemType.Mail
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.AppointmentItem Then
            Return OutlookItemType.Appointment
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.ContactItem Then
            Return OutlookItemType.Contact
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.DocumentItem Then
            Return OutlookItemType.Document
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.JournalItem Then
            Return OutlookItemType.Journal
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.MeetingItem Then
            Return OutlookItemType.MeetingItem
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.NoteItem Then
            Return OutlookItemType.NoteItem
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.PostItem Then
            Return OutlookItemType.PostItem
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.RemoteItem Then
            Return OutlookItemType.RemoteItem
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.ReportItem Then
            Return OutlookItemType.ReportItem
        ElseIf TypeOf ao_item Is Microsoft.Office.Interop.Outlook.TaskItem Then
            Return OutlookItemType.Task
        Else
            Return OutlookItemType.Unknown
        End If
    End Function

    ''' <summary>
    ''' gets a temporary filename to save the outlook item as an attachment
    ''' </summary>
    ''' <returns>temporary filename</returns>
    ''' <remarks></remarks>
    Public Function getTempFilename() As String
        'save the item to the temp folder
        Dim tempDir As String = System.IO.Path.GetTempPath & "STCRMTemp\"
        ' The folder is created on first use.
        Dim d As New System.IO.DirectoryInfo(tempDir)
        If Not d.Exists Then
            d.Create()
        End If

        'return the filename in the temp folder
        Return d.FullName & "Email.msg"
    End Function

    ''' <summary>
    ''' formats byte size into a readable format
    ''' </summary>
    ''' <param name="bytes">bytes</param>
    ''' <returns>formatted byte size</returns>
    ''' <remarks></remarks>
    Public Function formatBytes(bytes As Long) As String
        'See if it is just bytes
        If bytes < 1024 Then
            ' Under 1024 the raw count is used, e.g. 512 gives "512B". 1536 gives "2KB", because
            ' KB rounds to whole numbers. Only values above 1048576 are shown as MB, e.g. 1572864
            ' gives "1.5MB", so exactly 1048576 gives "1024KB".
            Return bytes & "B"
            'See if it is in mega bytes
        ElseIf (bytes / 1024) > 1024 Then
            'Round and return string of mb
            Return Math.Round((bytes / 1024) / 1024, 2) & "MB"
            'Assume it is in kb
        Else
            'Round and return string of kb
            Return Math.Round(bytes / 1024, 0) & "KB"
        End If
    End Function

    ''' <summary>
    ''' gets the excluded domain for the auto skip feature
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function getExcludedDomain() As String
        'return the value that is being stored in the registry
        Dim r As String = GetSetting("PSCRMSaveToCRM", "Settings", "ExcludedDomain", "")
        ' A stored value without a leading @ gets one added; an empty setting stays empty.
        If r <> "" And Not r.StartsWith("@") Then
            r = "@" & r
        End If

        Return r
    End Function

    ''' <summary>
    ''' handles, reports and logs errors, with or without the user's knowledge
    ''' </summary>
    ''' <param name="ex">exception</param>
    ''' <remarks></remarks>
    Public Sub HandleError(ByVal ex As Exception)
        WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
    End Sub

    ''' <summary>
    ''' returns the current setting for the automatic attachment pop down settings
    ''' </summary>
    ''' <returns>attachment pop down setting</returns>
    ''' <remarks></remarks>
    Function getAttachmentPopSetting() As GlobalConstants.ATTACH_POP_SETTING
        ' An unset value defaults to 1; a value that is not a number falls back to REMOVED.
        Dim ll_popDownSetting As String = GetSetting("PSCRMSaveToCRM", "Settings", "AutoShowAttachmentsWindow", CStr(1))
        Try
            Return CInt(ll_popDownSetting)
        Catch ex As Exception
            Return GlobalConstants.ATTACH_POP_SETTING.REMOVED
        End Try
    End Function
End Module
