' Checks that the problem type and analysis matrix list, and the relationship detail object,
' retrieve rows the tests seed themselves. The matrix test fills ten level tables with the codes
' T28L1 to T28L10, links them in one matrix row and adds a second row under T28OTHER. For each
' level it sets the level, adds filter SQL built from the codes chosen above it, retrieves, and
' expects just that level's code and description. Inserts use on conflict do nothing, so leftovers
' of an aborted run don't stop them, and each Finally deletes the rows.
Imports WeldaVan.Database
Imports Xunit

''' <summary>
''' The problem type / analysis matrix list (d_list_probtype*, d_list_probanalysis*) and the relationship detail
''' (d_detail_relationship) retrieve through 006's XML API objects, on rows of the tests' own (codes 'T28...', ids 8201-8202).
''' </summary>
Public Class XmlApiMatrixTests
    <Fact>
    Public Sub ProbTypeMatrixList_ListsEachLevelsCodesOfTheMatrixRowsTheChosenLevelsAllow_AndFindsTheNextLevel()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        ' The three arrays run in parallel: index i gives the table, code column and description
        ' column of level i + 1, so levels 1 to 5 are the problem type tables and 6 to 10 the
        ' analysis tables.
        Dim tables = {"probtype", "probtype2", "probtype3", "probtype4", "probtype5", "probanal1", "probanal2", "probanal3", "probanal4", "probanal5"}
        Dim codeColumns = {"probtypecd", "probtypecd2", "probtypecd3", "probtypecd4", "probtypecd5", "analysiscd", "analysiscd2", "analysiscd3", "analysiscd4", "analysiscd5"}
        Dim descColumns = {"typedesc", "typedesc2", "typedesc3", "typedesc4", "typedesc5", "analysisdesc", "analysisdesc2", "analysisdesc3", "analysisdesc4", "analysisdesc5"}
        ' One full matrix row T28L1 .. T28L10, and a second row under another top type (not on the extranet) that
        ' reaches only level 2: its level-2 code must not show under T28L1.
        Dim codes = Enumerable.Range(1, 10).Select(Function(level) "T28L" & level).ToArray()
        Try
            For i = 0 To 9
                ' For i = 5 this inserts T28L6 with 'Level 6' into probanal1; that description is
                ' what each level's retrieve checks.
                manager.ExecuteNonQuery("insert into dba." & tables(i) & " (" & codeColumns(i) & ", " & descColumns(i) & ") values (?, ?) on conflict do nothing", codes(i), "Level " & (i + 1))
            Next
            manager.ExecuteNonQuery("update dba.probtype set extranet = 1 where probtypecd = ?", codes(0))
            manager.ExecuteNonQuery("insert into dba.probtype (probtypecd, typedesc) values ('T28OTHER', 'Other') on conflict do nothing")
            manager.ExecuteNonQuery("insert into dba.probtype2 (probtypecd2, typedesc2) values ('T28OTHER2', 'Other 2') on conflict do nothing")
            ' Cast to Object so the ten codes bind, in order, to the ten placeholders from
            ' probtypecd through analysis5.
            manager.ExecuteNonQuery("insert into dba.probtypematrix (probtypecd, probtypecd2, probtypecd3, probtypecd4, probtypecd5, analysis1, analysis2, analysis3, analysis4, analysis5) values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", codes.Cast(Of Object).ToArray())
            manager.ExecuteNonQuery("insert into dba.probtypematrix (probtypecd, probtypecd2) values ('T28OTHER', 'T28OTHER2')")

            Using list As New XmlApi.ProbTypeMatrixList(app)
                For level = 1 To 10
                    ' A level's definition replaces the last one's SQL with its criteria.
                    Assert.Equal(1, list.SetPamLevel(level))
                    ' The levels above this one are chosen; this one and those below are not.
                    Dim chosen = Enumerable.Range(0, 10).Select(Function(i) If(i < level - 1, codes(i), "")).ToArray()
                    ' At level 3, chosen holds T28L1, T28L2 and eight empty strings, and the
                    ' filter SQL is built from that array.
                    list.AddSelectCriteriaSql(list.BuildPamFilterSql(chosen, 1))
                    ' At level 1 nothing is chosen, so this pattern keeps the retrieve to codes
                    ' starting T28 among whatever top types the database holds.
                    If level = 1 Then list.AddSelectCriteria("probtype.probtypecd", "T28%", CriteriaMatchType.Pattern)
                    ' The message carries the row count and the generated SQL, so a failing level
                    ' shows the query it ran.
                    Assert.True(list.Retrieve() = 1, "level " & level & " retrieved " & list.RowCount() & " rows: " & list.GetSqlSelect())
                    ' GetPamFieldName(1) and (2) name the code and description columns for the
                    ' level last set; at level 4 these must read T28L4 and 'Level 4'.
                    Assert.Equal(codes(level - 1), list.GetItem(1, list.GetPamFieldName(1)))
                    Assert.Equal("Level " & level, list.GetItem(1, list.GetPamFieldName(2)))
                Next
                ' With levels 1 and 2 chosen the next level is 3, with all five type levels chosen
                ' it is 6, the first analysis level, and a top code with no matrix row gives -1.
                Assert.Equal(3, list.GetNextPamLevel({codes(0), codes(1), "", "", "", "", "", "", "", ""}))
                Assert.Equal(6, list.GetNextPamLevel({codes(0), codes(1), codes(2), codes(3), codes(4), "", "", "", "", ""}))
                Assert.Equal(-1, list.GetNextPamLevel({"T28NONE", "", "", "", "", "", "", "", "", ""}))
            End Using
        Finally
            manager.ExecuteNonQuery("delete from dba.probtypematrix where probtypecd in (?, 'T28OTHER')", codes(0))
            For i = 0 To 9
                ' The pattern also removes T28OTHER and T28OTHER2, since their codes start with
                ' T28 too.
                manager.ExecuteNonQuery("delete from dba." & tables(i) & " where " & codeColumns(i) & " like 'T28%'")
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Relationship_LoadsTheRelationshipOfItsTypeFromOneRecordToAnother()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        Try
            manager.ExecuteNonQuery("insert into dba.relationships (relationship_code, from_object_id, to_object_id) values ('T28WORKS', 8201, 8202) on conflict do nothing")
            Using relationship As New XmlApi.Relationship(app)
                Assert.Equal(1, relationship.Load("T28WORKS", "8201", "8202"))
                Assert.Equal("T28WORKS", relationship.GetItem(1, "relationships_relationship_code"))
                Assert.Equal("8201", relationship.GetItem(1, "relationships_from_object_id"))
                Assert.Equal("8202", relationship.GetItem(1, "relationships_to_object_id"))
            End Using
        Finally
            manager.ExecuteNonQuery("delete from dba.relationships where relationship_code = 'T28WORKS'")
        End Try
    End Sub
End Class
