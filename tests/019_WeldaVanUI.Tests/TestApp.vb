Imports System.ServiceModel
Imports WeldaVan.BraberexClientService

' The tests show forms and dialogs: Mono's Windows Forms runs them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The shared App logged in to profile 1 as dba against the CRM database (database/setup), with
''' the profile service (029) played on 006's address, as the UI finds them in the CRM.
''' </summary>
Public Module TestApp
    Private ReadOnly _lock As New Object
    Private _host As ServiceHost

    Public Function Create() As App
        SyncLock _lock
            If _host Is Nothing Then
                _host = New ServiceHost(New ProfileService())
                _host.AddServiceEndpoint(GetType(IProfileHandler), WeldaVan.Database.Utility.CreateProfileHandlerBinding(), WeldaVan.Database.Utility.ProfileHandlerAddress)
                Try
                    _host.Open()
                Catch ex As Exception
                    ' The address is taken: a profile service (029, or another test run's) already
                    ' answers there, and the tests use it.
                    _host.Abort()
                End Try
            End If
        End SyncLock
        Dim app As App = App.SharedInstance
        app.SetProfile("1")
        app.SetUserID("dba")
        app.SetPassword("sql")
        Return app
    End Function

    Private _initialised As Boolean

    ''' <summary>
    ''' The App logged in through the version-specific API (026), as the CRM is when its screens
    ''' open (caches, user, options). The add-in register check stays in force: the tests register
    ''' their own add-in (a row of dba.system_comaddinregister) and log in with the ids 026's own
    ''' register object encrypts for it.
    ''' </summary>
    Public Function LoggedIn() As App
        Dim app As App = Create()
        SyncLock _lock
            If Not _initialised Then
                app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("insert into dba.system_comaddinregister (developerid, addinid, description) values ('TESTDEVELOPER019', 'TESTADDIN019', 'tests of 019') on conflict do nothing")
                app.SetDeveloperID(Encrypted("encryptdeveloperid", "TESTDEVELOPER019"))
                app.SetApplicationID(Encrypted("encryptaddinid", "TESTADDIN019"))
                Dim rc As Integer = app.Initialise()
                If rc <> 1 Then Throw New InvalidOperationException("Initialise returned " & rc & ": " & If(app.GetLastException()?.ToString(), ""))
                _initialised = True
            End If
        End SyncLock
        Return app
    End Function

    Private Function Encrypted(method As String, id As String) As String
        Dim asm = Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaVan Shared", "XML API", "Version Specific", "Current", "WeldaVan.VersionSpecific.dll"))
        Dim appType As Type = asm.GetType("c__dotnetxmlapi")
        appType.GetMethod("InitAssembly").Invoke(Nothing, Nothing)
        Try
            Dim register As Object = Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(asm.GetType("c__n_internal_addinregister"), True)
            Return CType(register.GetType().GetMethod(method, {GetType(Sybase.PowerBuilder.PBString)}).Invoke(register, {New Sybase.PowerBuilder.PBString(id)}), Sybase.PowerBuilder.PBString)
        Finally
            appType.GetMethod("RestoreOldSession").Invoke(Nothing, Nothing)
        End Try
    End Function

    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>
    ''' Error dialogs (ExceptionManager's CriticalErrorForm, message boxes) that open while a test
    ''' runs: they are closed at once, and their texts are kept for the test to check.
    ''' </summary>
    Public ReadOnly UnexpectedDialogs As New Concurrent.ConcurrentQueue(Of String)
    Private _watch As Threading.Timer

    Public Sub WatchDialogs()
        If _watch IsNot Nothing Then Return
        _watch = New Threading.Timer(Sub()
                                         Try
                                             For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                 If Not form.IsHandleCreated OrElse Not (TypeOf form Is ErrorHandler.CriticalErrorForm OrElse form.GetType().Name.Contains("MessageBox")) Then Continue For
                                                 Dim texts = form.Text & ": " & String.Join(" | ", AllTexts(form))
                                                 UnexpectedDialogs.Enqueue(texts)
                                                 form.BeginInvoke(New Action(AddressOf form.Close))
                                             Next
                                         Catch ex As Exception
                                         End Try
                                     End Sub, Nothing, 500, 500)
    End Sub

    ''' <summary>Fails with the text of every error dialog that opened since the last check.</summary>
    Public Sub AssertNoErrorDialogs()
        Dim texts As New List(Of String)
        Dim text As String = Nothing
        While UnexpectedDialogs.TryDequeue(text)
            texts.Add(text)
        End While
        Assert.True(texts.Count = 0, String.Join(vbLf, texts))
    End Sub

    Private Function AllTexts(parent As Control) As IEnumerable(Of String)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c.Text}.Concat(AllTexts(c))).Where(Function(t) Not String.IsNullOrEmpty(t))
    End Function

    ''' <summary>
    ''' Shows a dialog modally, and once it is shown runs the user's part (fill in, pick) and
    ''' clicks the named button; returns the dialog's result.
    ''' </summary>
    Public Function ShowDialogAndClick(dialog As Form, buttonName As String, Optional userPart As Action = Nothing) As DialogResult
        AddHandler dialog.Shown, Sub()
                                     dialog.BeginInvoke(New Action(Sub()
                                                                       userPart?.Invoke()
                                                                       Find(Of System.Windows.Forms.Button)(dialog, buttonName).PerformClick()
                                                                   End Sub))
                                 End Sub
        Return dialog.ShowDialog()
    End Function

    ''' <summary>Lets the form's queued messages (BeginInvoke, Load) run.</summary>
    Public Sub Pump()
        For i = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub
End Module

''' <summary>The profile service's answer for profile 1: the connection string of DSN WeldaVanCRM.</summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class ProfileService
    Implements IProfileHandler

    Public Function GetConnectionString(profileId As Integer, publisher As String, username As String, password As String, connectionType As String) As String Implements IProfileHandler.GetConnectionString
        If profileId <> 1 Then Return ""
        If connectionType = "powerbuilder" Then Return "ConnectString='DSN=WeldaVanCRM;UID=dba;PWD=sql'"
        Return "DSN=WeldaVanCRM;UID=dba;PWD=sql"
    End Function

    Public Function GetContactProfiles(contno As Integer, cwskey As String, profileid As Integer?) As ProfileConfiguration Implements IProfileHandler.GetContactProfiles
        Throw New NotSupportedException()
    End Function

    Public Sub ReloadProfilesFromWeb() Implements IProfileHandler.ReloadProfilesFromWeb
    End Sub

    Public Sub InitialiseStunnelConfig() Implements IProfileHandler.InitialiseStunnelConfig
    End Sub

    Public Sub UpdateStunnelConfig() Implements IProfileHandler.UpdateStunnelConfig
    End Sub

    Public Function Ping(profile As Integer, database As BraberexClientService.Database, force As Boolean) As PingResult Implements IProfileHandler.Ping
        Throw New NotSupportedException()
    End Function

    Public Sub ClearPingCache() Implements IProfileHandler.ClearPingCache
    End Sub

    Public Sub InstallPlugins() Implements IProfileHandler.InstallPlugins
    End Sub

    Public Function GetInsiderFeatures() As Dictionary(Of String, String) Implements IProfileHandler.GetInsiderFeatures
        Return New Dictionary(Of String, String)
    End Function
End Class
