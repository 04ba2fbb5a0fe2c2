Imports System.Text
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime
Imports mshtml

'
' GetHTMLDocument(IntPtr) Takes an application window handle and returns an mshtml.IHTMLDocument2 if found
'
' IsIEServer (IntPtr) Takes an IntPtr and determines if the Class name matches the Internet Explorer server
'
' ExecCommand(IntPtr, string) Executes the string command to the application specified by the IntPtr
'
Namespace UI.CRM
Public Class IECommands

    'Signature for API Calls
    Private Declare Function GetClassName Lib "user32.dll" Alias _
                            "GetClassNameA" (ByVal hwnd As IntPtr, _
                            ByVal lpClassName As StringBuilder, _
                            ByVal nMaxCount As Integer) As Int32

    Private Declare Function RegisterWindowMessage Lib "user32.dll" Alias _
                            "RegisterWindowMessageA" (ByVal lpString As String) As Integer

    Private Declare Function SendMessageTimeout Lib "user32.dll" Alias _
                            "SendMessageTimeoutA" (ByVal hwnd As IntPtr, _
                            ByVal msg As Integer, _
                            ByVal wParam As Integer, _
                            ByVal lParam As Integer, _
                            ByVal fuFlags As Integer, _
                            ByVal uTimeout As Integer, _
                            ByRef lpdwResult As Integer) As Integer

    Private Declare Function ObjectFromLresult Lib "OLEACC.dll" _
                            (ByVal lResult As Integer, ByRef riid As Guid, ByVal wParam As Integer, _
                            ByRef ppvObject As IHTMLDocument2) As Integer

    ' Guid for IHTMLDocument
    Shared IID_IHTMLDocument As New Guid("626FC520-A41E-11CF-A731-00A0C9082637")

    ''' <summary>
    ''' Returns Nothing when the handle is zero, the message cannot be registered, or the window
    ''' gives no result.
    ''' </summary>
    Private Shared Function GetHTMLDocument(ByVal hWnd As IntPtr) As IHTMLDocument2
        Dim pDoc As IHTMLDocument2 = Nothing
        ' There is no Internet Explorer on Linux (nor user32 and OLEACC): no window holds its document.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return pDoc

        ' Only call if handle is found, viz, do not serach for a handle that doesn't exist
        If Not hWnd.Equals(IntPtr.Zero) Then
            ' Registering the same name returns the same message ID in every process, so the
            ' target window recognises it.
            Dim Msg As Integer = RegisterWindowMessage("WM_HTML_GETOBJECT")
            If Msg <> 0 Then
                Dim lpdwResult As Int32
                ' The call waits at most 1000 ms for a reply. Its return value is not used, only
                ' lpdwResult.
                SendMessageTimeout(hWnd, Msg, 0, 0, &H2, 1000, lpdwResult)
                If lpdwResult <> 0 Then
                    ' lpdwResult stays zero when there is no reply. The result of
                    ' ObjectFromLresult is ignored, so pDoc may still be Nothing.
                    ObjectFromLresult(lpdwResult, IID_IHTMLDocument, 0, pDoc)
                End If
            End If
        End If
        Return pDoc
    End Function

    'Determines if the Window handle class name matches the Internet Explorer server
    Public Shared Function IsIEServer(ByVal handle As IntPtr) As Boolean
        ' Linux has no user32: the suite's stand-in names the window's class.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return WeldaVan.UI.Native.NativeMethods.GetClassName(handle) = "Internet Explorer_Server"
        ' Get the class name via the API call
        Dim sb As New StringBuilder(255)  ' 255 is the max length + 1 (null term)
        ' The buffer holds at most 254 characters plus the terminator. The comparison below is
        ' exact and case-sensitive.
        GetClassName(handle, sb, 255)
        ' Return the class name compare call to the API
        Return (sb.ToString() = "Internet Explorer_Server")   ' <-- returns BOOLEAN
    End Function

    'Take the command and execute it against an IIE server window handle
    Public Shared Sub ExecCommand(ByVal handle As IntPtr, ByVal command As String)
        Dim pDoc As IHTMLDocument2 = GetHTMLDocument(handle)
        ' Without a document the command is silently skipped. showUI is False, and Missing.Value
        ' passes no value argument.
        If Not pDoc Is Nothing Then
            pDoc.execCommand(command, False, Missing.Value)
        End If
    End Sub

End Class
End Namespace
