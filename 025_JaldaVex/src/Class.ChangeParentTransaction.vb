''' <summary>
''' Moves one category under a new parent when committed. It loads the category's row and writes the
''' new parent ID, or null when that ID is 0 or less, along with the new sequence. It then returns
''' the Save result, which TransactionStore treats as a failure when it is below 0.
''' </summary>
Public Class ChangeParentTransaction
    Implements ITransaction
    Private ii_transactionID As Integer
    Private ii_categoryID As Integer
    Private ii_parentID As Integer
    Private ii_sequence As Integer

    Public Sub New(ByVal ai_transID As Integer, ByVal ai_categoryID As Integer, ByVal ai_parentID As Integer, ByVal ai_sequence As Integer)
        ii_transactionID = ai_transID
        ii_categoryID = ai_categoryID
        ii_parentID = ai_parentID
        ii_sequence = ai_sequence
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
        Dim llo_rows As Long
        lo_args(0) = ii_categoryID
        Using lo_ds As New WeldaVan.DataWindow.DataStore("profiling_update_category", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
            lo_ds.Retrieve(lo_args)
            ' The sequence passed in by TransactionStore is (children + 1) * 10, which places the
            ' moved category after the new parent's existing children.
            If ii_parentID > 0 Then
                llo_rows = lo_ds.SetItem(1, "parentid", ii_parentID)
            Else
                lo_ds.SetItemNull(1, "parentid")
            End If
            lo_ds.SetItem(1, "sequence", ii_sequence)

            Return lo_ds.Save()
        End Using
    End Function
End Class
