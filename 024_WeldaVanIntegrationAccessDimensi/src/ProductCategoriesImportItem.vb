' Imports product categories from the Access data into the target by comparing a source and a
' target DataStore. A target category the base would delete is marked obsolete in dba.prodcatg and
' kept instead. Once the run finishes, every prodcatg row without a prodcatg_xtra row gets one,
' and the count is reported.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class ProductCategoriesImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_dimensions_prodcatg_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_prodcatg_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Product Categories"
    End Function

#Region "Non-Catalogue Priority"

    Protected Overrides Sub OnFinished(ByVal e As System.EventArgs)
        MyBase.OnFinished(e)

        Dim pli_rows As Integer
        pli_rows = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery("BEGIN INSERT INTO dba.prodcatg_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco_code, prodcateg FROM dba.prodcatg; COMMIT; END;")
        OnMessage("Processed: " & pli_rows.ToString & " rows in " & "prodcatg_xtra" & ".")
    End Sub

    ''' <summary>
    ''' Returns False in every path so no category row is removed. The update runs only when the
    ''' base allows the delete and obsolete is not already "1", which avoids rewriting rows that are
    ''' already flagged.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean
        If MyBase.CanDeleteRow(ai_targetRow) Then
            Dim ls_obsolete As String = Me.TargetReport.GetItem(ai_targetRow, "obsolete")
            If ls_obsolete <> "1" Then
                Dim ls_partRef As String = Me.TargetReport.GetItem(ai_targetRow, "prodcateg")
                Dim ls_sql As String = "update dba.prodcatg set obsolete = 1 where opco_code = ? and prodcateg = ?"

                Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(ls_sql, Me.OperatingCompany, ls_partRef)
            End If
        End If
        Return False
    End Function

#End Region

End Class
