Imports WeldaVan.Database

''' <summary>
''' The tests' Exchequer company: a data directory of the toolkit stand-in (its files written by each test), the
''' connection naming it, the operating company's modules mapped to it and the data system naming 011's extension,
''' which is registered and placed in the extensions folder as an installation does. The tests share its one data
''' directory, so they are one collection (run one at a time).
''' </summary>
Public Module ExchequerData
    Public Const Opco As String = "T11"
    Public Const ExtensionId As String = "WELDAVAN.INTEGRATION.EXCHEQUER.EXCHEQUERINTEGRATIONEXTENSION"
    Public ReadOnly DataDirectory As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Exchequer T11")

    ''' <summary>
    ''' 006 keeps the connection rows in its cache (PsSystem.GetConnectionName) until the cache's hashes are read
    ''' again, so the shared App reloads them once the rows are written, as its cache manager does when they change.
    ''' </summary>
    Public Sub EnsureCompany(manager As ConnectionManager)
        If IO.Directory.Exists(DataDirectory) Then IO.Directory.Delete(DataDirectory, True)
        IO.Directory.CreateDirectory(DataDirectory)
        manager.ExecuteNonQuery("insert into dba.system_dbsystem (systemcode, description, extensionid) values ('exchequer', 'Exchequer', 'WeldaVan.Integration.Exchequer.ExchequerIntegrationExtension') on conflict do nothing")
        manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('T11EXCH', ?, 'exchequer') on conflict (connection_name) do update set parameters = excluded.parameters, dbsystem = excluded.dbsystem", DataDirectory)
        ' The operating company's modules; the ledger detail screens take the operating company from the first
        ' letter of a ledger's id, so they are shown for company X.
        For Each company As String In {Opco, "X"}
            For Each moduleName As String In {"proditem", "sledger", "pledger", "sales_history", "purchase_history", "quotation_sop"}
                manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values (?, ?, 'T11EXCH') on conflict do nothing", moduleName, company)
            Next
        Next
        ' The company's options (read once per process as the connection rows are): the product import takes
        ' Exchequer's cost price as the product's cost, not its reorder price.
        manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) select 'Use Default Cost on Product Items', ?, '1' where not exists (select 1 from dba.options_homecurrency where option = 'Use Default Cost on Product Items' and opco_code = ?)", Opco, Opco)
        manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', 'WeldaVan.Integration.Exchequer.ExchequerIntegrationExtension', 0) on conflict do nothing", ExtensionId)
        Dim assembly = GetType(ExchequerIntegrationExtension).Assembly
        Dim folder As String = Extensibility.StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        IO.File.Copy(assembly.Location, IO.Path.Combine(folder, assembly.GetName().Name & ".dll"), True)
        App.SharedInstance.GetCacheManager().ReloadCache()
    End Sub

    ''' <summary>The rows of a query on the company (its one parameter), each row's values joined by "|".</summary>
    Public Function Rows(manager As ConnectionManager, sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using reader = manager.ExecuteReader(sql, Opco)
            While reader.Read()
                result.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        Return result
    End Function

    ''' <summary>Writes one of the company's Exchequer files (JSON, as the toolkit stand-in keeps them).</summary>
    Public Sub WriteFile(name As String, json As String)
        IO.File.WriteAllText(IO.Path.Combine(DataDirectory, name & ".json"), json.Replace("'", """"))
    End Sub
End Module
