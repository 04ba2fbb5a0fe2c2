''' <summary>
''' Reorders a category among one parent's children by placing it just above or below a chosen
''' sibling, then renumbers all siblings in steps of 10. Commit returns the Save result, or -1 when
''' the category to move is not among the retrieved rows.
''' </summary>
Public Class ChangeSequenceTransaction
    Implements ITransaction

    Private ii_id As Integer
    Private ib_moveBelowSibling As Boolean
    Private ii_catIDToMove As Integer
    Private ii_newSiblingCatID As Integer
    Private ii_parentCatID As Integer

    Public Sub New(ByVal ai_transactionID As Integer, ByVal ai_parentCategoryID As Integer, ByVal ai_catIDToMove As Integer, ByVal ai_newSiblingCatID As Integer, ByVal ab_moveBellowSibling As Boolean)
        ii_id = ai_transactionID
        ib_moveBelowSibling = ab_moveBellowSibling
        ii_catIDToMove = ai_catIDToMove
        ii_newSiblingCatID = ai_newSiblingCatID
        ii_parentCatID = ai_parentCategoryID
    End Sub
    Public Function CommitTransaction() As Integer Implements ITransaction.CommitTransaction
        Return runReport()
    End Function

    ReadOnly Property ID As Integer Implements ITransaction.ID
        Get
            Return ii_id
        End Get
    End Property

    Private Function runReport() As Integer
        Using lo_ds As New WeldaVan.DataWindow.DataStore("profiling_update_sequence", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
            Dim li_catToMoveRow As Integer = -1, li_newSequence As Integer = 0, li_dsSequence As Integer
            Dim lo_args(0) As Object
            lo_args(0) = ii_parentCatID.ToString()

            ' The rows are the parent's children, retrieved by the parent ID as text and sorted by
            ' sequence, so the scan and the renumbering follow display order.
            lo_ds.Retrieve(lo_args)

            lo_ds.SetSort("sequence")
            lo_ds.Sort()

            For li_row = 1 To lo_ds.RowCount
                If lo_ds.GetItem(li_row, "catid").Trim = ii_newSiblingCatID.ToString().Trim Then
                    'Found the new sibling cat, store the sequence
                    Integer.TryParse(lo_ds.GetItem(li_row, "sequence"), li_newSequence)
                    ' One step from the sibling falls between the multiples of 10 that siblings
                    ' are kept on. For siblings A 10, B 20 and C 30, moving C above A gives C 9;
                    ' sorting and renumbering then yield C 10, A 20, B 30.
                    If ib_moveBelowSibling Then
                        li_newSequence = li_newSequence + 1
                    Else
                        li_newSequence = li_newSequence - 1
                    End If
                ElseIf lo_ds.GetItem(li_row, "catid").Trim = ii_catIDToMove.ToString.Trim Then
                    'This is the row number we want to move:
                    'Store its row number here just incase its key value is the same as the cat we want to sibling
                    li_catToMoveRow = li_row
                End If
            Next
            ' If the sibling was never found, the new sequence stays 0 and the moved category
            ' sorts to the front.
            If li_catToMoveRow > 0 Then
                lo_ds.SetItem(li_catToMoveRow, "sequence", li_newSequence)
                lo_ds.Sort()
                For li_row = 1 To lo_ds.RowCount
                    Integer.TryParse(lo_ds.GetItem(li_row, "sequence"), li_dsSequence)
                    ' Each row is reset to its position times 10, so the next move again has room
                    ' on both sides of every sibling.
                    If li_dsSequence <> li_row * 10 Then
                        lo_ds.SetItem(li_row, "sequence", li_row * 10)
                    End If
                Next
                Return lo_ds.Save()
            Else
                Return -1
            End If
        End Using
    End Function
End Class
