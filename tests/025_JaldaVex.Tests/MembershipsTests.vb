' Tests the memberships picker opened from a contact's memberships tab. Two categories are
' committed and the contact is put in the first one. The host's cb_detail event is then raised
' with detail XML that names the contact. A queued step reads which boxes the picker shows as
' checked, swaps the membership and clicks OK. The test then checks what was saved and that the
' host's own dialog was cancelled. The categories are removed in Finally whatever the outcome.
Imports System.Windows.Forms

' The pickers are windows: Mono's Windows Forms crashes when two test classes make windows at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Picking a record's category memberships from its memberships tab (the host's cb_detail click with the record's
''' detail XML): the picker opens with the record's memberships checked and on OK saves only the difference.
''' </summary>
Public Class MembershipsTests

    <Fact>
    Public Sub PickerShowsTheRecordsMembershipsAndSavesTheDifference()
        ' Sets up the test app before any store or data source call.
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        Dim lo_first As New Category("First " & ls_tag, Nothing, 10)
        Dim lo_second As New Category("Second " & ls_tag, Nothing, 20)
        lo_store.AddNewCategoryTransaction(lo_first, Nothing)
        lo_store.AddNewCategoryTransaction(lo_second, Nothing)
        lo_store.CommitTransactions()
        ' Turns the first six hex digits of the tag into a decimal contact number, for example
        ' "00ff10" gives 65296. Six digits stay at or below 16777215, which fits an Int32.
        Dim ls_contactNo As String = CStr(Convert.ToInt32(ls_tag.Substring(0, 6), 16))
        Dim lo_member As New Member(ls_contactNo, "CONTACT")
        ' Saved straight to the data source, so the picker must read it back from there.
        DataSource.AddMembershipsToCategory(lo_first, New List(Of Member) From {lo_member})
        Try
            Dim ls_eventID = "w_sheet_detail_contact.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Dim lo_message As New WeldaVan.XmlApi.EventMessage()
            lo_message.ClearData()
            lo_message.SetEventID(ls_eventID)
            ' The contact number inside the detail XML is how the plugin knows whose memberships
            ' to show.
            lo_message.SetDataString("w_sheet_detail_contact.dw_detail.xml", "<d_detail_contact><d_detail_contact_row><contact_contno>" & ls_contactNo & "</contact_contno></d_detail_contact_row></d_detail_contact>")
            Dim lo_shown As New List(Of Boolean)
            Using lo_user As New User()
                lo_user.Then(Function()
                                 Dim lo_picker = Application.OpenForms.OfType(Of frmSelectCategories)().FirstOrDefault(Function(f) f.Visible)
                                 If lo_picker Is Nothing Then Return False
                                 Dim lo_tree = User.Find(Of TreeView)(lo_picker, "tvCategories")
                                 ' Tree nodes are keyed by category ID as a string; the second
                                 ' argument makes Find search every level.
                                 Dim lo_firstNode = lo_tree.Nodes.Find(lo_first.ID.ToString, True).Single()
                                 Dim lo_secondNode = lo_tree.Nodes.Find(lo_second.ID.ToString, True).Single()
                                 lo_shown.AddRange({lo_firstNode.Checked, lo_secondNode.Checked})
                                 lo_firstNode.Checked = False
                                 lo_secondNode.Checked = True
                                 ' The step succeeds only if the OK button was found and clicked.
                                 Return User.Click(lo_picker, "OK")
                             End Function)
                lo_user.Start()
                Call New JaldaVex.Plugin().processevent(ls_eventID)
                Assert.True(lo_user.Done, lo_user.Failure)
            End Using

            ' First checked and second unchecked shows that the picker reflects the saved
            ' membership.
            Assert.Equal({True, False}, lo_shown)
            ' Only the second category remains, so the unchecked first membership was removed and
            ' the newly checked second one added.
            Assert.Equal({lo_second.ID}, DataSource.GetActualSelectedCategoriesForMember(lo_member).ToArray())
            ' The host's own memberships dialog is not opened.
            Assert.Equal("1", lo_message.GetDataValueString("w_sheet_detail_contact.tab_summary.tabpage_memberships.cb_detail.cancel"))
        Finally
            ' Runs even when an assertion fails, so the categories never outlive the test.
            lo_store.AddDeleteCategoryTransaction(lo_first)
            lo_store.AddDeleteCategoryTransaction(lo_second)
            lo_store.CommitTransactions()
        End Try
    End Sub

End Class
