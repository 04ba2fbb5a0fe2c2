''' <summary>
''' Queues category edits until CommitTransactions is called. Each Add method wraps its arguments in
''' an ITransaction whose ID is the queue length plus one, and categories whose valid levels changed
''' are kept separately by ID. CommitTransactions runs the queue in ID order, then rewrites the
''' level rows for each changed category. It raises TransactionsCommiting with a percentage after
''' every step and finally empties both collections.
''' </summary>
Public Class TransactionStore
    ''' <summary>
    ''' IDs come from this list's count, so numbering restarts at 1 after ClearPending, and ID order
    ''' equals the order in which transactions were added.
    ''' </summary>
    Private io_pendingTransactions As New List(Of ITransaction)
    ''' <summary>
    ''' Keyed by category ID, so each category's levels are written once, from whichever instance
    ''' was registered last.
    ''' </summary>
    Private io_categoriesWithLevelsUppdated As New Dictionary(Of Integer, Category)

    Public Event TransactionsCommiting(ByVal ai_percentageCompleted As Decimal)

    Public Sub AddMoveParentTransaction(ByVal ao_nodeToMove As Category, ByVal ao_newParent As Category, ByVal ai_newParentExistingChildCount As Integer)
        Dim li_parentId As Integer
        If ao_newParent Is Nothing Then
            li_parentId = 0
        Else
            li_parentId = ao_newParent.ID
        End If
        'All parent moves will be moved to the end of the selected node's childrens sequence values:
        io_pendingTransactions.Add(New ChangeParentTransaction(io_pendingTransactions.Count + 1, ao_nodeToMove.ID, li_parentId, (ai_newParentExistingChildCount + 1) * 10))
    End Sub

    Public Sub AddChangeSequenceTransaction(ByVal ai_parentCategoryID As Integer, ByVal ai_catIDToMove As Integer, ByVal ai_newSiblingCatID As Integer, ByVal ab_moveBellowSibling As Boolean)
        io_pendingTransactions.Add(New ChangeSequenceTransaction(io_pendingTransactions.Count + 1, ai_parentCategoryID, ai_catIDToMove, ai_newSiblingCatID, ab_moveBellowSibling))
    End Sub
    Public Sub AddDeleteCategoryTransaction(ByVal ao_nodeToDelete As Category)
        io_pendingTransactions.Add(New DeleteCategoryTransaction(io_pendingTransactions.Count + 1, ao_nodeToDelete.ID))
    End Sub

    Public Sub AddNewCategoryTransaction(ByVal ao_newNode As Category, ByVal ao_parentCategory As Category)
        io_pendingTransactions.Add(New CreateNewCategoryTransaction(io_pendingTransactions.Count + 1, ao_newNode, ao_parentCategory))
    End Sub

    Public Sub AddRenameCategoryTransaction(ByVal ao_category As Category)
        io_pendingTransactions.Add(New RenameCategoryTransaction(io_pendingTransactions.Count + 1, ao_category))
    End Sub


    ''' <summary>
    ''' Stores the instance rather than a copy of its levels, so the levels written are the ones it
    ''' holds when CommitTransactions runs.
    ''' </summary>
    Public Sub HaveAlteredValidLevelsOn(ByVal ao_category As Category)
        If io_categoriesWithLevelsUppdated.ContainsKey(ao_category.ID) Then
            io_categoriesWithLevelsUppdated(ao_category.ID) = ao_category
        Else
            io_categoriesWithLevelsUppdated.Add(ao_category.ID, ao_category)
        End If
    End Sub

    ''' <summary>
    ''' The live list is returned, so changes made by the caller alter what will be committed.
    ''' </summary>
    Public Function GetPendingTransactions() As List(Of ITransaction)
        Return io_pendingTransactions
    End Function
    ''' <summary>
    ''' Level rows are written only for categories whose row exists. Because of that, transactions
    ''' that create or delete categories must run before the level phase. A transaction that returns
    ''' a failure code (below 0) does not stop the others; the queue is still cleared and -1 returned.
    ''' </summary>
    Public Function CommitTransactions() As Integer
        'Commits the transactions in the order decided by their sortorder
        Dim li_counter As Integer = 0
        ' Starts at 1 and becomes -1 once any transaction returns below 0; the level phase never
        ' changes it.
        Dim li_result As Integer = 1
        ' The reported value is counter times 100/Count. For example, 50 pending gives a step of
        ' 2 and a last value of 100.
        Dim ldec_stepSize As Decimal = If(io_pendingTransactions.Count = 0, 0D, 100D / io_pendingTransactions.Count)

        For Each lo_transactions In From t As ITransaction In io_pendingTransactions Order By t.ID
            li_counter = li_counter + 1
            If lo_transactions.CommitTransaction() < 0 Then li_result = -1
            RaiseEvent TransactionsCommiting(li_counter * ldec_stepSize)
            ' Lets the application process pending messages, such as repaints from progress
            ' handlers, between steps.
            Application.DoEvents()
        Next

        li_counter = 0
        ldec_stepSize = If(io_categoriesWithLevelsUppdated.Count = 0, 0D, 100D / io_categoriesWithLevelsUppdated.Count)
        ' Progress restarts at 0 because the level phase reports its own run from 0 to 100.
        RaiseEvent TransactionsCommiting(0)

        For Each lo_category As Category In io_categoriesWithLevelsUppdated.Values
            li_counter = li_counter + 1
            updateLevelStatuses(lo_category)
            RaiseEvent TransactionsCommiting(li_counter * ldec_stepSize)
            Application.DoEvents()
        Next

        ClearPending()

        Return li_result
    End Function
    ''' <summary>
    ''' Counts queued transactions plus the categories waiting for level writes.
    ''' </summary>
    ReadOnly Property TotalPendingTransactionCount As Integer
        Get
            Return io_pendingTransactions.Count + io_categoriesWithLevelsUppdated.Count
        End Get
    End Property
    Public Sub ClearPending()
        io_pendingTransactions.Clear()
        io_categoriesWithLevelsUppdated.Clear()
    End Sub


    ''' <summary>
    ''' Replaces a category's level rows: all existing rows are deleted and saved first. A category
    ''' valid on every level then keeps no rows; otherwise one row is inserted for each valid level.
    ''' For levels A, B and C with C turned off, rows A and B are written.
    ''' </summary>
    Private Sub updateLevelStatuses(ByVal ao_category As Category)
        Dim lo_args(0) As Object
        lo_args(0) = CStr(ao_category.ID)
        Dim li_rowNum As Integer
        Using lo_ds As New WeldaVan.DataWindow.DataStore("profiling_valid_levels_for_cat", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
            lo_ds.Retrieve(lo_args)

            For row = 1 To lo_ds.RowCount
                lo_ds.DeleteRow(1)
            Next
            lo_ds.Save(True)

            If ao_category.IsValidForAllLevels = True Then Return

            Using lo_catDs As New WeldaVan.DataWindow.DataStore("profiling_update_category", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
                lo_catDs.Retrieve(ao_category.ID.ToString)

                If lo_catDs.RowCount > 0 Then
                    For Each ls_row In ao_category.GetValidLevels
                        li_rowNum = lo_ds.InsertRow()
                        lo_ds.SetItem(li_rowNum, "catid", ao_category.ID.ToString)
                        lo_ds.SetItem(li_rowNum, "objecttype", ls_row)
                    Next
                    lo_ds.Save(True)
                End If
            End Using
        End Using
    End Sub

End Class
