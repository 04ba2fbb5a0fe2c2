''' <summary>
''' Deletes a category together with the rows that refer to it. On commit it walks four stores, each
''' retrieved by the category ID: profile criteria, memberships, valid levels and the category row
''' itself. Each store is emptied and saved against the table named beside it.
''' </summary>
Public Class DeleteCategoryTransaction
    Implements ITransaction

    Private ii_transactionID As Integer
    Private ii_categoryID As Integer

    Public Sub New(ByVal ai_transID As Integer, ByVal ai_categoryIDToRemove As Integer)
        ii_transactionID = ai_transID
        ii_categoryID = ai_categoryIDToRemove
    End Sub

    Public Function CommitTransaction() As Integer Implements ITransaction.CommitTransaction
        Return runReport()
    End Function
    ReadOnly Property ID As Integer Implements ITransaction.ID
        Get
            Return ii_transactionID
        End Get
    End Property
    Private Function runReport() As Integer
        Dim ldic_tablesToRetrieve As New Dictionary(Of String, String)
        Dim lo_args(0) As String
        Dim llo_rows As Long
        lo_args(0) = ii_categoryID

        ldic_tablesToRetrieve.Add("profiling_profiles_include_cats", "DBA.profilingprofilecriteria")
        ldic_tablesToRetrieve.Add("profiling_memberships_for_cats", "DBA.profilingcategorymembership")
        ldic_tablesToRetrieve.Add("profiling_valid_levels_for_cat", "DBA.profilingcategoryobjecttype")
        ldic_tablesToRetrieve.Add("profiling_update_category", "DBA.profilingcategory")

        For Each lkvp_row As KeyValuePair(Of String, String) In ldic_tablesToRetrieve
            Using lo_ds As New WeldaVan.DataWindow.DataStore(lkvp_row.Key, IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
                llo_rows = lo_ds.Retrieve(lo_args)
                ' Saves go to the table named in the dictionary value.
                lo_ds.Table.UpdateTable = lkvp_row.Value

                For row = 1 To lo_ds.RowCount
                    ' Row 1 is deleted once for each retrieved row, which empties the store as the
                    ' remaining rows move up.
                    lo_ds.DeleteRow(1)
                Next
                llo_rows = lo_ds.Save()
            End Using
        Next
        ' The value returned is the Save result of the last store processed; earlier results are
        ' overwritten and not checked.
        Return llo_rows
    End Function
End Class
