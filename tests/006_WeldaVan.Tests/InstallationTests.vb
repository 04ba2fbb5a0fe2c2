Imports Xunit

''' <summary>
''' Installation paths: the profile folders an App uses sit under the installation's BaseDataPath
''' and are created on first use.
''' </summary>
Public Class InstallationTests

    <Fact>
    Public Sub AppProfile_GivesAndCreatesTheProfileFoldersUnderBaseDataPath()
        Dim baseDataPath As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "BaseDataPath", ""))
        Using profile As New AppProfile(TestApp.Create())
            Dim cachePath As String = profile.GetAppKeywordData("ProfileCachePath")
            Assert.StartsWith(baseDataPath, cachePath)
            Assert.Contains("Profiles", cachePath)
            Assert.True(IO.Directory.Exists(cachePath))
            Assert.True(IO.Directory.Exists(profile.GetAppKeywordData("profilereportspath")))

            Assert.Throws(Of ArgumentException)(Function() profile.GetAppKeywordData("NoSuchKeyword"))
        End Using
    End Sub
End Class
