' Shows a web notepad page for one CRM object inside a native host window given by handle.
' MountBrowser creates or reuses one WebBrowser and hands the host handle to a
' CrmDotNetNativeFrame, whose Resized event is handled by _crmFrame_Resized. It then navigates to
' the address built by GetNotepadURL and reparents the browser into the host with the Win32
' SetParent. Both fields are Shared, so every instance drives the same browser and frame, and
' mounting again moves that browser to the new host.
Imports System.Runtime.InteropServices
Imports WeldaVan.UI
Imports WeldaVan.App
Imports WeldaVan.Configuration
Imports WeldaVan.UI.Forms

<ComClass(HTMLNotepadWindow.ClassId, HTMLNotepadWindow.InterfaceId, HTMLNotepadWindow.EventsId)>
Public Class HTMLNotepadWindow

#Region "COM GUIDs"
    Public Const ClassId As String = "9710d7d5-e892-4401-9843-8f83ff1ee2d0"
    Public Const InterfaceId As String = "079601d6-4b34-4b2a-a253-3e522d432cf5"
    Public Const EventsId As String = "b22a21f2-fece-4f39-83cc-ca4229ef4b55"
#End Region

    ''' <summary>
    ''' Log name under which failures to build the notepad address are written.
    ''' </summary>
    Const NOTEPAD_HTML_LOG As String = "crm_html_notepad"

    Private Shared WithEvents _crmFrame As CrmDotNetNativeFrame
    Private Shared _browser As WebBrowser

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub MountBrowserInHostWindow(ByVal handle As IntPtr, ByVal objectId As String, ByVal objectType As String)
        If _browser Is Nothing Then
            _browser = New WebBrowser()
        End If

        ' Detaches the previous frame from its host before a new frame takes the new handle.
        If _crmFrame IsNot Nothing Then _crmFrame.ReleaseHandle()

        _crmFrame = New CrmDotNetNativeFrame()
        _crmFrame.AssignHandle(handle)

        ' Navigation starts before the browser is reparented and sized.
        _browser.Navigate(GetNotepadURL(objectId, objectType))

        ' Makes the browser a Win32 child of the host so it draws inside it; the returned previous
        ' parent is ignored.
        SetParent(_browser.Handle, handle)

        ' Sets the first size from the host's bounds; later size changes arrive through the
        ' Resized handler.
        _browser.Size = _crmFrame.GetBounds().Size

    End Sub
    ''' <summary>
    ''' COM entry point that takes the host handle as a 32-bit integer and widens it to IntPtr. Any
    ''' exception is shown to the user as its full text and is not passed back to the caller.
    ''' </summary>
    Public Sub MountBrowser(ByVal handle As Int32, ByVal objectId As String, ByVal objectType As String)
        Try
            MountBrowserInHostWindow(CType(handle, IntPtr), objectId, objectType)
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Private Function GetNotepadURL(ByVal objectId As String, ByVal objectType As String) As String
        ' If any step below throws, the error is logged and this blank page is what gets returned.
        Dim url As String = "about:blank"
        Dim domain As String

        Try
            Dim instanceEnv = ""
            Dim profileId As String

            Dim at As String
            Dim usr As String
            Dim ctno As String
            Dim name As String
            Dim crmdel As String
            Dim crmadm As String

            Dim PSHelperWebVersion As String = ""

            Using loConn As WeldaVan.Database.ConnectionManager = SharedInstance.GetConnectionFactory.GetConnectionManager()
                ' The database's web UI version becomes a path segment of the page address, so the
                ' page served matches that version.
                PSHelperWebVersion = loConn.ExecuteScalar("select dba.db_webui_version()")
            End Using

            ' Development is checked before QA, and every other installation is treated as Live;
            ' instanceEnv is sent as the env parameter.
            If SharedInstance.GetInstallation.IsDevelopmentEnvironment Then
                domain = $"https://dev-assets.example/crm/{PSHelperWebVersion}/notepad/index.html"
                instanceEnv = "dev"
            ElseIf SharedInstance.GetInstallation.IsQaEnvironment Then
                domain = $"https://qa-assets.example/crm/{PSHelperWebVersion}/notepad/index.html"
                instanceEnv = "QA"
            Else
                domain = $"https://live-assets.example/crm/{PSHelperWebVersion}/notepad/index.html"
                instanceEnv = "Live"
            End If

            profileId = SharedInstance.GetProfile()

            at = SharedInstance.AccessToken

            usr = SharedInstance.GetCurrentUser.GetItem(1, "user_usercode")
            ctno = SharedInstance.GetCurrentUser.GetItem(1, "user_contno")

            name = SharedInstance.GetCurrentUser.GetItem(1, "user_username")

            ' Role results go into the query as their string form and are not escaped.
            crmdel = SharedInstance.HasRole("crm_delete")
            crmadm = SharedInstance.HasRole("crm_administrator")

            ' Access token, user and profile go in the query, and object type and id go in the
            ' fragment after #. For example, objectType "contact" and objectId "42" end the URL
            ' with #objecttype=contact&objectid=42. Each Nothing value becomes an empty string
            ' before escaping.
            url = String.Format("{0}?env={1}&at={2}&usr={3}&ctno={4}&name={5}&crmdel={6}&crmadm={7}&prof={8}&crm=true#objecttype={9}&objectid={10}", domain, instanceEnv, Uri.EscapeDataString(If(at, "")), Uri.EscapeDataString(If(usr, "")), Uri.EscapeDataString(If(ctno, "")), Uri.EscapeDataString(If(name, "")), crmdel, crmadm, Uri.EscapeDataString(If(profileId, "")), Uri.EscapeDataString(If(objectType, "")), Uri.EscapeDataString(If(objectId, "")))
        Catch e As Exception
            SharedInstance.GetLogger().WriteLine("Failed generate notepad URL: " + e.ToString(), NOTEPAD_HTML_LOG)
        End Try

        Return url
    End Function

    ''' <summary>
    ''' Keeps the browser the size of the host window. _browser is always set here, because
    ''' MountBrowserInHostWindow creates it before assigning _crmFrame.
    ''' </summary>
    Private Shared Sub _crmFrame_Resized(ByVal sender As Object, ByVal e As ContentsResizedEventArgs) Handles _crmFrame.Resized
        _browser.Size = e.NewRectangle.Size
    End Sub
End Class
