' Tests system options, the XML API option update, the licensed-module check and the operating
' company list through the PsSystem object of the shared App. Each test inserts the rows it needs
' and deletes them in Finally. Dispose disposes the shared App after every test.
Imports WeldaVan.Database
Imports Xunit

''' <summary>
''' System options and the licensed-module check, read through cached DataWindows whose
''' definitions come from dba.system_reportdefs.
''' </summary>
Public Class SystemTests
    Implements IDisposable

    ''' <summary>
    ''' TestApp.Create returns App.SharedInstance, so the Dispose below disposes the shared instance
    ''' after each test.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()

    Public Sub Dispose() Implements IDisposable.Dispose
        _app.Dispose()
    End Sub

    <Fact>
    Public Sub GetSystemOption_PrefersTheOperatingCompanysValue()
        ' This test uses the logged-in session rather than _app, since the option reads run
        ' through it.
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        manager.ExecuteNonQuery("insert into dba.options (""option"", ""value"") values (?, ?)", "TestOption", "general")
        manager.ExecuteNonQuery("insert into dba.options_homecurrency (""option"", opco_code, ""value"") values (?, ?, ?)", "TestOption", "UK", "uk only")
        Try
            ' The option name is matched regardless of case, and a row for the company in
            ' options_homecurrency wins over the general one.
            Assert.Equal("uk only", app.GetPsSystem().GetSystemOption("testoption", "UK"))
            ' With no FR row, the general value from dba.options is returned.
            Assert.Equal("general", app.GetPsSystem().GetSystemOption("TestOption", "FR"))
            Assert.Equal("", app.GetPsSystem().GetSystemOption("NoSuchOption", "UK"))
        Finally
            manager.ExecuteNonQuery("delete from dba.options_homecurrency where ""option"" = ?", "TestOption")
            manager.ExecuteNonQuery("delete from dba.options where ""option"" = ?", "TestOption")
        End Try
    End Sub

    <Fact>
    Public Sub SetXmlApiOption_UpdatesTheStoredOptionValue()
        Dim manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
        ' The upsert gives the row the value 'old' whether or not an earlier run left it behind.
        manager.ExecuteNonQuery("insert into dba.xmlapioptions (xmlapioption, optionvalue) values ('test006', 'old') on conflict (xmlapioption) do update set optionvalue = 'old'")
        Try
            ' SetXmlApiOption returns 1 when the value is stored, as the query below confirms.
            Assert.Equal(1, _app.GetPsSystem().SetXmlApiOption("test006", "new"))
            Assert.Equal("new", manager.ExecuteScalar("select optionvalue from dba.xmlapioptions where xmlapioption = 'test006'"))
        Finally
            manager.ExecuteNonQuery("delete from dba.xmlapioptions where xmlapioption = 'test006'")
        End Try
    End Sub

    <Fact>
    Public Sub IsModuleLicensed_IsFalseWithoutALicensedModuleRow()
        Assert.False(_app.GetPsSystem().IsModuleLicensed(PscrmModules.CampaignManager))
        ' The module can be named by enum value or by its text name; both give False with no
        ' licensed row.
        Assert.False(_app.GetPsSystem().IsModuleLicensed("campaign_manager"))
    End Sub

    <Fact>
    Public Sub GetOperatingCompanies_ReadsTheOpcoList()
        Dim companies = _app.GetPsSystem().GetOperatingCompanies()
        Assert.Contains(companies, Function(c) c.Code = "UK" AndAlso c.Description = "WeldaVan UK")
    End Sub
End Class
