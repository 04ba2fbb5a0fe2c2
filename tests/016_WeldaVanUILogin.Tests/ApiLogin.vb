Imports System.Data.Odbc
Imports System.Reflection
Imports Sybase.PowerBuilder

''' <summary>
''' The ids a program logs in to the API with. The add-in register check of 026 stays in force: the tests
''' register their own add-in as an administrator would (a row of dba.system_comaddinregister) and use the ids
''' that 026's own register object encrypts for it, as 026's tests do.
''' </summary>
Public Module ApiLogin
    Public Const DeveloperIdPlain As String = "TESTDEVELOPER016"
    Public Const AddinIdPlain As String = "TESTADDIN016"

    Public Function DeveloperId() As String
        Register()
        Return Encrypted("encryptdeveloperid", DeveloperIdPlain)
    End Function

    Public Function AppId() As String
        Register()
        Return Encrypted("encryptaddinid", AddinIdPlain)
    End Function

    Private Sub Register()
        Using c As New OdbcConnection("DSN=WeldaVanCRM;UID=dba;PWD=sql")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = "insert into dba.system_comaddinregister (developerid, addinid, description) values (?, ?, 'tests of 016') on conflict do nothing"
                cmd.Parameters.Add(New OdbcParameter With {.Value = DeveloperIdPlain})
                cmd.Parameters.Add(New OdbcParameter With {.Value = AddinIdPlain})
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function Encrypted(method As String, id As String) As String
        Dim asm = VersionSpecificAssembly()
        Dim appType = asm.GetType("c__dotnetxmlapi")
        appType.GetMethod("InitAssembly").Invoke(Nothing, Nothing)
        Try
            Dim register = PBSessionBase.GetCurrentSession().CreateInstance(asm.GetType("c__n_internal_addinregister"), True)
            Return register.GetType().GetMethod(method, {GetType(PBString)}).Invoke(register, {New PBString(id)}).ToString()
        Finally
            appType.GetMethod("RestoreOldSession").Invoke(Nothing, Nothing)
        End Try
    End Function

    Private Function VersionSpecificAssembly() As Assembly
        For Each a In AppDomain.CurrentDomain.GetAssemblies()
            If a.GetName().Name = "WeldaVan.VersionSpecific" Then Return a
        Next
        Return Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaVan Shared", "XML API", "Version Specific", "Current", "WeldaVan.VersionSpecific.dll"))
    End Function
End Module
