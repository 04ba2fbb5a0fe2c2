Imports System.Reflection
Imports Sybase.PowerBuilder

''' <summary>
''' The shared App initialised through the version-specific API (026), for the jobs that need a
''' logged-in API (caches, system options, messages). The add-in register check stays in force:
''' the tests register their own add-in as an administrator would (a row of
''' dba.system_comaddinregister) and log in with the ids 026's own register object encrypts for it.
''' </summary>
Public Module XmlApiSession
    Public Const DeveloperId As String = "TESTDEVELOPER006"
    Public Const AddinId As String = "TESTADDIN006"
    Private _initialised As Boolean

    Private Function Encrypted(method As String, id As String) As String
        Dim asm As Assembly = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaVan Shared", "XML API", "Version Specific", "Current", "WeldaVan.VersionSpecific.dll"))
        Dim appType As Type = asm.GetType("c__dotnetxmlapi")
        appType.GetMethod("InitAssembly").Invoke(Nothing, Nothing)
        Try
            Dim register As Object = PBSessionBase.GetCurrentSession().CreateInstance(asm.GetType("c__n_internal_addinregister"), True)
            Return CType(register.GetType().GetMethod(method, {GetType(PBString)}).Invoke(register, {New PBString(id)}), PBString)
        Finally
            appType.GetMethod("RestoreOldSession").Invoke(Nothing, Nothing)
        End Try
    End Function

    Public Function Initialised() As App
        Dim app As App = TestApp.Create()
        SyncLock GetType(XmlApiSession)
            If Not _initialised Then
                app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("insert into dba.system_comaddinregister (developerid, addinid, description) values (?, ?, 'tests of 006') on conflict do nothing", DeveloperId, AddinId)
                app.SetDeveloperID(Encrypted("encryptdeveloperid", DeveloperId))
                app.SetApplicationID(Encrypted("encryptaddinid", AddinId))
                Dim rc As Integer = app.Initialise()
                If rc <> 1 Then Throw New InvalidOperationException("Initialise returned " & rc & ": " & If(app.GetLastException()?.ToString(), ""))
                _initialised = True
            End If
        End SyncLock
        Return app
    End Function
End Module
