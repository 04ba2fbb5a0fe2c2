''' <summary>
''' Saves a category's current in-memory name to its row when committed. It returns 0 without saving
''' when no row is found or the stored name already matches, so an unchanged name never counts as a
''' failure in TransactionStore.
''' </summary>
Public Class RenameCategoryTransaction
    Implements ITransaction
    Private ii_transactionID As Integer
    Private io_category As Category

    Public Sub New(ByVal ai_transID As Integer, ByVal ao_category As Category)
        ii_transactionID = ai_transID
        io_category = ao_category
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
        Dim lo_args(0) As Object
        ' The category is read at commit time, so the name saved is the one set by the latest
        ' SetName before the commit.
        lo_args(0) = io_category.ID
        Using lo_ds As New WeldaVan.DataWindow.DataStore("profiling_update_category", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
            lo_ds.Retrieve(lo_args)
            If lo_ds.RowCount > 0 And lo_ds.GetItem(1, "name") <> io_category.Name Then
                lo_ds.SetItem(1, "name", io_category.Name)
                Return lo_ds.Save()
            Else
                Return 0
            End If
        End Using
    End Function
End Class
