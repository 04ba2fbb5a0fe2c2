''' <summary>
''' Product category import: source and target categories are read through named report objects, and
''' a blank description falls back to the category code. Categories that disappear are flagged
''' obsolete rather than deleted. Before the base import runs, a placeholder category '0' is made
''' sure to exist for the operating company. After the run, every category gets a matching row in
''' prodcatg_xtra.
''' </summary>
Public Class ProductCategoriesImportItem
    Inherits SageImportItem

    Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
        MyBase.New(ao_connectionModule, app)
    End Sub

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Return New DataWindow.DataStore("d_accimp_sage_prodcatg_source", GetLibraryLocation(), GetSourceAppObject())
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Return New DataWindow.DataStore("d_accimp_sage_prodcatg_target", GetLibraryLocation(), GetTargetAppObject())
    End Function

    Public Overrides Function GetTitle() As String
        Return "Product Categories"
    End Function
    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
        Dim ls_column As String = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
        ' The recursive call asks for "prodcateg", which matches no branch here, so it cannot
        ' loop. Trim turns a null value into "", so null descriptions also fall back.
        If as_column = "categdesc" AndAlso Trim(ls_column)="" Then ' If name is empty or null, then use catalogue id instead.
            ls_column = GetSourceColumnValue(ai_sourceRow, "prodcateg")
        End If
        
        Return ls_column
    End Function

    Protected Overrides Sub OnFinished(e As EventArgs)
        MyBase.OnFinished(e)
        ' Copies each opco_code/prodcateg pair into prodcatg_xtra, skipping keys that are already
        ' there. The count returned by the statement is then reported.
        Dim li_rows As Integer = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.prodcatg_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco_code, prodcateg FROM dba.prodcatg; COMMIT; END;")
        MyBase.OnMessage($"Processed: {li_rows.ToString} rows in prodcatg_xtra.")

    End Sub

    Public Overrides Function RunImport() As Long
        Dim ls_sql As String
        ' Runs before the base import, so the obsolete '0' row described as Unassigned exists for
        ' the operating company. ON EXISTING SKIP leaves an existing row untouched.
        ls_sql = "INSERT INTO ""DBA"".""prodcatg"" (""opco_code"",""prodcateg"",""categdesc"",""obsolete"") ON EXISTING SKIP VALUES (?,'0','Unassigned',1)"
        AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_sql, OperatingCompany)

        Return MyBase.RunImport()
    End Function
    ''' <summary>
    ''' Always returns False, so no category row is ever deleted. When the base rules would allow
    ''' the delete and the row is not yet obsolete, the category is set to obsolete = 1 instead.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean

        If MyBase.CanDeleteRow(ai_targetRow) Then
            If TargetReport.GetItem(ai_targetRow, "obsolete") <> "1" Then
                'Do not delete row, just update the obsolete value, 1.
                Dim ls_catalogueId As String = TargetReport.GetItem(ai_targetRow, "prodcateg")
                Dim ls_sql As String = "update dba.prodcatg set obsolete = 1 where opco_code = ? and prodcateg = ?"
                AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_sql, OperatingCompany, ls_catalogueId)
            End If

        End If

        Return False
    End Function

End Class
