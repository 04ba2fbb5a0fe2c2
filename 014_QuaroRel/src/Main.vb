' Handles "mibelor" and "tel" links on Windows and registers itself as their handler. Main expects
' exactly one argument. "/register" and "/unregister" need administrator rights and write or
' delete the protocol keys under HKEY_CLASSES_ROOT, which point the Open command at this
' executable with the link passed as "%1". Any other argument is treated as a link and turned into
' a WindowAction: the host names the action and the query pairs become its parameters before it is
' posted. Exceptions that reach Main are shown in a message box together with the arguments.
Imports System.Collections.Specialized
Imports System.IO
Imports System.IO.File
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Web
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports WeldaVan.UI

Public Module Main
    ''' <summary>
    ''' These scheme names are also the registry key names that RegisterFor and Unregister work on.
    ''' </summary>
    Private Const PROTOCOL_MIBELOR as String = "mibelor"
    Private Const PROTOCOL_TEL as String = "tel"

    <STAThread>
    Public Sub Main(args As String())

        Try

            ' Windows passes the link as one quoted argument, as set by the Command value in
            ' RegisterFor, so any other argument count shows the usage text.
            If args.Length <> 1 Then
                displayUsage()                      ' Display usage message
            Else

                ' Only the switches are matched in lower case; Process gets the link as given, so
                ' parameter values keep their case.
                Dim argument As String = args(0).ToLower()

                Select Case argument
                    Case "/register", "-register"

                        ' TestAdmin shows its own warning when it returns False, so nothing else
                        ' needs to be reported here.
                        If testAdmin() Then         ' Do not try to register unless has admin
                            register()
                        End if

                    Case "/unregister", "-unregister"

                        If testAdmin() Then         ' Do not try to unregister unless has admin
                            ' Each Unregister call shows its own success box, so the user sees
                            ' two.
                            unregister(PROTOCOL_MIBELOR)
                            unregister(PROTOCOL_TEL)
                        End if

                    Case Else

                        process(args(0))            ' Process the supplied parameter

                End Select

            End If

        Catch e as Exception
            
            ' The arguments are joined with commas so the message shows exactly what was received.
            MsgBox(e.ToString() + vbCrLf + vbCrLf + String.Join(",", args), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)

        End Try
    End Sub

    Private Sub DisplayUsage()
        MsgBox("This application processes links on the following protocol by registering itself with Windows:" + vbCrLf + vbCrLf +
            "mibelor://<actionname>/?<paramname1>=<value1>&<paramname2>=<value2>..." + vbCrLf + vbCrLf +
            "This will execute the action <actionname> with zero or more paramaters <paramnamex> set to <valuex>." + vbCrLf +
            "e.g. mibelor://openwindow/?objecttype=contact&objectid=2539" + vbCrLf + vbCrLf +
            "Additional arguments:" + vbCrLf +
            "/register - Causes the application to register its protocol in the Windows registry." + vbCrLf +
            "/unregister - Cases the application to unregister its protocol in the Windows registry." + vbCrLf _
            , MsgBoxStyle.Information, "Usage")
    End Sub

    Private Function TestAdmin() As Boolean

        ' Test that we are running with admin rights

        Dim oIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim oPrincipal As WindowsPrincipal = New WindowsPrincipal(oIdentity)

        If Not oPrincipal.IsInRole(WindowsBuiltInRole.Administrator) Then

            MsgBox("Administrator rights are required to register/unregister this application.", MsgBoxStyle.Exclamation, "Admin Rights")
            Return False

        End If

        Return True
    End Function

    Private Sub Register()

        RegisterFor(PROTOCOL_MIBELOR)
        RegisterFor(PROTOCOL_TEL)

        MsgBox("Successfully Registered", MsgBoxStyle.Information, "Register")

    End Sub

    Private Sub RegisterFor(protocol as String)

        ' Register classes

        Dim oRegKP As RegistryKey = Registry.ClassesRoot.CreateSubKey(protocol.ToUpper())

        ' The empty "URL Protocol" value marks the key as a URL scheme. Key names are
        ' case-insensitive, so the upper-case key created here is still found by Unregister's
        ' lower-case lookup.
        oRegKP.SetValue("", "WeldaVan CRM Protocol Handler")
        oRegKP.SetValue("URL Protocol", "", RegistryValueKind.String)

        Dim oRegKPDI As RegistryKey = oRegKP.CreateSubKey("DefaultIcon")
        oRegKPDI.SetValue("", Path.GetFileName(Application.ExecutablePath) + ",1")

        Dim oRegKPS As RegistryKey = oRegKP.CreateSubKey("Shell")

        Dim oRegKPSO As RegistryKey = oRegKPS.CreateSubKey("Open")
        Dim oRegKPSOC As RegistryKey = oRegKPSO.CreateSubKey("Command")
        ' Quoting both the executable path and %1 keeps paths and links that contain spaces as one
        ' argument, which Main's single-argument check relies on.
        oRegKPSOC.SetValue("", """" + Application.ExecutablePath + """" + " ""%1""")
        ' Child keys are closed before their parents, in the reverse order of creation.
        oRegKPSOC.Close()
        oRegKPSO.Close()

        oRegKPS.Close()

        oRegKPDI.Close()
        oRegKP.Close()

    End Sub

    Private Sub Unregister(protocol As String)

        ' Remove all registry entries and values

        Dim regKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(protocol, True)

        ' If the protocol key is absent, nothing is deleted, but success is still reported below.
        If (regKey IsNot Nothing) Then

            Dim regKeyShell As RegistryKey = regKey.OpenSubKey("Shell", True)

            If (regKeyShell IsNot Nothing) Then

                Dim regKeyShellOpen As RegistryKey = regKeyShell.OpenSubKey("Open", True)

                If (regKeyShellOpen IsNot Nothing) Then

                    ' DeleteSubKey refuses to delete a key that still has subkeys, so deletion
                    ' goes from the innermost key outward. A missing subkey makes it throw, and
                    ' that exception reaches Main's handler.
                    regKeyShellOpen.DeleteSubKey("Command")     ' Delete the sub-key first before deleting the higher level keys
                    regKeyShellOpen.Close()
                    regKeyShell.DeleteSubKey("Open")
                    regKeyShell.Close()
                    regKey.DeleteSubKey("Shell")
                    ' DefaultIcon is removed here so that the protocol key has no children left
                    ' when it is deleted.
                    regKey.DeleteSubKey("DefaultIcon")
                    regKey.Close()
                    Registry.ClassesRoot.DeleteSubKey(protocol)

                End If

            End If

        End If

        MsgBox("Successfully Unregistered", MsgBoxStyle.Information, "Unregister")

    End Sub

    Private Sub Process(as_args As String)

        ' Process the request

        Try

            ' Text that is not a valid URI throws UriFormatException, which the empty Catch below
            ' ignores, so malformed links do nothing.
            Dim uri As New Uri(as_args)
            Dim host As String = LCase(uri.Host)

            If host.Length > 0 Then

                Dim action As New WindowAction

                ' For "startapplication", any query in the link is ignored.
                If host = "startapplication" Then

                    action.StartApplication()       ' Ensure application is started before processing'

                Else

                    action.SetAction(host)

                    ' Process the query component

                    Dim queries As NameValueCollection = HttpUtility.ParseQueryString(uri.Query)

                    ' ParseQueryString URL-decodes the values. The example link yields
                    ' objecttype=contact and objectid=2539.
                    Dim keys() As String = queries.AllKeys

                    For Each key As String In keys
                        action.SetParameter(key, queries(key))
                    Next

                    ' The action is posted only after all of its parameters have been set.
                    action.PostAction()

                End if

            Else

                ' Handle tel: protocol

                If Lcase(as_args).StartsWith("tel:") Then

                    Dim action As New WindowAction
                    ' Splitting with a limit of 2 keeps any later colons in the number:
                    ' "tel:555-0100" gives "tel" and "555-0100".
                    Dim ls_args() As String = Split(as_args, ":", 2)

                    If ls_args.Length <> 2 Then
                        Exit Sub
                    End If

                    action.SetAction("tel")
                    action.SetParameter("phonenumber", ls_args(1))
                    action.PostAction()

                End If

            End If
            
        Catch formatEx As System.UriFormatException

        End Try
        
    End Sub

End Module
