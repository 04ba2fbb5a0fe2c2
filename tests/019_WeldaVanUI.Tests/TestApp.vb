Imports System.ServiceModel
Imports WeldaVan.BraberexClientService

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
                For attempt As Integer = 1 To 60
                    _host = New ServiceHost(New ProfileService())
                    _host.AddServiceEndpoint(GetType(IProfileHandler), WeldaVan.Database.Utility.CreateProfileHandlerBinding(), WeldaVan.Database.Utility.ProfileHandlerAddress)
                    Try
                        _host.Open()
                        Exit For
                    Catch ex As Exception When attempt < 60
                        _host.Abort()
                        Threading.Thread.Sleep(1000)
                    End Try
                Next
            End If
        End SyncLock
        Dim app As App = App.SharedInstance
        app.SetProfile("1")
        app.SetUserID("dba")
        app.SetPassword("sql")
        Return app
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
