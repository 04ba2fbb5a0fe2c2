' Runs a warehouse import from a CSV file, with one DataWindow serving as both source and target
' report. ImportRow copies the file's Code and Name columns, read by header name, into the source
' row. The test seeds NORTH and OLD for T15, then imports a file holding NORTH with a quoted comma
' name and a new SOUTH. The expected rows show NORTH renamed, SOUTH added and OLD, absent from the
' file, gone. The temp file comes from GetTempFileName and is deleted in Dispose.
Imports WeldaVan.Database

''' <summary>
''' A file import as an integration writes one on 015's SeperatedValuesImportItem: the rows of a CSV file
''' (read by 015's SeparatedValuesReader) are the source, compared by key with the CRM's warehouses.
''' </summary>
Public Class WarehouseFileImportItem
    Inherits SeperatedValuesImportItem

    Private ReadOnly _path As String

    Public Sub New(app As App, path As String)
        MyBase.New(app)
        _path = path
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Warehouses (file)"
    End Function

    Protected Overrides Function GetNewSeperatedValuesReader() As SeparatedValuesReader
        Return New SeparatedValuesReader(AppObject, _path)
    End Function

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Return New DataWindow.DataStore("d_import_warehouse_prospect", AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Return New DataWindow.DataStore("d_import_warehouse_prospect", AppObject)
    End Function

    Protected Overrides Sub ImportRow(ai_sourceRow As Integer)
        ' SourceReader is indexed by the header names in the CSV's first line, for the record that
        ' matches ai_sourceRow.
        SourceReport.SetItem(ai_sourceRow, "warehouse_warehousecode", SourceReader("Code"))
        SourceReport.SetItem(ai_sourceRow, "warehouse_warehousename", SourceReader("Name"))
    End Sub
End Class

Public Class SeparatedValuesImportTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager
    ''' <summary>
    ''' GetTempFileName already creates the empty file; the tests overwrite it.
    ''' </summary>
    Private ReadOnly _file As String = IO.Path.GetTempFileName()

    Public Sub New()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Dispose()
        _manager.ExecuteNonQuery("insert into dba.warehouse (opco, warehousecode, warehousename, cataloguecode) values ('T15', 'NORTH', 'North', 'SYSTEM'), ('T15', 'OLD', 'Old depot', 'SYSTEM')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.warehouse where opco = 'T15'")
        IO.File.Delete(_file)
    End Sub

    <Fact>
    Public Sub CsvFile_IsImportedIntoTheCrmTableByKey()
        ' The quoted field "North, Leeds" holds a comma and must be read as one value.
        IO.File.WriteAllText(_file, "Code,Name" & vbCrLf & "NORTH,""North, Leeds""" & vbCrLf & "SOUTH,South" & vbCrLf)
        Dim errors As New List(Of String)
        Using item As New WarehouseFileImportItem(_app, _file) With {.OperatingCompany = "T15"}
            item.Initialise()
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Start()
        End Using
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))

        Dim rows As New List(Of String)
        Using reader = _manager.ExecuteReader("select warehousecode, warehousename from dba.warehouse where opco = 'T15' order by warehousecode")
            While reader.Read()
                rows.Add(reader.GetString(0) & "=" & reader.GetString(1))
            End While
        End Using
        Assert.Equal({"NORTH=North, Leeds", "SOUTH=South"}, rows)
    End Sub

    <Fact>
    Public Sub EmptyCsvFile_HasNoRows()
        IO.File.WriteAllText(_file, "")
        Using reader As New SeparatedValuesReader(_app, _file)
            ' An empty file has no header and no records, so the first Read gives False.
            Assert.False(reader.Read())
        End Using
    End Sub
End Class
