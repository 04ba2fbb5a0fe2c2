Imports System.Data.Odbc
Imports System.IO
Imports System.Threading
Imports Telerik.WinControls.UI
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.UI
Imports WeldaVanCrm

''' <summary>
''' The start's jobs as the program runs them: the saved login, the frame adopted by the shell with its ribbon
''' from the menu tables, a ribbon item opening its list, a list row opening the record's detail screen, a tab
''' closing, a list saved as CSV, and the shell closing the program. The shell runs on a UI thread of its own.
''' </summary>
<Collection("profile service")>
Public Class ShellTests
    Implements IDisposable

    Private Const ContactNumber As Integer = 990901
    Private ReadOnly _fx As ServiceFixture
    Private ReadOnly _ui As Thread
    Private ReadOnly _ready As New ManualResetEventSlim()
    Private _host As CrmHostForm
    Private _frame As CrmFrame
    Private _startError As Exception

    Public Sub New(fx As ServiceFixture)
        _fx = fx
        Execute("insert into dba.contact (contno, divno, forename, surname) values (?, 0, 'Start', 'Shelltest') on conflict do nothing", ContactNumber)
        _ui = New Thread(AddressOf RunShell)
        _ui.SetApartmentState(ApartmentState.STA)
        _ui.IsBackground = True
        _ui.Start()
        Assert.True(_ready.Wait(TimeSpan.FromMinutes(3)), "the shell did not start")
        If _startError IsNot Nothing Then Throw New Exception("the shell did not start: " & _startError.ToString() & vbCrLf & _fx.Output.ToString())
    End Sub

    Private Sub RunShell()
        Try
            Dim options = StartOptions.Parse({"--appid", AppId(), "--devid", DeveloperId(), "--profile", "1", "--publisher", "consolidated"})
            Dim login As New WeldaVan.UI.Login.LoginProvider()
            login.StoreLogin(Program.LoginApplicationName, "dba", "sql", 1, "consolidated", "Test Profile", "Consolidated")
            Assert.True(login.TryInitialiseWithSavedInfo(options.AppId, options.DevId, Program.LoginApplicationName, "1", "consolidated"), CStr(App.SharedInstance.GetLastException()?.ToString()))
            ' Errors go to the log instead of a dialog that would wait for a click.
            WeldaVan.UI.ErrorHandler.ExceptionManager.ExceptionOutputMode = WeldaVan.UI.ErrorHandler.ExceptionOutputMode.LogFileOnly
            _host = Program.StartShell({}, options)
            _frame = CType(Control.FromHandle(New IntPtr(_host.GetWindowHandle())), Form)?.Controls.OfType(Of CrmFrame)().FirstOrDefault()
            If _frame Is Nothing Then _frame = FindFrame(_host)
        Catch ex As Exception
            _startError = ex
        Finally
            _ready.Set()
        End Try
        If _startError Is Nothing Then System.Windows.Forms.Application.Run(New ApplicationContext(_host))
    End Sub

    Private Shared Function FindFrame(root As Control) As CrmFrame
        For Each child As Control In root.Controls
            If TypeOf child Is CrmFrame Then Return DirectCast(child, CrmFrame)
            Dim found = FindFrame(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Shared Function FindControls(Of T As Control)(root As Control) As IEnumerable(Of T)
        Dim found As New List(Of T)
        For Each child As Control In root.Controls
            If TypeOf child Is T Then found.Add(DirectCast(child, T))
            found.AddRange(FindControls(Of T)(child))
        Next
        Return found
    End Function

    Private Shared Sub Execute(sql As String, ParamArray values As Object())
        Using c As New OdbcConnection("DSN=WeldaVanCRM;UID=dba;PWD=sql")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                For Each value In values
                    cmd.Parameters.Add(New OdbcParameter With {.Value = value})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function Scalar(sql As String, ParamArray values As Object()) As Object
        Using c As New OdbcConnection("DSN=WeldaVanCRM;UID=dba;PWD=sql")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                For Each value In values
                    cmd.Parameters.Add(New OdbcParameter With {.Value = value})
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Sends a window a message as Windows would (a click of the mouse ...).</summary>
    Private Sub Send(target As Control, msg As UInteger)
        Ui(Sub() WeldaVan.UI.Native.NativeMethods.SendMessage(target.Handle, msg, IntPtr.Zero, IntPtr.Zero))
    End Sub

    Private Function Ui(Of T)(work As Func(Of T)) As T
        Return CType(Invoke(work), T)
    End Function

    Private Sub Ui(work As Action)
        Invoke(work)
    End Sub

    ''' <summary>
    ''' Runs the work on the UI thread. Mono's X11 loop has once left a posted call waiting while it waited for X events
    ''' (a CI run hung there); a later post wakes it, so one is sent every five seconds until the call has run.
    ''' </summary>
    Private Function Invoke(work As [Delegate]) As Object
        If Not _host.InvokeRequired Then Return _host.Invoke(work)
        Dim result = _host.BeginInvoke(work)
        While Not result.AsyncWaitHandle.WaitOne(5000)
            _host.BeginInvoke(New Action(Sub()
                                         End Sub))
        End While
        Return _host.EndInvoke(result)
    End Function

    ''' <summary>Lets the UI thread handle what was posted to it.</summary>
    Private Sub Settle()
        Ui(Sub() System.Windows.Forms.Application.DoEvents())
    End Sub

    Private Function ClickRibbonButton(code As String) As Boolean
        Return Ui(Function()
                      For Each tab As RibbonTab In _host.Ribbon.CommandTabs
                          For Each group As RadRibbonBarGroup In tab.Items
                              ' Small buttons sit in a button group of the group.
                              For Each button In group.Items.OfType(Of RadButtonElement)().Concat(group.Items.OfType(Of RadRibbonBarButtonGroup)().SelectMany(Function(g) g.Items.OfType(Of RadButtonElement)()))
                                  If button.Name = code Then
                                      button.PerformClick()
                                      Return True
                                  End If
                              Next
                          Next
                      Next
                      Return False
                  End Function)
    End Function

    <Fact>
    Public Sub Start_LogsInAndTheShellBuildsItsRibbonFromTheMenuTables()
        Assert.NotNull(_frame)
        Assert.True(App.SharedInstance.IsConnected())
        Dim tabs = Ui(Function() _host.Ribbon.CommandTabs.Cast(Of RibbonTab)().Select(Function(t) t.Name & "=" & t.Text).ToList())
        Assert.Contains("HOME=Home", tabs)
        Assert.Contains("VIEW=View", tabs)
        ' The frame is adopted into the shell's host panel.
        Assert.True(Ui(Function() _frame.Parent IsNot Nothing AndAlso _frame.FindForm() Is _host))
    End Sub

    <Fact>
    Public Sub PluginHost_RanBehindTheXmlApiLicence_AndLoadedNoPlugin()
        ' The licence tables ship empty: the module is not licensed, so no plug-in is loaded; the host still ran.
        Assert.False(App.SharedInstance.GetPsSystem().IsModuleLicensed("xml_api"))
        Dim events = _host.GetEventManager()
        Assert.True(events.Initialised)
        Assert.Equal("", events.GetPluginDetails())
    End Sub

    <Fact>
    Public Sub RibbonItem_OpensItsList_AndARowOpensTheRecordsDetailInANewTab()
        Assert.True(ClickRibbonButton("CONTACTS"), "no Contacts button on the ribbon")
        Settle()
        Dim list = Ui(Function() _frame.ActiveSheet)
        Assert.NotNull(list)
        Assert.Equal("w_sheet_list", Ui(Function() list.Name))
        Assert.True(Ui(Function() list.Viewer.RowCount) > 0)

        WeldaVan.UI.WindowAction.LoadRecordInWeldaVanCRM("contact", CStr(ContactNumber))
        Settle()
        Dim detail = Ui(Function() _frame.ActiveSheet)
        Assert.Equal("w_sheet_detail_contact", Ui(Function() detail.Name))
        Assert.Equal(CStr(ContactNumber), Ui(Function() detail.Detail.GetObjectId()))
        Assert.Equal(2, Ui(Function() _frame.Sheets.Count(Function(s) Not s.IsDisposed)))
        ' The shell shows a tab per window.
        Assert.Equal(2, Ui(Function() FindControls(Of RadPageView)(_host).Single(Function(v) v.Name = "pvMain").Pages.Count))
    End Sub

    <Fact>
    Public Sub ClosingATab_ClosesItsWindow_AndAListIsSavedAsCsv()
        Assert.True(ClickRibbonButton("DIVISIONS"))
        Settle()
        Dim list = Ui(Function() _frame.ActiveSheet)
        Dim file = Path.Combine(Path.GetTempPath(), "weldavancrm-" & Guid.NewGuid().ToString("N") & ".csv")
        Assert.Equal(1, Ui(Function() list.SaveAs(file, DwSaveAsType.CSV)))
        Assert.True(IO.File.Exists(file))
        IO.File.Delete(file)

        Dim before = Ui(Function() _frame.Sheets.Count())
        Dim tabs = Ui(Function() FindControls(Of RadPageView)(_host).Single(Function(v) v.Name = "pvMain"))
        Dim tabsBefore = Ui(Function() tabs.Pages.Count)
        ' The shell closes a window by sending it WM_CLOSE, as the tab's close button does.
        Ui(Sub() WeldaVan.UI.Native.NativeMethods.SendMessage(list.Handle, 16UI, IntPtr.Zero, IntPtr.Zero))
        Settle()
        Assert.True(Ui(Function() list.IsDisposed))
        Assert.Equal(before - 1, Ui(Function() _frame.Sheets.Count()))
        Assert.Equal(tabsBefore - 1, Ui(Function() tabs.Pages.Count))
    End Sub

    ''' <summary>Waits on the test's thread until the shell's UI thread finds what is looked for.</summary>
    Private Function WaitFor(Of T As Class)(find As Func(Of T), seconds As Integer) As T
        Dim deadline = Now.AddSeconds(seconds)
        Do
            Dim found = Ui(find)
            If found IsNot Nothing OrElse Now > deadline Then Return found
            Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Waits until a dialog is gone: a button that sets its DialogResult ends its modal loop, which then hides it.</summary>
    Private Function WaitClosed(dialog As Form) As Boolean
        Dim deadline = Now.AddSeconds(30)
        While Ui(Function() Not dialog.IsDisposed AndAlso dialog.Visible) AndAlso Now < deadline
            Thread.Sleep(100)
        End While
        Return Ui(Function() dialog.IsDisposed OrElse Not dialog.Visible)
    End Function

    <Fact>
    Public Sub NewRecord_OpensTheForm_WithTheUnlicensedRecordKindsClosed_ARequiredFieldLeftEmptyGivesTheScreensMessage()
        Assert.True(ClickRibbonButton("NEWRECORD"))
        Settle()
        Dim form = Ui(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.CrmCore.UI.General.NewRecordForm)().Single())
        Dim surname = "Newrec" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            ' The licence tables ship empty: businesses and individuals (modules crm_account, crm_contact) stay closed.
            Dim business = Ui(Function() CType(form.Controls.Find("rbBusiness", True).Single(), RadioButton))
            Assert.False(Ui(Function() business.Enabled))
            Assert.False(Ui(Function() form.Controls.Find("rbIndividual", True).Single().Enabled))

            ' Behind the licence: a business with its contact, the company name left empty.
            Ui(Sub() business.Checked = True)
            Dim main = Ui(Function() CType(form.Controls.Find("rvMain", True).Single(), WeldaVan.UI.DataWindow.ReportViewer))
            Dim address = Ui(Function() CType(form.Controls.Find("rvAddress", True).Single(), WeldaVan.UI.DataWindow.ReportViewer))
            ' The one operating company is filled in.
            Assert.Equal("UK", Ui(Function() main.GetItem(1, "division_opcompany")))
            Ui(Sub()
                   main.SetItem(1, "contact_forename", "Nora")
                   main.SetItem(1, "contact_surname", surname)
                   main.SetItem(1, "company_owner", "dba")
                   address.SetItem(1, "address_address1", "2 Mill Lane")
                   address.SetItem(1, "address_postcode", "LS2 2BB")
               End Sub)
            Dim ok = Ui(Function() CType(form.Controls.Find("cbOK", True).Single(), System.Windows.Forms.Button))
            Dim click = Tasks.Task.Run(Sub() Ui(Sub() ok.PerformClick()))
            Dim box = WaitFor(Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox")), 30)
            Assert.NotNull(box)
            ' Mono's message box paints its text; the text it was given is in its msgbox_text field.
            Dim text = Ui(Function() CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
            Assert.Equal("Please fill in the required fields:" & vbCrLf & "company_compname", text)
            Ui(Sub() box.Close())
            Assert.True(click.Wait(TimeSpan.FromSeconds(30)))
            Assert.True(Ui(Function() form.Visible))
            Assert.Equal(0L, Scalar("select count(*) from dba.contact where surname = ?", surname))

            ' Filled in: the company, its division and the contact are saved with the address, and the contact opens.
            Ui(Sub() main.SetItem(1, "company_compname", "Newrec Ltd"))
            click = Tasks.Task.Run(Sub() Ui(Sub() ok.PerformClick()))
            Assert.True(click.Wait(TimeSpan.FromSeconds(60)), "the save did not end")
            Settle()
            Assert.Equal("Nora|Newrec Ltd|UK|dba|2 Mill Lane|true", CStr(Scalar("select c.forename || '|' || co.compname || '|' || d.opcompany || '|' || d.account_mgr || '|' || a.address1 || '|' || (c.addrno = d.addrno) from dba.contact c join dba.division d on d.divno = c.divno join dba.company co on co.compno = d.compno join dba.address a on a.addrno = c.addrno where c.surname = ?", surname)))
            Assert.False(Ui(Function() form.Visible))
            Dim detail = Ui(Function() _frame.ActiveSheet)
            Assert.Equal("w_sheet_detail_contact", Ui(Function() detail.Name))
            Assert.Equal(CStr(Scalar("select contno from dba.contact where surname = ?", surname)), Ui(Function() detail.Detail.GetObjectId()))
        Finally
            Ui(Sub() If Not form.IsDisposed Then form.Close())
            Execute("delete from dba.address where addrno in (select addrno from dba.contact where surname = ?)", surname)
            Execute("delete from dba.company where compno in (select d.compno from dba.division d join dba.contact c on c.divno = d.divno where c.surname = ?)", surname)
            Execute("delete from dba.division where divno in (select divno from dba.contact where surname = ?)", surname)
            Execute("delete from dba.contact where surname = ?", surname)
        End Try
    End Sub

    <Theory>
    <InlineData("CSV with headers")>
    <InlineData("Other...")>
    Public Sub Backstage_ExportsTheList_ThroughTheSaveDialog(format As String)
        Assert.True(ClickRibbonButton("CONTACTS"))
        Settle()
        Dim file = Path.Combine(Path.GetTempPath(), "weldavancrm-export-" & Guid.NewGuid().ToString("N") & ".csv")
        Try
            ' The ribbon's application button opens the backstage menu; the user picks the format and exports.
            Ui(Sub() _host.Ribbon.RibbonBarElement.ApplicationButtonElement.PerformClick())
            Dim backstage = Ui(Function() FindControls(Of UserControl)(_host).Single(Function(c) c.GetType().Name = "BackstageViewMenu"))
            Assert.True(Ui(Function() backstage.Visible))
            Ui(Sub()
                   Dim formats = CType(backstage.Controls.Find("lstSaveAs", True).Single(), ListBox)
                   formats.SelectedItem = formats.Items.Cast(Of WeldaVan.UI.CustomListBox.ListItem)().Single(Function(i) i.Text = format)
               End Sub)
            Dim export = Ui(Function() CType(backstage.Controls.Find("btnExport", True).Single(), System.Windows.Forms.Button))
            ' The backstage's Export page (the button is on it).
            Ui(Sub()
                   Dim page As Control = export
                   While Not TypeOf page Is RadPageViewPage
                       page = page.Parent
                   End While
                   CType(page.Parent, RadPageView).SelectedPage = CType(page, RadPageViewPage)
               End Sub)
            Assert.True(Ui(Function() export.Visible))
            Dim click = Tasks.Task.Run(Sub() Ui(Sub() export.PerformClick()))
            ' The frame program's pfc_saveas asks for the file.
            Dim dialog = WaitFor(Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso FindControls(Of ComboBox)(f).Any(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)), 30)
            Assert.NotNull(dialog)
            Ui(Sub()
                   FindControls(Of ComboBox)(dialog).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   FindControls(Of System.Windows.Forms.Button)(dialog).First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
               End Sub)
            Assert.True(click.Wait(TimeSpan.FromSeconds(30)), "the export did not end")
            Assert.False(Ui(Function() backstage.Visible))
            Dim lines = IO.File.ReadAllLines(file)
            If format = "CSV with headers" Then Assert.Contains("surname", lines(0))
            Assert.Contains(lines, Function(l) l.Contains("Shelltest"))
        Finally
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' A key pressed on the keyboard: the key-down message goes into Mono's queue of window messages (its XplatUI
    ''' driver), where the message loop hands it to the message filters as Windows does.
    ''' </summary>
    Private Sub PressKey(target As Control, key As Keys)
        Dim xplat = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
        Dim msg = [Enum].ToObject(GetType(Control).Assembly.GetType("System.Windows.Forms.Msg"), &H100)
        Ui(Sub() xplat.GetMethod("PostMessage", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public, Nothing, {GetType(IntPtr), msg.GetType(), GetType(IntPtr), GetType(IntPtr)}, Nothing).Invoke(Nothing, {target.Handle, msg, New IntPtr(CInt(key)), IntPtr.Zero}))
    End Sub

    <Fact>
    Public Sub Backstage_PrintsTheListThroughThePrintDialog_ToThePdfPrinter()
        ' The machine's printer: CUPS with its PDF printer (cups-pdf writes each job to ~/PDF).
        Dim pdfs = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim before = If(Directory.Exists(pdfs), Directory.GetFiles(pdfs, "*.pdf"), New String() {})
        Assert.True(ClickRibbonButton("CONTACTS"))
        Settle()
        Ui(Sub() _host.Ribbon.RibbonBarElement.ApplicationButtonElement.PerformClick())
        Dim backstage = Ui(Function() FindControls(Of UserControl)(_host).Single(Function(c) c.GetType().Name = "BackstageViewMenu"))
        ' The backstage's Print entry: the frame's pfc_print asks for the printer (Mono's print dialog, modal).
        Dim click = Tasks.Task.Run(Sub() Ui(Sub() CType(backstage.Controls.Find("lstPrint", True).Single(), ListBox).SelectedIndex = 0))
        Dim dialog = WaitFor(Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Print"), 30)
        Try
            Assert.NotNull(dialog)
            Ui(Sub() FindControls(Of System.Windows.Forms.Button)(dialog).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick())
            Assert.True(click.Wait(TimeSpan.FromSeconds(30)), "the print did not end")
        Finally
            If dialog IsNot Nothing AndAlso Not click.IsCompleted Then Ui(Sub() dialog.Close())
        End Try
        Dim printed As String() = {}
        Dim deadline = Now.AddSeconds(30)
        Do
            Thread.Sleep(300)
            If Directory.Exists(pdfs) Then printed = Directory.GetFiles(pdfs, "*.pdf").Except(before).ToArray()
        Loop While printed.Length = 0 AndAlso Now < deadline
        Assert.Single(printed)
        Assert.True(New FileInfo(printed(0)).Length > 0)
        IO.File.Delete(printed(0))
    End Sub

    <Fact>
    Public Sub KeyboardShortcut_EscapeClosesTheSelectedWindow()
        Assert.True(ClickRibbonButton("LEADS"))
        Settle()
        Dim list = Ui(Function() _frame.ActiveSheet)
        Dim sheets = Ui(Function() _frame.Sheets.Count())
        ' The user is in the list.
        Ui(Sub() list.Viewer.DataWindowControl.Focus())
        PressKey(list.Viewer.DataWindowControl, Keys.Escape)
        Settle()
        Assert.True(Ui(Function() list.IsDisposed), "Escape left the window open")
        Assert.Equal(sheets - 1, Ui(Function() _frame.Sheets.Count()))
    End Sub

    <Fact>
    Public Sub TitleBarDuplicate_OpensTheSameListAgain()
        Assert.True(ClickRibbonButton("LEADS"))
        Settle()
        Dim list = Ui(Function() _frame.ActiveSheet)
        ' The window's title bar menu: Duplicate.
        Ui(Sub() FindControls(Of WeldaVan.UI.CRM.Controls.TitleBarControl)(list).Single().ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Name = "DuplicateToolStripMenuItem").PerformClick())
        Settle()
        Dim copy = Ui(Function() _frame.ActiveSheet)
        Assert.NotSame(list, copy)
        Assert.Equal(Ui(Function() list.Text), Ui(Function() copy.Text))
        Assert.Equal(Ui(Function() list.Viewer.RowCount), Ui(Function() copy.Viewer.RowCount))
    End Sub

    <Fact>
    Public Sub TasksPanel_ListsTheUsersOverdueRecall_AndOpensItsRecord()
        Execute("insert into dba.contactrecall (contno, recalldate, recalluser, recalltime) values (?, current_date - 1, 'dba', '09:00') on conflict (contno) do update set recalldate = excluded.recalldate, recalluser = excluded.recalluser", ContactNumber)
        ' The panel shows where it was last left; the ribbon's Tasks button brings it back if it was closed.
        If Ui(Function() FindControls(Of WeldaVan.CrmCore.UI.TaskList)(_host).Count()) = 0 Then Assert.True(ClickRibbonButton("TASKSPANEL"))
        Settle()
        Dim tasks = Ui(Function() FindControls(Of WeldaVan.CrmCore.UI.TaskList)(_host).Single())
        ' RefreshList drops a call that comes within 500 ms of the panel's last retrieve.
        Dim item As WeldaVan.CrmCore.UI.TaskListItem = Nothing
        Dim deadline = Now.AddSeconds(30)
        Do
            Thread.Sleep(600)
            Ui(Sub() tasks.RefreshList())
            Settle()
            item = Ui(Function() FindControls(Of WeldaVan.CrmCore.UI.TaskListItem)(tasks).SingleOrDefault(Function(i) i.ObjectType = "contact" AndAlso i.ObjectId = CStr(ContactNumber)))
        Loop While item Is Nothing AndAlso Now < deadline
        Assert.NotNull(item)
        Assert.Equal(Today.AddDays(-1), item.DueDate)
        Assert.Contains("Shelltest", Ui(Function() item.ContactInfo))

        ' A double click on the task opens the record.
        Send(item, &H201UI) : Send(item, &H202UI) : Send(item, &H203UI) : Send(item, &H202UI)
        Settle()
        Assert.Equal("w_sheet_detail_contact", Ui(Function() _frame.ActiveSheet?.Name))
        Assert.Equal(CStr(ContactNumber), Ui(Function() _frame.ActiveSheet.Detail.GetObjectId()))
    End Sub

    <Fact>
    Public Sub BreadcrumbReport_OpensTheRecordsReportWithItsId()
        Execute("insert into dba.lead (leadno, contno, divno, description) values (?, ?, 0, 'Shell test lead') on conflict do nothing", ContactNumber, ContactNumber)
        Ui(Sub() _frame.OpenDetail("contact", CStr(ContactNumber)))
        Settle()
        ' The record's own breadcrumb: its arrow lists the reports of its type (d_list_explorer_reports_all).
        Dim arrow = Ui(Function() FindControls(Of Control)(_frame.ActiveSheet).Last(Function(c) c.Name = "pbArrow"))
        Send(arrow, &H201UI) : Send(arrow, &H202UI)
        Dim host = Ui(Function() arrow.Parent.Parent)
        Dim items = CType(host.GetType().GetField("_reportItems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(host), IDictionary)
        Dim deadline = Now.AddSeconds(30)
        While Ui(Function() items.Count) = 0 AndAlso Now < deadline
            Thread.Sleep(100)
        End While
        Dim leads = Ui(Function() items.Keys.Cast(Of ToolStripMenuItem)().Single(Function(i) i.Text = "Leads"))
        Ui(Sub() leads.PerformClick())
        Settle()
        Dim list = Ui(Function() _frame.ActiveSheet)
        Assert.Equal("Leads", Ui(Function() list.Text))
        Assert.Equal(CStr(ContactNumber), Ui(Function() CStr(CInt(list.Viewer.DataWindowControl.GetItemDouble(1, "lead_contno")))))
    End Sub

    <Fact>
    Public Sub ManageFavourites_AddsAFavourite_ToThePanelAndTheRibbon()
        Execute("delete from dba.system_reportsmenufavs where menuitemid = 'DivisionList'")
        ' The ribbon's Manage button opens the favourites manager (a modal dialog on the shell's thread).
        _host.BeginInvoke(New Action(Sub() ClickRibbonButton("MANAGEFAVOURITES")))
        Dim dialog As Form = Nothing
        Dim deadline = Now.AddSeconds(30)
        While dialog Is Nothing AndAlso Now < deadline
            Thread.Sleep(100)
            dialog = Ui(Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "ManageFavouritesDialog" AndAlso f.Visible))
        End While
        Assert.NotNull(dialog)
        Ui(Sub()
               Dim menu = DirectCast(dialog.Controls.Find("tvMenu", True).Single(), TreeView)
               menu.SelectedNode = menu.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).Single(Function(n) n.Text = "Division list")
               DirectCast(dialog.Controls.Find("btnAdd", True).Single(), Button).PerformClick()
               DirectCast(dialog.Controls.Find("btnSave", True).Single(), Button).PerformClick()
           End Sub)
        Dim closed = WaitClosed(dialog)
        Settle()
        Try
            Assert.True(closed, "the manager stayed open")
            Assert.True(Ui(Function() FindControls(Of TreeView)(_host).Any(Function(t) t.Nodes.Cast(Of TreeNode)().Any(Function(n) n.Text = "Division list"))), "not in the favourites panel")
            Assert.True(Ui(Function() _host.Ribbon.CommandTabs.Cast(Of RibbonTab)().SelectMany(Function(t) t.Items.OfType(Of RadRibbonBarGroup)()).SelectMany(Function(g) g.Items.OfType(Of RadButtonElement)()).Any(Function(b) b.Name = "Favourites_DivisionList")), "not on the ribbon")
        Finally
            Execute("delete from dba.system_reportsmenufavs where menuitemid = 'DivisionList'")
        End Try
    End Sub

    ''' <summary>A report of the reports menu (the ribbon's favourite) opens as the report window with its search item from the menu (d_cache_reportsmenu) and lists its rows.</summary>
    <Fact>
    Public Sub ReportsMenuItem_OpensTheReportWindow_WithItsSearchItemFromTheMenu()
        Execute("insert into dba.contact (contno, forename, surname) values (9410, 'Iris', 'Quayle') on conflict do nothing")
        Try
            Assert.True(ClickRibbonButton("Favourites_ContactList"))
            Dim search = WaitFor(Function() If(_frame.ActiveSheet?.Name = "w_sheet_dotnetreport", FindControls(Of WeldaVan.UI.CRM.Search.Controls.SearchControl)(_frame.ActiveSheet).SingleOrDefault(), Nothing), 30)
            Assert.Equal("Contact list", Ui(Function() search.GetSelectedSearchType().GetCustomSearch().DisplayName))
            WaitForSearch(search)
            Assert.NotNull(WaitFor(Function() FindControls(Of DataGridView)(search).SelectMany(Function(g) g.Rows.Cast(Of DataGridViewRow)()).FirstOrDefault(Function(r) CStr(r.Cells("contact_contno").FormattedValue) = "9410"), 30))
        Finally
            Execute("delete from dba.contact where contno = 9410")
        End Try
    End Sub

    ''' <summary>The browser stand-ins that have a window (Mono keeps every window of the process in its Hwnd table, by handle).</summary>
    Private Function Browsers() As List(Of CefSharp.WinForms.ChromiumWebBrowser)
        Return Ui(Function()
                      Dim hwnd = GetType(Control).Assembly.GetType("System.Windows.Forms.Hwnd")
                      Dim windows = CType(hwnd.GetField("windows", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), Hashtable)
                      SyncLock windows
                          Return windows.Keys.OfType(Of IntPtr)().Select(AddressOf ControlOf).OfType(Of CefSharp.WinForms.ChromiumWebBrowser)().Distinct().ToList()
                      End SyncLock
                  End Function)
    End Function

    Private Shared Function ControlOf(handle As IntPtr) As Control
        Try
            Return Control.FromHandle(handle)
        Catch ex As InvalidCastException
            ' A window subclassed by another NativeWindow (the shell's hold on the frame).
            Return Nothing
        End Try
    End Function

    <Fact>
    Public Sub WebDetail_CreatesTheBrowserForTheWebAppsPage_AndWaitsForItsReadyCall_TheShellStaysUsable()
        ' A record type with no detail screen of its own opens the web app's detail.
        Execute("insert into dba.system_object (objecttype, tableowner, tablename, friendlyname, explorerpicture) values ('webtest', 'dba', 'lead', 'Web test', 5) on conflict do nothing")
        Try
            Dim page = "https://liassets.example/crm/" & CStr(Scalar("select dba.db_webui_version()")) & "/index.html"
            ' The process's first shell made one at its start (InitaliseCef), waiting for the page too.
            Dim before = Browsers()
            WeldaVan.UI.WindowAction.LoadRecordInWeldaVanCRM("webtest", "7")
            Settle()
            Dim sheet = Ui(Function() _frame.ActiveSheet)
            Assert.Equal("w_sheet_detail_webtest", Ui(Function() sheet.Name))
            Dim detail = Ui(Function() FindControls(Of HtmlDetailControl)(sheet).Single())
            Assert.True(Ui(Function() detail.Visible))
            Assert.Equal("7", detail.GetObjectId())
            Dim browser As CefSharp.WinForms.ChromiumWebBrowser = Nothing
            Dim deadline = Now.AddSeconds(30)
            Do
                Thread.Sleep(200)
                browser = Browsers().Except(before).SingleOrDefault()
            Loop While browser Is Nothing AndAlso Now < deadline
            Assert.NotNull(browser)
            Assert.Equal(page, browser.Address)
            Assert.True(Ui(Function() browser.IsBrowserInitialized))
            Assert.IsType(Of WeldaVan.CrmCore.Cef.Browser.AppHostChannel)(browser.JavascriptObjects("AppHost"))
            ' Only the page's script calls AppHost.Ready; until then the browser is not placed in the detail.
            Assert.Null(Ui(Function() browser.Parent))
            ' The wait is on a pool thread: the shell goes on (a list opens).
            Assert.True(ClickRibbonButton("DIVISIONS"))
            Settle()
            Assert.Equal("w_sheet_list", Ui(Function() _frame.ActiveSheet.Name))
        Finally
            Execute("delete from dba.system_object where objecttype = 'webtest'")
        End Try
    End Sub

    <Fact>
    Public Sub Dashboard_ShowsTheBrowserAtItsAddressInTheWindow_AnotherAddressLoadsInTheSameBrowser()
        ' The frame program's dashboard window: a sheet holding the dashboard control, given its address.
        Dim dashboard = Ui(Function()
                               Dim sheet As New Sheet(_frame, "w_sheet_dashboard", "Dashboard")
                               _frame.Client.Activate(sheet)
                               Dim control As New DashboardControl()
                               control.Initialise(sheet.Handle.ToInt32())
                               control.SetUrl("https://crm.example/dashboard/sales")
                               Return control
                           End Function)
        Dim browser = Ui(Function() FindControls(Of CefSharp.WinForms.ChromiumWebBrowser)(dashboard).Single())
        Assert.Equal("https://crm.example/dashboard/sales", browser.Address)
        Assert.True(Ui(Function() browser.Visible AndAlso dashboard.Visible AndAlso browser.IsBrowserInitialized))
        Assert.Equal(Ui(Function() dashboard.ClientSize), Ui(Function() browser.Size))
        Ui(Sub() dashboard.SetUrl("https://crm.example/dashboard/service"))
        Assert.Same(browser, Ui(Function() FindControls(Of CefSharp.WinForms.ChromiumWebBrowser)(dashboard).Single()))
        Assert.Equal("https://crm.example/dashboard/service", browser.Address)
    End Sub

    ''' <summary>A click on a link of the window (the link label's LinkClicked).</summary>
    Private Shared Sub ClickLink(window As Control, name As String)
        Dim link = window.Controls.Find(name, True).Single()
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(Nothing)})
    End Sub

    <Fact>
    Public Sub ClearData_DeletesTheProfileConfiguration_AndTheProfileServiceWritesItAnewForTheContact()
        ' The contact of the sign-in (a saved login has none): the fixture's contact 1.
        Dim client = CType(GetType(CrmHostForm).GetProperty("ClientInfo", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(_host), WeldaVan.STS.ClientInfo)
        client.Contno = 1
        client.CWSKey = ServiceFixture.CwsKey
        Dim before = If(IO.File.Exists(_fx.ProfilesXml), IO.File.GetLastWriteTimeUtc(_fx.ProfilesXml), Date.MinValue)
        Thread.Sleep(1100)
        ' The backstage's Clear data link opens the dialog (modal, on the shell's thread).
        Ui(Sub() _host.Ribbon.RibbonBarElement.ApplicationButtonElement.PerformClick())
        Dim backstage = Ui(Function() FindControls(Of UserControl)(_host).Single(Function(c) c.GetType().Name = "BackstageViewMenu"))
        _host.BeginInvoke(New Action(Sub() ClickLink(backstage, "llblClearData")))
        Dim dialog = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of ClearDataDialog)().FirstOrDefault(Function(f) f.Visible), 30)
        Assert.NotNull(dialog)
        Ui(Sub()
               ClickLink(dialog, "llblSelectNone")
               CType(dialog.Controls.Find("chkProfilesXml", True).Single(), CheckBox).Checked = True
               CType(dialog.Controls.Find("cbApply", True).Single(), Button).PerformClick()
           End Sub)
        Try
            Assert.True(IO.File.Exists(_fx.ProfilesXml))
            Assert.True(IO.File.GetLastWriteTimeUtc(_fx.ProfilesXml) > before)
            Assert.Contains("Test Contact", IO.File.ReadAllText(_fx.ProfilesXml))
            ' Only the profiles were cleared: the other items were left.
            Assert.False(Ui(Function() CType(dialog.Controls.Find("chkLogs", True).Single(), CheckBox).Checked))
        Finally
            Ui(Sub() dialog.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Backstage_ListsTheOperatingCompaniesAndTheLogin_AboutShowsTheApisVersion()
        Ui(Sub() _host.Ribbon.RibbonBarElement.ApplicationButtonElement.PerformClick())
        Dim backstage = Ui(Function() FindControls(Of UserControl)(_host).Single(Function(c) c.GetType().Name = "BackstageViewMenu"))
        ' The operating companies of the database, code and name (the shipped one: UK).
        Dim opcos = Ui(Function() backstage.Controls.Find("pnlOpcos", True).Single().Controls.Cast(Of Control)().Select(Function(p) String.Join("|", p.Controls.Cast(Of Control)().Reverse().Select(Function(l) l.Text))).ToList())
        Assert.Contains("UK|" & CStr(Scalar("select opco_desc from dba.homecurrency where opco_code = 'UK'")), opcos)
        Assert.Equal("Connected to Profile 1", Ui(Function() backstage.Controls.Find("lblConnectedTo", True).Single().Text))
        Assert.Equal("consolidated", Ui(Function() backstage.Controls.Find("lblPublisher", True).Single().Text))

        ' About (a modal dialog on the shell's thread).
        _host.BeginInvoke(New Action(Sub() CType(backstage.Controls.Find("btnAboutCRM", True).Single(), Button).PerformClick()))
        Dim about = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of AboutDialog)().FirstOrDefault(Function(f) f.Visible), 30)
        Assert.NotNull(about)
        Try
            Assert.Equal("Prospect CRM © (" & WeldaVan.Utilities.FormatVersionNumber(App.SharedInstance.GetVersionFromApp()) & ")", Ui(Function() about.Controls.Find("lblVersion", True).Single().Text))
            Ui(Sub() CType(about.Controls.Find("btnOK", True).Single(), Button).PerformClick())
            Assert.True(WaitClosed(about))
        Finally
            Ui(Sub() If Not about.IsDisposed AndAlso about.Visible Then about.Close())
        End Try
    End Sub

    ''' <summary>Waits until the search control's search (on a thread of its own) has ended: its results are in.</summary>
    Private Sub WaitForSearch(control As Control)
        Dim searching = control.GetType().GetField("_searching", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim deadline = Now.AddSeconds(30)
        Settle()
        While Ui(Function() CBool(searching.GetValue(control))) AndAlso Now < deadline
            Thread.Sleep(200)
        End While
    End Sub

    <Fact>
    Public Sub MultiLineOrderEntry_QuantitiesEnteredOnSeveralLines_AreAddedToTheQuote()
        Dim prefix = "ML" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
        Dim quote = CInt(Scalar("select coalesce(max(quoteno), 0) + 1000 from dba.quotehdr"))
        Execute("insert into dba.quotehdr (quoteno, opco_code) values (?, 'UK')", quote)
        For Each p In {"A", "B", "C"}
            Execute("insert into dba.proditem (opco_code, prodref, proddesc, prodsell, selldecimals, prodcost, costdecimals) values ('UK', ?, ?, 1250, 2, 500, 2)", prefix & p, "Mloe " & p)
        Next
        ' The installation's quote product search: a custom product search over the quote product report.
        Dim searchId = CInt(Scalar("select coalesce(max(searchid), 0) + 1 from dba.system_customsearch"))
        Execute("insert into dba.system_customsearch (searchid, objecttype, displayname, reportid, argumentsform, querymode, sequence) values (?, 'proditem', 'Quote products', 'd_list_proditem_forquote', '', '0', 1)", searchId)
        ' The process keeps the cache's section hashes from its start (its refresh thread reloads them once a minute):
        ' reloaded as the program does, the custom searches are read anew instead of from a copy an earlier test cached.
        App.SharedInstance.GetCacheManager().ReloadCache()
        Dim result As Integer = -2
        Dim dialog As WeldaVan.UI.CRM.Search.ReportDialog = Nothing
        Try
            ' The quote window's product search (as the frame program opened it): the product search dialog with the
            ' quote's multi-line order entry service (a modal dialog on the shell's thread).
            _host.BeginInvoke(New Action(Sub()
                                             Dim search = New WeldaVan.CrmCore.Search.ComSearchFactory().GetSearchDialog("proditem")
                                             Dim service As New WeldaVan.CrmCore.Search.MultiLineOrderEntrySearchService()
                                             service.SetQuoteNo(quote)
                                             search.SetService(service)
                                             result = search.ShowDialog()
                                         End Sub))
            dialog = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.UI.CRM.Search.ReportDialog)().FirstOrDefault(Function(f) f.Visible), 30)
            Assert.NotNull(dialog)
            Dim control = Ui(Function() dialog.GetSearchControl())
            Dim multiLine = Ui(Function()
                                   Dim searches = CType(control.Controls.Find("cmbSearches", True).Single(), ComboBox)
                                   searches.SelectedIndex = searches.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString() = "Quote products")
                                   ' Multi-line entry is offered for a report with a quantity column.
                                   Return FindControls(Of CheckBox)(dialog).Single(Function(c) c.Text = "Enable Multi-Line Entry")
                               End Function)
            Assert.True(Ui(Function() multiLine.Enabled))
            ' The search picked runs at once with the box's text; a search started while one runs stops it instead.
            WaitForSearch(control)
            Ui(Sub()
                   multiLine.Checked = True
                   control.Controls.Find("txtSearch", True).Single().Text = prefix
                   control.PerformSearch()
               End Sub)
            WaitForSearch(control)
            Dim viewer = Ui(Function() FindControls(Of WeldaVan.UI.DataWindow.ReportViewer)(dialog).First(Function(v) v.Visible AndAlso v.DataWindowControl.GetControls().Contains("quotelne_qty")))
            Assert.Equal(3, Ui(Function() viewer.RowCount))
            ' The quantity column is shown for entry; the user gives two of the three products a quantity.
            Assert.Equal("1", Ui(Function() viewer.Describe("quotelne_qty.Visible")))
            Ui(Sub()
                   viewer.SetItem(1, "quotelne_qty", 3)
                   viewer.SetItem(3, "quotelne_qty", 2)
                   dialog.ButtonOK.PerformClick()
               End Sub)
            Dim deadline = Now.AddSeconds(30)
            While result = -2 AndAlso Now < deadline
                Thread.Sleep(200)
            End While
            ' The lines went to the quote; the dialog closed without a single pick.
            Assert.Equal(0, result)
            Dim lines As New List(Of String)
            Using c As New OdbcConnection("DSN=WeldaVanCRM;UID=dba;PWD=sql")
                c.Open()
                Using cmd = c.CreateCommand()
                    cmd.CommandText = "select cn_ref, ""desc"", qty, price from dba.quotelne where quoteno = ? order by lineno"
                    cmd.Parameters.Add(New OdbcParameter With {.Value = quote})
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            lines.Add(String.Join("|", r.GetString(0), r.GetString(1), CDec(r.GetValue(2)).ToString("0"), r.GetValue(3)))
                        End While
                    End Using
                End Using
            End Using
            Assert.Equal({prefix & "A|Mloe A|3|1250", prefix & "C|Mloe C|2|1250"}, lines)
        Finally
            If dialog IsNot Nothing Then Ui(Sub() If Not dialog.IsDisposed AndAlso dialog.Visible Then dialog.Close())
            Execute("delete from dba.quotelne where quoteno = ?", quote)
            Execute("delete from dba.quotehdr where quoteno = ?", quote)
            Execute("delete from dba.proditem where prodref like ?", prefix & "%")
            Execute("delete from dba.system_customsearch where searchid = ?", searchId)
        End Try
    End Sub

    <Fact>
    Public Sub Backstage_LoadedPlugins_ListsThePluginsTheShellKnows_AndTheCustomEbfsApplied()
        ' A custom EBF's script has added its row.
        Execute("insert into dba.system_customebf (ebfname, ebfversion, ebfdesc) values ('t35 ebf', '7.2.0 EBF 1', 'Quote totals') on conflict do nothing")
        Ui(Sub() _host.Ribbon.RibbonBarElement.ApplicationButtonElement.PerformClick())
        Dim backstage = Ui(Function() FindControls(Of UserControl)(_host).Single(Function(c) c.GetType().Name = "BackstageViewMenu"))
        ' The link opens the list (a modal dialog on the shell's thread).
        _host.BeginInvoke(New Action(Sub() ClickLink(backstage, "llblLoadedPlugins")))
        Dim dialog = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.CrmCore.Integration.LoadedPluginsForm)().FirstOrDefault(Function(f) f.Visible), 30)
        Assert.NotNull(dialog)
        Try
            Dim plugins = Ui(Function() CType(dialog.Controls.Find("rvPlugins", True).Single(), WeldaVan.UI.DataWindow.ReportViewer))
            Assert.Equal({"pluginname", "pluginstatus", "pluginversion", "plugindesc"}, Ui(Function() plugins.DataWindowControl.GetControls().Where(Function(c) c.StartsWith("plugin") AndAlso Not c.EndsWith("_t")).ToArray()))
            ' Behind the xml_api licence no plug-in is loaded (the host's plug-in details are empty): the list is empty.
            Assert.Equal("", _host.GetEventManager().GetPluginDetails())
            Assert.Equal(0, Ui(Function() plugins.RowCount))
            Dim ebfs = Ui(Function() CType(dialog.Controls.Find("rvEbfs", True).Single(), WeldaVan.UI.DataWindow.ReportViewer))
            Dim row = Ui(Function() ebfs.DataWindowControl.FindRow("ebfname = 't35 ebf'", 1, ebfs.RowCount))
            Assert.True(row > 0)
            Assert.Equal("7.2.0 EBF 1|Quote totals", Ui(Function() ebfs.GetItem(row, "ebfversion") & "|" & ebfs.GetItem(row, "ebfdesc")))
        Finally
            Ui(Sub() CType(dialog.Controls.Find("cbClose", True).Single(), Button).PerformClick())
            Execute("delete from dba.system_customebf where ebfname = 't35 ebf'")
        End Try
        Assert.True(WaitClosed(dialog))
    End Sub

    <Fact>
    Public Sub Backstage_LicensedModulesAndConnectedUsersOpenTheirLists_PluginEventsListsTheRegistrations()
        Ui(Sub() _host.Ribbon.RibbonBarElement.ApplicationButtonElement.PerformClick())
        Dim backstage = Ui(Function() FindControls(Of UserControl)(_host).Single(Function(c) c.GetType().Name = "BackstageViewMenu"))
        ' View licensed modules: a popup above the backstage listing dba.modules' licensed rows (none shipped).
        Ui(Sub() ClickLink(backstage, "llblLicensedModules"))
        Settle()
        Dim modules = Ui(Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Name = "w_popup_dwinfo"))
        Assert.Equal("Licensed System Modules", Ui(Function() modules.Text))
        Assert.True(Ui(Function() modules.Visible AndAlso modules.Owner Is _host))
        Assert.Equal(0, Ui(Function() FindControls(Of WeldaVan.UI.DataWindow.ReportViewer)(modules).Single().RowCount))
        Ui(Sub() modules.Close())
        ' Connected users: this test's own connection is among them.
        Ui(Sub() ClickLink(backstage, "llblConnectedUsers"))
        Settle()
        Dim users = Ui(Function() _frame.ActiveSheet)
        Assert.Equal("Connected Users", Ui(Function() users.Text))
        Assert.Contains("dba", Ui(Function() Enumerable.Range(1, users.Viewer.RowCount).Select(Function(r) CStr(users.Viewer.GetItem(r, "userid"))).ToList()))
        ' Recent records (Ctrl+Shift+R's action): the user's history only.
        Execute("insert into dba.recentobjects (usercode, objecttype, objectid, lastaccessed) values ('dba', 'contact', '8101', now()), ('t27other', 'contact', '8102', now()) on conflict do nothing")
        Try
            Ui(Sub() GetType(WeldaVan.CrmCore.Application.CRM).GetMethod("ProcessAction", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, {"pfc_open:w_sheet_list_recentrecords"}))
            Settle()
            Dim recent = Ui(Function() _frame.ActiveSheet)
            Assert.Equal("Recent Records", Ui(Function() recent.Text))
            Dim ids = Ui(Function() Enumerable.Range(1, recent.Viewer.RowCount).Select(Function(r) CStr(recent.Viewer.GetItem(r, "recentobjects_objectid"))).ToList())
            Assert.Contains("8101", ids)
            Assert.DoesNotContain("8102", ids)
        Finally
            Execute("delete from dba.recentobjects where objectid in ('8101', '8102')")
        End Try

        ' Loaded plug-ins > View plug-in events (modal dialogs on the shell's thread).
        _host.BeginInvoke(New Action(Sub() ClickLink(backstage, "llblLoadedPlugins")))
        Dim plugins = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.CrmCore.Integration.LoadedPluginsForm)().FirstOrDefault(Function(f) f.Visible), 30)
        Assert.NotNull(plugins)
        _host.BeginInvoke(New Action(Sub() ClickLink(plugins, "llViewPluginEvents")))
        Dim events = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.CrmCore.Integration.PluginEventsForm)().FirstOrDefault(Function(f) f.Visible), 30)
        Try
            Assert.NotNull(events)
            Dim list = Ui(Function() CType(events.Controls.Find("rvMain", True).Single(), WeldaVan.UI.DataWindow.ReportViewer))
            Assert.Equal({"pluginname", "eventid", "pluginnumber"}, Ui(Function() list.DataWindowControl.GetControls().Where(Function(c) Not c.EndsWith("_t")).ToArray()))
            ' Behind the xml_api licence no plug-in registered an event.
            Assert.Equal(0, Ui(Function() list.RowCount))
        Finally
            Ui(Sub()
                   events?.Close()
                   plugins.Close()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheFrame_ClosesTheShell()
        Ui(Sub() _frame.Close())
        Assert.True(_ui.Join(TimeSpan.FromSeconds(30)) OrElse _host.IsDisposed, "the shell stayed open")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If _host IsNot Nothing AndAlso Not _host.IsDisposed Then _host.Invoke(Sub() If _frame.IsDisposed Then _host.ForceClose() Else _frame.Close())
        Catch ex As Exception
        End Try
        _ui.Join(TimeSpan.FromSeconds(30))
        If App.SharedInstance.IsConnected() Then App.SharedInstance.DisconnectXMLAPI()
    End Sub
End Class
