Imports WeldaVan.Database

''' <summary>
''' The tests' Opera company O95: its connection (data system operaii, rows/103_opera.sql) names the ODBC data source of
''' the stand-in's schema opera as its data path, and the company's modules are mapped to it. Made once and kept: 006
''' caches the connection rows for the process. The connection's extension is loaded by name from the extensions
''' folder, as the CRM loads it.
''' </summary>
Public Module OperaData
    Public Const Opco As String = "O95"

    Public Sub EnsureOperaConnection(manager As ConnectionManager)
        manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('O95OPERA', 'sourcedb=WeldaVanCRM;', 'operaii') on conflict do nothing")
        manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('proditem', 'O95', 'O95OPERA'), ('sledger', 'O95', 'O95OPERA'), ('pledger', 'O95', 'O95OPERA'), ('sales_history', 'O95', 'O95OPERA'), ('purchase_history', 'O95', 'O95OPERA') on conflict do nothing")
        ' A second connection of the company (its order processing) whose data path names no data source.
        manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('O95NODATA', 'sourcedb=NoSuchOperaData;', 'operaii') on conflict do nothing")
        manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('quotation_sop', 'O95', 'O95NODATA') on conflict do nothing")
        Dim folder As String = Extensibility.StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        Dim plugin As Reflection.Assembly = GetType(Opera.OperaIntegrationExtension).Assembly
        IO.File.Copy(plugin.Location, IO.Path.Combine(folder, plugin.GetName().Name & ".dll"), True)
    End Sub

    ''' <summary>The rows of a query on the company (its one parameter), each row's values joined by a space and
    ''' decimals without trailing zeros.</summary>
    Public Function Rows(manager As ConnectionManager, sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using reader = manager.ExecuteReader(sql, Opco)
            While reader.Read()
                result.Add(String.Join(" ", Enumerable.Range(0, reader.FieldCount).Select(Function(i) If(TypeOf reader.GetValue(i) Is Decimal, CDec(reader.GetValue(i)).ToString("0.##"), reader.GetValue(i).ToString()))))
            End While
        End Using
        Return result
    End Function

    ''' <summary>An Opera item of the module its extension gives it, for the company, run as a schedule runs it (the
    ''' licence check behind it); the errors it raised.</summary>
    Public Function RunItem(item As Opera.OperaImportItem, connectionModule As ConnectionModule) As List(Of String)
        item.OperatingCompany = Opco
        item.ConnectionModule = connectionModule
        Return RunScheduled(item)
    End Function
End Module
