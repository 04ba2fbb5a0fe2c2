Imports System.Windows.Forms

''' <summary>
''' The select pickers as the host raises them: an "xmlevent.prof_select_cat_&lt;level&gt;" event opens
''' the category manager in select mode, and the category picked goes back to the calling object's
''' returnstring in the event's data.
''' </summary>
Public Class PickerTests

    <Fact>
    Public Sub CategoryPickerWritesThePickedCategoryToTheCallersReturnString()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        Dim lo_category As New Category("Pick " & ls_tag, Nothing, 10)
        lo_store.AddNewCategoryTransaction(lo_category, Nothing)
        lo_store.CommitTransactions()
        Try
            Dim ls_eventID = "w_sheet_list_contact.dw_criteria.xmlevent.prof_select_cat_contact"
            Dim lo_message As New WeldaVan.XmlApi.EventMessage()
            lo_message.ClearData()
            lo_message.SetEventID(ls_eventID)

            Dim lo_user As New Timer With {.Interval = 100}
            AddHandler lo_user.Tick, Sub()
                                         Dim lo_picker = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Name = "frmCategoriesManager")
                                         If lo_picker Is Nothing Then Return
                                         lo_user.Stop()
                                         Dim lo_tree = CType(lo_picker.Controls.Find("tvCategories", True).Single(), TreeView)
                                         lo_tree.SelectedNode = lo_tree.Nodes.Find(lo_category.ID.ToString, True).Single()
                                         CType(lo_picker.Controls.Find("btnClose", True).Single(), Button).PerformClick()
                                     End Sub
            lo_user.Start()
            Call New JaldaVex.Plugin().processevent(ls_eventID)
            lo_user.Dispose()

            Assert.Equal(CStr(lo_category.ID), lo_message.GetDataValueString("w_sheet_list_contact.dw_criteria.returnstring"))
        Finally
            lo_store.AddDeleteCategoryTransaction(lo_category)
            lo_store.CommitTransactions()
        End Try
    End Sub

End Class
