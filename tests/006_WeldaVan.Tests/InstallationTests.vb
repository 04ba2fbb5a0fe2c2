Imports Xunit

''' <summary>
''' Installation paths and profile settings: the profile folders an App uses sit under the
''' installation's BaseDataPath and are created on first use; settings are kept per user in
''' dba.system_usersettings and read through the cached d_cache_usersetting.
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

    <Fact>
    Public Sub ProfileSettings_AreSavedForTheUserAndReadBack()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager = app.GetConnectionFactory().GetConnectionManager()
        Try
            Using profile As New AppProfile(app)
                Assert.Equal("unset", profile.GetProfileSetting("TestSection", "TestSetting", "unset"))
                profile.SetProfileSetting("TestSection", "TestSetting", "1")
                Assert.Equal("1", profile.GetProfileSetting("testsection", "testsetting", "unset"))
            End Using
            Assert.Equal("1", manager.ExecuteScalar("select settingvalue from dba.system_usersettings where publisher = '%' and usercode = ? and sectionname = ?", "dba", "TestSection"))
        Finally
            manager.ExecuteNonQuery("delete from dba.system_usersettings where sectionname = ?", "TestSection")
        End Try
    End Sub
End Class
