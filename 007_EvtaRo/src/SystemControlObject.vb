Imports Microsoft.Win32
Imports System.Linq
Imports System.Windows.Forms
Imports System.IO

Imports System.DirectoryServices
Imports System.Drawing.Printing

Imports EvtaRo.Office
Imports WeldaVan.ErrorHandler

Imports WeldaVan.UI
Imports WeldaVan.Configuration

Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Net.NetworkInformation

''' <summary>
''' Provides system utility methods to other WeldaVan applications.
''' </summary>
<ComClass([Object].ClassId, [Object].InterfaceId, [Object].EventsId)> _
Public Class [Object]

    ''' <summary>
    ''' These GUIDs are the registered COM identity. Changing them breaks clients bound to the
    ''' existing registration.
    ''' </summary>
    Public Const ClassId As String = "9ee99ef0-6204-4af3-b09a-46c37606e2e3"
    Public Const InterfaceId As String = "b197b13b-5393-4f74-939e-617943eb0757"
    Public Const EventsId As String = "56c9d5a6-4ac8-45c7-8fc2-9aa1a2bca2a1"

    Private _appObject As WeldaVan.App = New WeldaVan.App()

    ''' <summary>
    ''' Generates a new GUID.
    ''' </summary>
    ''' <returns>A newly generated GUID in string form.</returns>
    Public Function GenerateGuid() As String
        Return Guid.NewGuid.ToString()
    End Function

    ''' <summary>
    ''' Gets a list of valid users from the domain and returns it as a string with each entry separated by a tab character.
    ''' </summary>
    ''' <returns>A tab-delimited list of valid domain users.</returns>
    Public Function GetListOfDomainUsers() As String

        Dim ls_return As String

        Try

            Dim input_list As New List(Of String)
            Dim ls_Domain As String = System.Environment.UserDomainName

            Using myentry As DirectoryEntry = New DirectoryEntry("LDAP://" & ls_Domain)

            Using mysearcher As DirectorySearcher = New DirectorySearcher(myentry)
            mysearcher.Filter = "(&" & "(objectCategory=user)(objectClass=person))"

            ' PageSize is set, so the results are requested in pages and the server's size limit
            ' does not cap how many users come back.
            mysearcher.PageSize = 1000
            Using searchResultCollection As SearchResultCollection = mysearcher.FindAll()
            Dim ls_Name As String

            ls_return = ""
            For Each result As SearchResult In searchResultCollection
                ' Value is Nothing when the account has no sAMAccountName. Those entries and blank
                ' ones are skipped.
                Using lo_userEntry As DirectoryEntry = result.GetDirectoryEntry
                    ls_Name = lo_userEntry.Properties("sAMAccountName").Value
                End Using
                If Not ls_Name Is Nothing Then
                    If ls_Name.Trim <> "" Then ls_return += ls_Domain & "\" & ls_Name & Chr(9)
                End If
            Next
            End Using
            End Using
            End Using

            ' Strips the trailing tab. When no names were added the string is empty, the length
            ' passed is -1, Left throws, and the catch returns an empty string.
            ls_return = Left(ls_return, ls_return.Length - 1)
        Catch ex As Exception
            ' WRITE EXCEPTION INTO ERROR LOG
            _appObject.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.object")
            ls_return = ""
        End Try

        Return ls_return

    End Function

    ''' <summary>
    ''' Gets whether the current machine is connected to the network through a Virtual Private Network.
    ''' </summary>
    ''' <returns>True or false.</returns>
    Public Function IsConnectedToVPN() As Boolean

        For Each ao_ni As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If ao_ni.OperationalStatus = OperationalStatus.Up Then
                ' Only PPP interfaces that are up count. A tunnel that reports another interface
                ' type gives False.
                If ao_ni.NetworkInterfaceType = NetworkInterfaceType.Ppp Then Return True
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' Starts a new process.
    ''' </summary>
    ''' <param name="as_processName">The process to start.</param>
    ''' <param name="as_arguments">Optional arguments.</param>
    ''' <param name="ab_elevatePriv">Whether to run on elevated/administrative priviledges.</param>
    ''' <returns>1 on success, -1 on a failure.</returns>
    Public Function StartProcess(as_processName As String, Optional as_arguments As String = "", Optional ab_elevatePriv As Boolean = False) As Int64

        Dim ao_fileToExecute As ProcessStartInfo

        Try
            ao_fileToExecute = New ProcessStartInfo()

            ' "runas" requests elevation through UAC. If the user declines, Process.Start throws
            ' and -1 is returned.
            If ab_elevatePriv Then
                ' RUN ON ELEVATED PRIVILEGES
                ao_fileToExecute.Verb = "runas"
            End If

            If as_arguments <> "" Then ao_fileToExecute.Arguments = as_arguments

            ' Environment variables in the name are expanded, so "%windir%\notepad.exe" resolves
            ' to the Windows folder.
            ao_fileToExecute.FileName = Environment.ExpandEnvironmentVariables(as_processName)
            Dim p As Process = Process.Start(ao_fileToExecute)

            ' Returns as soon as the start call succeeds. It does not wait for the process, and p
            ' may be Nothing when an existing process handled the request.
            If p IsNot Nothing Then p.Dispose()
            Return 1
        Catch ex As Exception
            ' WRITE EXCEPTION INTO ERROR LOG
            If _appObject.GetLogger IsNot Nothing Then _appObject.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.object")

            Return -1
        End Try

    End Function


    ''' <summary>
    ''' Wraps a raw window handle so it can act as an IWin32Window parent. The caller must call
    ''' ReleaseHandle.
    ''' </summary>
    Private Function GetNativeWindow(ByVal ptr As IntPtr) As NativeWindow
        Dim wrapper As NativeWindow = New NativeWindow()
        wrapper.AssignHandle(ptr)
        Return wrapper
    End Function

    ''' <summary>
    ''' Checks the spelling of a string of text.
    ''' </summary>
    ''' <param name="as_text">The text to check.</param>
    ''' <param name="ab_forceCheck">Whether the spell checker should be forced open regardless of the user interface settings.</param>
    ''' <param name="al_handle">The handle of the parent that the spell checker will be assigned to.</param>
    ''' <returns>The corrected text on a success, -1 if the user cancelled the spell check, or as_text if the process could not be completed.</returns>
    Public Function CheckSpelling(as_text As String, ab_forceCheck As Boolean, al_handle As Int64) As String

        Dim ao_window As System.Windows.Forms.NativeWindow

        Try
            ' al_handle is 64-bit. In a 32-bit process New IntPtr throws OverflowException for a
            ' value above 32 bits, and the catch returns the unchanged text.
            ao_window = GetNativeWindow(New IntPtr(al_handle))

            Try
                Using oAddins As OfficeIntegration = New OfficeIntegration(_appObject)

                    ' as_text is passed ByRef, so after an OK it holds the corrected text. Any
                    ' other result returns the string "-1", so a text that is exactly "-1" cannot
                    ' be told apart from a cancel.
                    If oAddins.CheckSpelling(as_text, ab_forceCheck, ao_window) = System.Windows.Forms.DialogResult.OK Then
                        Return as_text
                    Else
                        Return "-1"
                    End If

                End Using
            Finally
                ' Runs on every return path, so the caller's window is detached from the wrapper
                ' before control goes back over COM.
                ao_window.ReleaseHandle()
            End Try

        Catch ex As Exception
            ' WRITE EXCEPTION INTO ERROR LOG
            _appObject.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.object")
            Return as_text
        End Try

    End Function

    ''' <summary>
    ''' Checks whether the WeldaVan PDF Printer is installed.
    ''' </summary>
    ''' <returns>1 if the printer exists, 0 if it does not, or -1 if an error occurred.</returns>
    Public Function PSPDFPrinterExists() As Int64

        Try
            For Each printer As String In PrinterSettings.InstalledPrinters
                ' Exact, case-sensitive match on the printer name.
                If printer = "WeldaVan PDF Printer" Then Return 1
            Next

            Return 0
        Catch ex As Exception
            _appObject.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.object")
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Gets the operating system version code for the current machine.
    ''' </summary>
    ''' <returns>The operating system version code.</returns>
    Public Function GetOSVersion() As Int64

        Select Case System.Environment.OSVersion.Platform
            Case PlatformID.Win32S
                Return 0 '"Windows 3.1"
            Case PlatformID.Win32Windows
                Select Case System.Environment.OSVersion.Version.Minor
                    Case 0
                        Return 1 '"Windows 95"
                    Case 10
                        ' Returns are numeric codes, with the OS name in the trailing comment.
                        If System.Environment.OSVersion.Version.Revision.ToString() = "2222A" Then
                            Return 4 '"Windows 98 Second Edition"
                        Else
                            Return 3 '"Windows 98"
                        End If
                    Case 90
                        Return 5 '"Windows Me"
                End Select
            Case PlatformID.Win32NT
                Select Case System.Environment.OSVersion.Version.Major
                    Case 3
                        Return 8 '"Windows NT 3.51"
                    Case 4
                        Return 9 '"Windows NT 4.0"
                    Case 5

                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0
                                Return 10 '"Windows 2000"
                            Case 1
                                ' XP and Server 2003 share code 11.
                                Return 11 '"Windows XP"
                            Case 2
                                Return 11 '"Windows 2003"
                        End Select
                    Case 6
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0
                                Return 12 '"Windows Vista"
                            Case 1
                                Return 13 '"Windows 7"
                            Case 2
                                Return 14 '"Windows 8 / 2012"
                        End Select
                End Select
            Case PlatformID.WinCE
                Return 0 '"Windows CE"
            Case PlatformID.Unix
                Return 0 '"Unix"
        End Select

        ' Unmatched platforms and versions also return 0, the same code used for Win32s, CE and
        ' Unix.
        Return 0

    End Function


    ''' <summary>
    ''' Checks whether the current Windows logon is a member of a domain group.
    ''' </summary>
    ''' <param name="as_group">The name of the group.</param>
    ''' <returns>1 if the current user is the member of the group, 0 if not, or -1 if an error occurred.</returns>
    Public Function IsCurrentUserInADGroup(as_group As String) As Int64

        Dim currentUser As DirectoryEntry
        Dim ao_searcher As DirectorySearcher
        Dim ao_result As SearchResult

        Try
            currentUser = New DirectoryEntry("LDAP://" & System.Environment.UserDomainName, Nothing, Nothing, AuthenticationTypes.Secure)
            ao_searcher = New DirectorySearcher(currentUser)

            ' Searches for the current Windows logon name as a user object.
            ao_searcher.Filter = "(&(sAMAccountName=" & System.Environment.UserName.ToString & ")(objectClass=user))"

            ao_searcher.PropertiesToLoad.Add("MemberOf")

            ' Nothing when the logon name is not found. IsMemberOf then throws, giving -1 rather
            ' than 0.
            ao_result = ao_searcher.FindOne()

            ' CHECK MEMBEROF PROPERTY OF THE USER
            If IsMemberOf(as_group, ao_result) Then Return 1

            ' USER NOT A MEMBER OF GROUP
            Return 0

        Catch ex As Exception
            _appObject.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.object")
            Return -1
        Finally
            If ao_searcher IsNot Nothing Then ao_searcher.Dispose()
            If currentUser IsNot Nothing Then currentUser.Dispose()
        End Try

    End Function

    Private Function IsMemberOf(as_group As String, ao_result As SearchResult) As Boolean

        Return IsMemberOf(as_group, ao_result, New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))

    End Function

    Private Function IsMemberOf(as_group As String, ao_result As SearchResult, ao_visited As HashSet(Of String)) As Boolean

        Dim ls_value As String
        Dim currentUser As DirectoryEntry
        Dim ao_searcher As DirectorySearcher
        Dim ao_groupResult As SearchResult

        ' Walks nested groups depth-first, checking each direct group and then that group's own
        ' MemberOf, and stops at the first match.
        For li_counter As Integer = 0 To ao_result.Properties("MemberOf").Count - 1
            ls_value = CStr(ao_result.Properties("MemberOf")(li_counter))
            ' Keeps only the first RDN of the distinguished name without "CN=". For example,
            ' "CN=Sales,OU=Groups,DC=corp,DC=local" becomes "Sales". The comparison below is
            ' case-sensitive.
            ls_value = ls_value.Substring(0, ls_value.IndexOf(",", 0)).Replace("CN=", "")

            ' CHECK THIS GROUP
            If ls_value = as_group Then Return True

            ' A group already visited is not searched again, so cyclic nesting ends.
            If Not ao_visited.Add(ls_value) Then Continue For

            ' CHECK PARENT GROUPS
            currentUser = New DirectoryEntry("LDAP://" & System.Environment.UserDomainName, Nothing, Nothing, AuthenticationTypes.Secure)
            ao_searcher = New DirectorySearcher(currentUser)

            Try
                ao_searcher.Filter = "(&(name=" & EscapeLdapFilterValue(ls_value) & ")(objectClass=group))"
                ao_searcher.PropertiesToLoad.Add("MemberOf")

                ao_groupResult = ao_searcher.FindOne()
            Finally
                ao_searcher.Dispose()
                currentUser.Dispose()
            End Try

            ' FindOne returns Nothing when no group has that name. The exception this raises
            ' reaches IsCurrentUserInADGroup, which returns -1.
            If IsMemberOf(as_group, ao_groupResult, ao_visited) Then Return True

        Next

        Return False

    End Function

    Private Shared Function EscapeLdapFilterValue(as_value As String) As String

        Return as_value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")

    End Function

    ''' <summary>
    ''' Gets a string resource stored in the general library without the complexity of having a reference to SystemControl2.
    ''' </summary>
    ''' <param name="as_resource">The resource to return.</param>
    ''' <returns>A string resource stored inside the general library.</returns>
    Public Function GetStringResource(as_resource As String) As String

        ' The key is matched case-insensitively. An unknown key returns an empty string, and a
        ' Nothing key throws to the caller.
        Select Case as_resource.ToLower
            Case "recallemail"
                Return My.Resources.RecallEmailHTML
            Case "notifyemail"
                Return My.Resources.NotifyEmailHTML
            Case "appointmentemail"
                Return My.Resources.AppointmentEmailHTML
            Case Else
                Return ""
        End Select

    End Function


    ''' <summary>
    ''' Encodes URL strings.
    ''' </summary>
    ''' <param name="as_input">The string to encode.</param>
    ''' <returns>The encoded string.</returns>
    Public Function UrlEncode(as_input As String) As String

        Try
            ' HttpUtility encodes a space as "+", so "a b&c" becomes "a+b%26c".
            Return System.Web.HttpUtility.UrlEncode(as_input)
        Catch ex As Exception
            _appObject.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.object")
            MsgBox(New ErrorObject(ex).ToString)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Stores the handle that ShowMessageBox uses as the owner of its dialogue.
    ''' </summary>
    Public Sub SetParentForm(ai_parentForm As System.Int32)

        WeldaVan.UI.Config.SetParentForm(ai_parentForm)

    End Sub

    ''' <summary>
    ''' This is a wrapper function for the MessageBox functionality.
    ''' It displays a dialogue to the user with a custom message, title, icon and buttons.
    ''' </summary>
    ''' <param name="title">This is the caption of the dialogue.</param>
    ''' <param name="message">This is the actual message that will be displayed to the user.</param>
    ''' <param name="buttons">This is the set of buttons that will be available to the user.</param>
    ''' <param name="icon">This is the icon that will appear next to the message within the dialogue.</param>
    ''' <returns>This value identifies which button was pressed by the user, before the dialogue was closed.</returns>
    Public Function ShowMessageBox(title As System.String, message As System.String, buttons As System.Int32, icon As System.Int32) As System.Int32

        Dim _dialogResult As DialogResult

        ' buttons and icon are cast straight to the Windows Forms enums, so callers pass their
        ' numeric values, for example 4 for YesNo and 32 for Question.
        _dialogResult = MessageBox.Show(WeldaVan.UI.Config.ParentForm, message, title, CType(buttons, System.Windows.Forms.MessageBoxButtons), CType(icon, System.Windows.Forms.MessageBoxIcon))

        ' The result is the position of the pressed button, not the DialogResult value: with
        ' YesNo, pressing No returns 2, not 7. A combination with no matching case returns the
        ' Int32 default, 0.
        Select Case CType(buttons, System.Windows.Forms.MessageBoxButtons)
            Case MessageBoxButtons.AbortRetryIgnore
                Select Case _dialogResult
                    Case DialogResult.Abort
                        Return 1
                    Case DialogResult.Retry
                        Return 2
                    Case DialogResult.Ignore
                        Return 3
                End Select
            Case MessageBoxButtons.OK
                Return 1
            Case MessageBoxButtons.OKCancel
                Select Case _dialogResult
                    Case DialogResult.OK
                        Return 1
                    Case DialogResult.Cancel
                        Return 2
                End Select
            Case MessageBoxButtons.RetryCancel
                Select Case _dialogResult
                    Case DialogResult.Retry
                        Return 1
                    Case DialogResult.Cancel
                        Return 2
                End Select
            Case MessageBoxButtons.YesNo
                Select Case _dialogResult
                    Case DialogResult.Yes
                        Return 1
                    Case DialogResult.No
                        Return 2
                End Select
            Case MessageBoxButtons.YesNoCancel
                Select Case _dialogResult
                    Case DialogResult.Yes
                        Return 1
                    Case DialogResult.No
                        Return 2
                    Case DialogResult.Cancel
                        Return 3
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Checks whether input matches pattern or not.
    ''' </summary>
    Public Function RegexIsMatch(input As System.String, pattern As System.String) As System.Boolean

        ' An invalid pattern throws ArgumentException, which is not caught here.
        Return Regex.IsMatch(input, pattern)

    End Function

End Class

Namespace Office
Public Class OfficeIntegration : Inherits WeldaVan.BaseObject

    Public Sub New(ByVal appObject As WeldaVan.App)

        MyBase.New(appObject)

    End Sub

    Public Function CheckSpelling(ByRef as_text As String) As DialogResult

        Return WeldaVan.UI.Proofing.SpellCheck.CheckSpelling(as_text)

    End Function

    Public Function CheckSpelling(ByRef as_text As String, ab_forceOpen As Boolean) As DialogResult

        Return WeldaVan.UI.Proofing.SpellCheck.CheckSpelling(as_text, ab_forceOpen)

    End Function

    Public Function CheckSpelling(ByRef as_text As String, ab_forceOpen As Boolean, ao_parentForm As System.Windows.Forms.IWin32Window) As DialogResult

        Return WeldaVan.UI.Proofing.SpellCheck.CheckSpelling(as_text, ab_forceOpen, ao_parentForm)

    End Function

    Friend Function GetDefaultDictionaryPath() As String

        Dim oInstallation As WeldaVan.Configuration.Installation

        oInstallation = New WeldaVan.Configuration.Installation

        Return oInstallation.GetBaseDataPath & "\WeldaVan\WeldaVan CRM 6\Settings\CRM.DIC"

    End Function

    Protected Overrides Function GetNewInternalObject() As Object

        Return Nothing

    End Function

    End Class

    Public Class Outlook

        Public Function SendEmail(as_to As String, as_subject As String, as_body As String) As Long

            Return SendEmail(as_to, as_subject, as_body, "")

        End Function

        Public Function SendEmail(as_to As String, as_subject As String, as_body As String, as_attachments As String) As Long

            Dim lo_item As Object

            Dim li_return As Long
            Dim li_position As String
            Dim astr_attachments As String()
            Dim ls_attachment As String

            ' Late-bound COM object. If the ProgID is not registered, CreateObject throws, and
            ' with no catch here the error goes to the caller.
            lo_item = CreateObject("PSCRMOItem.Integration")
            lo_item.CreateItem(0)
            lo_item.AddRecipient(as_to)
            lo_item.SetBodyFormat(1)
            lo_item.SetSubject(as_subject)
            lo_item.SetBody(2, "<html><head></head><body>" & as_body & "</body></html>")

            ' Attachments are a comma-separated list of paths, so a path containing a comma cannot
            ' be passed. An empty list splits into one blank entry, which the check below skips.
            astr_attachments = Split(as_attachments, ",")

            For Each ls_attachment In astr_attachments

                If ls_attachment.Trim > "" Then
                    ' Every attachment gets the same position, the length of the body text.
                    li_position = as_body.Length
                    lo_item.addattachment(ls_attachment.Trim(), "", li_position, "")
                End If
            Next ls_attachment

            ' The SendItem result is kept but the function returns 1 whatever it is.
            li_return = lo_item.SendItem()

            Return 1

        End Function


    End Class

End Namespace

''' <summary>
''' COM-visible class, separate from EvtaRo.Office.Outlook, which sends mail through a
''' late-bound object.
''' </summary>
<ComClass(Outlook.ClassId, Outlook.InterfaceId, Outlook.EventsId)> _
Public Class Outlook

    Public Const ClassId As String = "cfdf5837-fdff-4a3e-be6f-36ae36128e7d"
    Public Const InterfaceId As String = "b1af6034-7151-46ff-a1b8-25efe7093dac"
    Public Const EventsId As String = "34a499f7-839b-4bab-8c4b-4ce26caa28fe"

    Private io_application As Microsoft.Office.Interop.Outlook.Application
    Private io_namespace As Microsoft.Office.Interop.Outlook.NameSpace
    Private io_folder As Microsoft.Office.Interop.Outlook.MAPIFolder

    Private _app As New WeldaVan.App

    Public Function ClearOutlookTemp() As Boolean

        Dim lo_RegistryKey As RegistryKey = Nothing

        Try
            ' LETS DELETE TEMP FILES GENERATED BY OUTLOOK
            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\8.0\Outlook\Security", False)
            ' GetValue returns Nothing when the value is missing. Directory.Exists(Nothing) is
            ' False, so ClearFolder then does nothing.
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\8.5\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\10.0\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\11.0\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\12.0\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\13.0\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\14.0\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            lo_RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Office\15.0\Outlook\Security", False)
            If lo_RegistryKey IsNot Nothing Then ClearFolder(lo_RegistryKey.GetValue("OutlookSecureTempFolder")) : lo_RegistryKey.Close()

            Return True
        Catch ex As Exception
            Return False
        Finally
            If lo_RegistryKey IsNot Nothing Then lo_RegistryKey.Close()
        End Try

    End Function

    Private Sub ClearFolder(as_folder As Object)

        Dim ls_file As FileInfo
        Dim lodir_tempDirectory As DirectoryInfo

        ' A folder that does not exist is skipped without error.
        If System.IO.Directory.Exists(as_folder) Then
            lodir_tempDirectory = New System.IO.DirectoryInfo(as_folder)

            For Each ls_file In lodir_tempDirectory.GetFiles()
                Try
                    ' Only files with the ".prospectproblem" extension are deleted, compared
                    ' case-insensitively. The first failed deletion ends the scan of that
                    ' folder.
                    If ls_file.Extension.ToLower = ".prospectproblem" Then
                        ls_file.Delete()
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return
                End Try
            Next
        End If

    End Sub


    Public Function InitialiseOutlook() As Int64

        Try
            ' Each field depends on the one before. A failure part-way leaves the earlier ones
            ' set and returns -1.
            io_application = New Microsoft.Office.Interop.Outlook.Application
            io_namespace = io_application.GetNamespace("MAPI")
            io_folder = io_namespace.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
            Return 1
        Catch ex As Exception
            _app.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.outlook")
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Only drops the references held by this instance. No explicit COM release is made here.
    ''' </summary>
    Public Function ReleaseOutlook() As Int64

        Try

            io_folder = Nothing
            io_namespace = Nothing
            io_application = Nothing

            Return 1
        Catch ex As Exception
            _app.GetLogger.WriteLine(New ErrorObject(ex).ToString, "systemcontrol2.outlook")
            Return -1
        End Try

    End Function

End Class
