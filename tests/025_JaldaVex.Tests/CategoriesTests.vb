' Drives the category manager through scripted UI steps and checks what the data source holds
' afterwards. It also tests the transaction store's progress events and its failure result
' directly. The UI test queues steps on a User object, starts it, and then raises the host menu
' event that opens the manager; the assertions right after that event expect every step to be
' done. Each step that looks for a window, editor or node returns False while that thing is not
' there yet. Observations are collected in order and compared at the end in one array.
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Managing categories in the category manager as the host opens it (menu m_master.m_managecategories): categories
''' made from the tree's menus and named in place, a root's valid levels, a rename, a move by drag and drop, and a
''' delete with the sub categories and memberships, saved and read back as the tree reads them.
''' </summary>
Public Class CategoriesTests

    ''' <summary>
    ''' Names of the direct children of a category, read from the data source rather than from the
    ''' tree.
    ''' </summary>
    Private Shared Function ChildNames(ai_parentID As Integer) As List(Of String)
        Return DataSource.GetChildNodes(ai_parentID, 1).Select(Function(c) c.Name).ToList()
    End Function

    ''' <summary>
    ''' Flattens the tree depth-first, with each parent before its descendants, so lookups can
    ''' search every level.
    ''' </summary>
    Private Shared Function AllNodes(ao_nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return ao_nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    ''' <summary>Types the name into the open label editor and ends the edit as Enter does.</summary>
    Private Shared Function Name(ao_tree As TreeView, as_name As String) As Boolean
        ' Returns False while no label edit is open yet. EndEdit(False) keeps the typed text
        ' instead of cancelling the edit.
        Dim lo_node = AllNodes(ao_tree.Nodes).FirstOrDefault(Function(n) n.IsEditing)
        Dim lo_editor = ao_tree.Controls.OfType(Of TextBox)().FirstOrDefault(Function(t) t.Visible)
        If lo_node Is Nothing OrElse lo_editor Is Nothing Then Return False
        lo_editor.Text = as_name
        lo_node.EndEdit(False)
        Return True
    End Function

    ''' <summary>
    ''' Single throws if no node has that name or if several do. The per-run tag in every name keeps
    ''' the match unique across runs.
    ''' </summary>
    Private Shared Function Node(ao_tree As TreeView, as_name As String) As TreeNode
        Return AllNodes(ao_tree.Nodes).Single(Function(n) n.Text = as_name)
    End Function

    ''' <summary>
    ''' Reads the Category that the manager stores in the node's Tag.
    ''' </summary>
    Private Shared Function Category(ao_tree As TreeView, as_name As String) As Category
        Return CType(Node(ao_tree, as_name).Tag, Category)
    End Function

    ''' <summary>Drags the source node onto the target node: the drop as Windows Forms delivers it.</summary>
    Private Shared Sub Drop(ao_tree As TreeView, ao_source As TreeNode, ao_target As TreeNode)
        ' Scrolls the target into view so that its Bounds describe a visible spot on the tree.
        ao_target.EnsureVisible()
        ' Takes a point 2 pixels inside the target's top-left corner and converts it to screen
        ' coordinates, because DragEventArgs carries screen coordinates.
        Dim lo_point = ao_tree.PointToScreen(New Drawing.Point(ao_target.Bounds.Left + 2, ao_target.Bounds.Top + 2))
        Dim lo_drop As New DragEventArgs(New DataObject(ao_source), 0, lo_point.X, lo_point.Y, DragDropEffects.Move, DragDropEffects.Move)
        ' Calls the protected OnDragDrop through reflection, so the tree's DragDrop handling runs
        ' without a real mouse drag.
        GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ao_tree, {lo_drop})
    End Sub

    <Fact>
    Public Sub CategoriesAreCreatedRenamedMovedAndDeletedInTheCategoryManager()
        TestApp.Create()
        ' Eight hex characters from a new GUID, appended to every name, so that this run's rows
        ' can be told apart and removed with "like '% tag'".
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_form As Form = Nothing
        Dim lo_tree As TreeView = Nothing
        Dim lo_industry, lo_retail, lo_region As Category
        ' Holds what the data source shows at each checkpoint, in order, for the single comparison
        ' after the run.
        Dim lo_saved As New List(Of Object)

        Using lo_user As New User()
            lo_user.Then(Function()
                             lo_form = User.Window("frmCategoriesManager")
                             If lo_form Is Nothing Then Return False
                             lo_tree = User.Find(Of TreeView)(lo_form, "tvCategories")
                             User.MenuItem(lo_form, "cmNewCategory_AddNewMenuItem").PerformClick()
                             Return True
                         End Function) _
                   .Then(Function() Name(lo_tree, "Industry " & ls_tag)) _
                   .Then(Sub()
                             ' Selects Industry so that the next menu item inserts Retail as its
                             ' child.
                             lo_tree.SelectedNode = Node(lo_tree, "Industry " & ls_tag)
                             User.MenuItem(lo_form, "cmEditNode_InsertChildOfMenuItem").PerformClick()
                         End Sub) _
                   .Then(Function() Name(lo_tree, "Retail " & ls_tag)) _
                   .Then(Sub() User.MenuItem(lo_form, "cmNewCategory_AddNewMenuItem").PerformClick()) _
                   .Then(Function() Name(lo_tree, "Region " & ls_tag)) _
                   .Then(Sub()
                             ' Industry is offered for companies only, not for divisions.
                             lo_tree.SelectedNode = Node(lo_tree, "Industry " & ls_tag)
                             ' Clearing the division box while Industry is selected leaves
                             ' Industry valid for companies; Accept then saves the pending
                             ' changes.
                             User.Find(Of CheckBox)(lo_form, "chkDivision").Checked = False
                             User.Find(Of Button)(lo_form, "btnAccept").PerformClick()
                             lo_industry = Category(lo_tree, "Industry " & ls_tag)
                             lo_retail = Category(lo_tree, "Retail " & ls_tag)
                             lo_region = Category(lo_tree, "Region " & ls_tag)
                             ' Expected False for Industry and True for Region, which kept its
                             ' default levels.
                             lo_saved.Add(DataSource.RetrieveRootCategories({"DIVISION"}).Any(Function(c) c.ID = lo_industry.ID))
                             lo_saved.Add(DataSource.RetrieveRootCategories({"DIVISION"}).Any(Function(c) c.ID = lo_region.ID))
                             lo_saved.Add(ChildNames(lo_industry.ID))
                         End Sub) _
                   .Then(Sub()
                             lo_tree.SelectedNode = Node(lo_tree, "Retail " & ls_tag)
                             User.MenuItem(lo_form, "cmEditNode_EditMenuItem").PerformClick()
                         End Sub) _
                   .Then(Function() Name(lo_tree, "Retail trade " & ls_tag)) _
                   .Then(Sub()
                             ' Dropping Retail trade onto Region is followed by choosing "as
                             ' child", and the menu strip holding that item is then hidden.
                             Drop(lo_tree, Node(lo_tree, "Retail trade " & ls_tag), Node(lo_tree, "Region " & ls_tag))
                             User.MenuItem(lo_form, "cmMoveNode_AsChildOfMenuItem").PerformClick()
                             User.MenuItem(lo_form, "cmMoveNode_AsChildOfMenuItem").Owner.Hide()
                             User.Find(Of Button)(lo_form, "btnAccept").PerformClick()
                             lo_saved.Add(ChildNames(lo_industry.ID))
                             lo_saved.Add(ChildNames(lo_region.ID))
                             ' The saved full path should read "Region tag --> Retail trade tag",
                             ' which shows the move reached the database.
                             lo_saved.Add(DataSource.getFullPathName(lo_retail.ID))
                         End Sub) _
                   .Then(Sub()
                             ' Region goes with its sub category and that one's membership: both questions answered Yes.
                             DataSource.AddMembershipsToCategory(lo_retail, New List(Of Member) From {New Member("42", "CONTACT")})
                             ' Retail now sits under Region and holds contact 42, so deleting
                             ' Region must take both with it.
                             lo_tree.SelectedNode = Node(lo_tree, "Region " & ls_tag)
                             ' Queued with BeginInvoke so that this step returns before the
                             ' confirmation boxes open. A direct PerformClick would block inside
                             ' the step until they closed, and the Answer steps below could never
                             ' run.
                             lo_form.BeginInvoke(New Action(AddressOf User.MenuItem(lo_form, "cmEditNode_DeleteMenuItem").PerformClick))
                         End Sub) _
                   .Then(lo_user.Answer("Yes")) _
                   .Then(lo_user.Answer("Yes")) _
                   .Then(Function() Not Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "MessageBoxForm")) _
                   .Then(Sub()
                             lo_tree.SelectedNode = Node(lo_tree, "Industry " & ls_tag)
                             ' Deletes Industry without saving, so the close below has unsaved
                             ' changes to ask about.
                             User.MenuItem(lo_form, "cmEditNode_DeleteMenuItem").PerformClick()
                             ' Closing with unsaved changes asks to save them: Yes.
                             User.Click(lo_form, "Close")
                         End Sub) _
                   .Then(lo_user.Answer("Yes"))
            ' Started before the event because the test raises the event only after the steps are
            ' queued and running.
            lo_user.Start()
            ' Opens the manager the way the host's menu click does; the assertions below expect
            ' every step to have run by the time this returns.
            Call New JaldaVex.Plugin().processevent("m_master.m_managecategories.clicked.before")
            Assert.Null(lo_user.Failure)
            Assert.True(lo_user.Done)
        End Using

        ' Reads with its own connection manager, separate from the one the data source uses.
        Dim lo_left As New List(Of String)
        Using lo_db = WeldaVan.App.SharedInstance.GetConnectionFactory().GetConnectionManager()
            ' Nothing of the test's tree is left (Retail trade went with Region); what a failed run left is removed.
            Using lo_rows = lo_db.ExecuteReader("select name from dba.profilingcategory where name like ?", "% " & ls_tag)
                While lo_rows.Read()
                    lo_left.Add(lo_rows.GetString(0))
                End While
            End Using
            ' profilingcategory is deleted last because the subquery for the other two tables
            ' reads it; deleting it first would leave their rows unmatched.
            For Each ls_table In {"profilingcategorymembership", "profilingcategoryobjecttype", "profilingcategory"}
                lo_db.ExecuteNonQuery("delete from dba." & ls_table & " where catid in (select catid from dba.profilingcategory where name like ?)", "% " & ls_tag)
            Next
        End Using
        Assert.Empty(lo_left)
        ' Trace: Industry is not a division root (False), Region is (True); Industry holds Retail
        ' before the move and nothing after it; Region holds Retail trade; and the path joins the
        ' two names with " --> ".
        Assert.Equal(New Object() {False, True, New List(Of String) From {"Retail " & ls_tag},
                                   New List(Of String), New List(Of String) From {"Retail trade " & ls_tag},
                                   "Region " & ls_tag & " --> Retail trade " & ls_tag}, lo_saved.ToArray())
        ' The leftover cleanup above already ran, so these checks see the state after both the
        ' deletes and that cleanup.
        Assert.Empty(ChildNames(lo_region.ID))
        Assert.Equal(0, DataSource.CountMembershipsFrom(New List(Of Category) From {lo_retail}))
        ' Neither deleted root may still appear among the company roots.
        Dim lo_roots = DataSource.RetrieveRootCategories({"COMPANY"})
        Assert.DoesNotContain(lo_roots, Function(c) c.ID = lo_region.ID OrElse c.ID = lo_industry.ID)
    End Sub

    <Fact>
    Public Sub CommittingTransactionsReportsProgressUpToAHundred()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        Dim lo_progress As New List(Of Decimal)
        ' Records each percentage in the order it is raised, across both commits.
        AddHandler lo_store.TransactionsCommiting, Sub(ad_percent) lo_progress.Add(ad_percent)
        Dim lo_first As New Category("First " & ls_tag, Nothing, 10)
        Dim lo_second As New Category("Second " & ls_tag, Nothing, 20)
        lo_store.AddNewCategoryTransaction(lo_first, Nothing)
        lo_store.AddNewCategoryTransaction(lo_second, Nothing)
        ' The first commit holds two new categories and the second holds the deletes of the same
        ' two, so each commit has two transactions.
        lo_store.CommitTransactions()
        lo_store.AddDeleteCategoryTransaction(lo_first)
        lo_store.AddDeleteCategoryTransaction(lo_second)
        lo_store.CommitTransactions()
        ' Each commit's two transactions report 50 and 100; the level phase then starts again at 0.
        Assert.Equal({50D, 100D, 0D, 50D, 100D, 0D}, lo_progress)
    End Sub

    <Fact>
    Public Sub CommittingReportsATransactionThatFailed()
        TestApp.Create()
        Dim lo_store As New TransactionStore()
        ' A reorder among the roots of a category that is not there (another user deleted it) saves nothing.
        Dim lo_gone As New Category("Gone", Nothing, 10)
        lo_store.AddChangeSequenceTransaction(0, lo_gone.ID, lo_gone.ID + 1, True)
        ' CommitTransactions returns -1 when a transaction in the batch fails.
        Assert.Equal(-1, lo_store.CommitTransactions())
    End Sub

End Class
