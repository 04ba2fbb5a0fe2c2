''' <summary>
''' Adds a new category when committed. If a parent with an ID of 0 or more is given, the parent's
''' memberships are first read and passed to DataSource.RemoveMembershipsFromCategory. Then a row is
''' inserted with the new category's ID, name, sequence and parent, and the Save result is returned.
''' </summary>
Public Class CreateNewCategoryTransaction
    Implements ITransaction
    Private ii_transactionID As Integer
    Private io_newCategory As Category
    Private io_newParentCategory As Category

    Public Sub New(ByVal ai_transID As Integer, ByVal ao_newCategory As Category, ByVal ao_newParentCategory As Category)
        ii_transactionID = ai_transID
        io_newCategory = ao_newCategory
        io_newParentCategory = ao_newParentCategory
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
        Dim llo_rowNum As Long
        Dim lo_parameters As New List(Of String)
        Dim lo_parametersArray() As Object
        Dim lo_existingMemberships As New List(Of Member)
        'check if we are adding a new category to a parent that already has members in it, 
        'if so they need to be taken out of the parent category as this is now a sub set of new category
        If io_newParentCategory IsNot Nothing AndAlso io_newParentCategory.ID > -1 Then
            lo_parameters.Add(io_newParentCategory.ID)
            ' The parent's ID, made a string by the list, is wrapped in an array and used as the
            ' retrieval argument.
            lo_parametersArray = {lo_parameters.ToArray()}
            Using lo_ds As New WeldaVan.DataWindow.DataStore("profiling_memberships_for_cats", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
                lo_ds.Retrieve(lo_parametersArray)
                For rowNum As Integer = 1 To lo_ds.RowCount
                    ' Each membership row becomes a Member built from its object ID and object
                    ' type, which is the pair the removal call receives.
                    lo_existingMemberships.Add(New Member(lo_ds.GetItem(rowNum, "objectid"), lo_ds.GetItem(rowNum, "objecttype")))
                Next
                DataSource.RemoveMembershipsFromCategory(io_newParentCategory, lo_existingMemberships)
            End Using
        End If

        Using lo_ds As New WeldaVan.DataWindow.DataStore("profiling_update_category", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
            llo_rowNum = lo_ds.InsertRow

            lo_ds.SetItem(1, "catid", io_newCategory.ID)
            lo_ds.SetItem(1, "name", io_newCategory.Name)
            lo_ds.SetItem(1, "sequence", io_newCategory.LoadedSequenceValue())

            ' A loaded parent ID of 0 or less, which is what Category stores for a missing parent,
            ' is saved as a null parent.
            If io_newCategory.LoadedParentID > 0 Then
                lo_ds.SetItem(1, "parentid", io_newCategory.LoadedParentID)
            Else
                lo_ds.SetItemNull(1, "parentid")
            End If
            Return lo_ds.Save()
        End Using
    End Function
End Class
