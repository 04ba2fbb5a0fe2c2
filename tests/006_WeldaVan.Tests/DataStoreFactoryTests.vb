' Exercises DataStoreFactory against dba.system_increments. Each test inserts rows whose names
' carry this instance's random token, builds an updatable DataStore filtered on that token, and
' checks what Retrieve, edits and Save do in the database. Dispose deletes every row whose name
' contains the token anywhere, so rows where it is a prefix and rows where it is a suffix are both
' removed.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports Xunit

''' <summary>
''' DataStoreFactory builds an updatable DataStore for a table from the database catalog
''' (columns, key columns, defaults: DataWindowResources.SQL_GET_COLUMNS_BY_TABLENAME).
''' </summary>
Public Class DataStoreFactoryTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    ''' <summary>
    ''' The token is "tf" plus 20 hex digits, 22 characters in all, so this instance's rows cannot
    ''' clash with rows of other tests or other runs.
    ''' </summary>
    Private ReadOnly _name As String = "tf" & Guid.NewGuid().ToString("N").Substring(0, 20)

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_increments where incrementname like ?", "%" & _name & "%")
    End Sub

    <Fact>
    Public Sub GetUpdateableReport_RetrievesEditsAndSavesTheTablesRows()
        _manager.ExecuteNonQuery("insert into dba.system_increments (incrementname, lastvalue) values (?, ?)", _name & ".a", 5)
        Using factory As New DataStoreFactory(_app)
            ' The key columns are read from the catalog; for system_increments the only key is
            ' incrementname.
            Assert.Equal({"incrementname"}, factory.GetKeyColumns("system_increments"))

            ' The where clause matches every name that begins with the token, so only the row
            ' inserted above comes back.
            Using ds As DataStore = factory.GetUpdateableReport("system_increments", New WhereClause("system_increments.incrementname like '" & _name & "%'"))
                Assert.Equal(1, ds.Retrieve())
                ' Columns in the DataStore are named table_column, and GetItem gives text, so a
                ' lastvalue of 5 reads as "5".
                Assert.Equal("5", ds.GetItem(1, "system_increments_lastvalue"))
                ds.SetItem(1, "system_increments_lastvalue", "6")
                Dim row As Integer = ds.InsertRow(0)
                ds.SetItem(row, "system_increments_incrementname", _name & ".b")
                ' A single Save writes both changes: the update of the existing row from 5 to 6
                ' and the insert of the row named token.b.
                ds.Save()
            End Using
        End Using

        Assert.Equal(6, CInt(_manager.ExecuteScalar("select lastvalue from dba.system_increments where incrementname = ?", _name & ".a")))
        ' The new row takes the column's default from the catalog.
        Assert.Equal(0, CInt(_manager.ExecuteScalar("select lastvalue from dba.system_increments where incrementname = ?", _name & ".b")))
    End Sub

    <Fact>
    Public Sub StartsWithCriterion_RetrievesTheRowsWhoseValueBeginsWithTheText()
        ' The quick search's company criterion (019 BasicReportSearchType): column StartsWith a raw string.
        _manager.ExecuteNonQuery("insert into dba.system_increments (incrementname, lastvalue) values (?, ?)", _name & ".a", 1)
        ' This name contains the token but does not begin with it, so the StartsWith criterion
        ' must leave it out; Dispose still deletes it because its pattern is %token%.
        _manager.ExecuteNonQuery("insert into dba.system_increments (incrementname, lastvalue) values (?, ?)", "x" & _name, 2)
        Using factory As New DataStoreFactory(_app)
            ' Of the two inserted rows, only token.a begins with the token, so Retrieve returns
            ' one row.
            Using ds As DataStore = factory.GetUpdateableReport("system_increments", New WhereClause("system_increments.incrementname", CriteriaMatchType.StartsWith, New WhereClause(_name, True)))
                Assert.Equal(1, ds.Retrieve())
                Assert.Equal(_name & ".a", ds.GetItem(1, "system_increments_incrementname"))
            End Using
        End Using
    End Sub
End Class
