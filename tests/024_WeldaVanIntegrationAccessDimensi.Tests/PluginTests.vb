Imports WeldaVan.Database
Imports WeldaVan.Extensibility

''' <summary>
''' What the accounting plug-ins' tests share: an import item run as a schedule runs it, and the items an extension
''' registered and loaded by name (006's loader) offers.
''' </summary>
Public Module PluginTests
    Public Function RunImport(item As Import.ImportItem) As List(Of String)
        Dim errors As New List(Of String)
        item.Initialise()
        AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
        item.Start()
        Return errors
    End Function

    ''' <summary>An import item run as a schedule runs each of its items: PreStart, Start, PostFinish (its finish).</summary>
    Public Function RunScheduled(item As Import.ImportItem) As List(Of String)
        Dim errors As New List(Of String)
        item.Initialise()
        AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
        item.PreStart()
        item.Start()
        item.PostFinish()
        Return errors
    End Function

    Public Function OfferedItems(app As App, extensionId As String, initialisationObject As String, assembly As Reflection.Assembly) As List(Of BatchIntegrationItem)
        app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', ?, 0)", extensionId, initialisationObject)
        Dim folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(assembly.Location, IO.Path.Combine(folder, assembly.GetName().Name & ".dll"), True)
        Using factory As New ExtensionFactory("Integration:IntegrationExtension", app)
            factory.Initialise()
            Return DirectCast(factory.GetExtension(extensionId), Integration.IntegrationExtension).GetAvailableBatchItems()
        End Using
    End Function
End Module
