' Tests loading of extensions and OData calls. The constructor prepares the data: it starts the
' OData API and adds two system_extensions rows for "TestApplication", one live and one obsolete.
' It also copies this test assembly into the extensions folder, so ExtensionFactory can find
' SampleExtension by DLL name. Dispose deletes every row of that application, including the one
' the OData test posts, so each test starts from the same two rows.
Imports WeldaVan.Database
Imports WeldaVan.Extensibility
Imports WeldaVan.Models
Imports Xunit

''' <summary>A plug-in as the extension loader finds them: a BaseExtension in a DLL of the extensions folder.</summary>
Public Class SampleExtension
    Inherits BaseExtension

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetPluginVersion() As String
        Return "1.0"
    End Function

    Public Overrides Function GetPluginName() As String
        Return "Sample"
    End Function

    Public Overrides Function GetAssemblyName() As String
        ' This must match the file name the ExtensionTests constructor copies into the extensions
        ' folder ("WeldaVan.Tests.dll"), or the factory cannot load the DLL.
        Return "WeldaVan.Tests"
    End Function

    Public Overrides Function GetFriendlyName() As String
        Return "Sample extension"
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function
End Class

''' <summary>
''' Extensions: ExtensionFactory reads the application's plug-in list from the OData API
''' (SystemExtensions) and loads each plug-in DLL by name from the extensions folder.
''' </summary>
Public Class ExtensionTests
    Implements IDisposable

    ''' <summary>
    ''' TestApp.Create hands back the process-wide shared App, logged in to profile 1.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Both rows point at the same initialisation object; only the obsolete flag differs, so
        ' the count in the Initialise test shows that obsolete rows are skipped.
        _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, ?, ?, ?)", "TESTSAMPLE", "TestApplication", "WeldaVan.Tests.SampleExtension", 0)
        _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, ?, ?, ?)", "TESTOLD", "TestApplication", "WeldaVan.Tests.SampleExtension", 1)

        ' The folder may not exist yet; the copy overwrites an earlier one, so repeated runs do
        ' not fail.
        Dim folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(GetType(SampleExtension).Assembly.Location, IO.Path.Combine(folder, "WeldaVan.Tests.dll"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_extensions where applicationname = ?", "TestApplication")
    End Sub

    <Fact>
    Public Sub Initialise_LoadsTheApplicationsPluginsThatAreNotObsolete()
        Using factory As New ExtensionFactory("TestApplication", _app)
            ' Initialise returns 1 because only TESTSAMPLE is loaded; TESTOLD is obsolete.
            Assert.Equal(1, factory.Initialise())
            Dim extension As BaseExtension = factory.Extensions("TESTSAMPLE")
            Assert.Equal("Sample", extension.GetPluginName())
            ' GetExtension finds the entry regardless of case and returns the same instance held
            ' in Extensions.
            Assert.Same(extension, factory.GetExtension("testsample"))
        End Using
    End Sub

    <Fact>
    Public Sub ODataHelper_PostsPatchesAndReadsEntities()
        Dim created = _app.ODataHelper.PostRequest(Of SystemExtension)("SystemExtensions", New With {.ExtensionId = "TESTPOSTED", .ApplicationName = "TestApplication", .Description = "new", .Obsolete = 0})
        Assert.Equal("new", created.Description)

        ' The entity is addressed by its key, and only Description is sent; the returned entity
        ' shows the change.
        Dim patched = _app.ODataHelper.PatchRequest(Of SystemExtension)("SystemExtensions", "TESTPOSTED", New With {.Description = "changed"})
        Assert.Equal("changed", patched.Description)

        ' The filter goes through the API to the database, so the single match shows that the
        ' patch was stored.
        Dim read = _app.ODataHelper.GetRequest(Of SystemExtension)("SystemExtensions?$filter=ApplicationName eq 'TestApplication' and Description eq 'changed'")
        Assert.Equal("TESTPOSTED", read.Value.Single().ExtensionId)
    End Sub

    <Fact>
    Public Sub ODataHelper_GetSystemOption_CallsTheOptionFunction()
        _manager.ExecuteNonQuery("insert into dba.options (""option"", ""value"") values (?, ?)", "TestODataOption", "a.b#c")
        Try
            Assert.Equal("a.b#c", _app.ODataHelper.GetSystemOption("TestODataOption"))
            ' An unknown option gives an empty string rather than an exception, even when a
            ' company code is passed.
            Assert.Equal("", _app.ODataHelper.GetSystemOption("NoSuchOption", "UK"))
        Finally
            _manager.ExecuteNonQuery("delete from dba.options where ""option"" = ?", "TestODataOption")
        End Try
    End Sub
End Class
