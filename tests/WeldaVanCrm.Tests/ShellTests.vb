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
        Using c As New OdbcConnection("DSN=WeldaVanCRM;UID=dba;PWD=sql")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = "insert into dba.contact (contno, divno, forename, surname) values (?, 0, 'Start', 'Shelltest') on conflict do nothing"
                cmd.Parameters.Add(New OdbcParameter With {.Value = ContactNumber})
                cmd.ExecuteNonQuery()
            End Using
        End Using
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

    Private Function Ui(Of T)(work As Func(Of T)) As T
        Return CType(_host.Invoke(work), T)
    End Function

    Private Sub Ui(work As Action)
        _host.Invoke(work)
    End Sub

    ''' <summary>Lets the UI thread handle what was posted to it.</summary>
    Private Sub Settle()
        Ui(Sub() System.Windows.Forms.Application.DoEvents())
    End Sub

    Private Function ClickRibbonButton(code As String) As Boolean
        Return Ui(Function()
                      For Each tab As RibbonTab In _host.Ribbon.CommandTabs
                          For Each group As RadRibbonBarGroup In tab.Items
                              For Each button In group.Items.OfType(Of RadButtonElement)()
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
        ' The shell closes a window by sending it WM_CLOSE, as the tab's close button does.
        Ui(Sub() WeldaVan.UI.Native.NativeMethods.SendMessage(list.Handle, 16UI, IntPtr.Zero, IntPtr.Zero))
        Settle()
        Assert.True(Ui(Function() list.IsDisposed))
        Assert.Equal(before - 1, Ui(Function() _frame.Sheets.Count()))
    End Sub

    <Fact>
    Public Sub ClosingTheFrame_ClosesTheShell()
        Ui(Sub() _frame.Close())
        Settle()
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
