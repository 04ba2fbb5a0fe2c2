Imports System.Reflection
Imports Telerik.WinControls.UI
Public Class CollectLogger
    Inherits WeldaVan.Configuration.FileLogger
    Public Shared Lines As New List(Of String)
    Public Sub New()
        MyBase.New(False)
    End Sub
    Public Overrides Sub WriteLine(as_text As String)
        SyncLock Lines
            Lines.Add(as_text)
        End SyncLock
    End Sub
End Class
<Collection("profile service")>
Public Class ZzDebug
    Inherits ShellTests
    Public Sub New(fx As ServiceFixture)
        MyBase.New(fx)
    End Sub
    Private Shared Function FindFrame(root As Control) As CrmFrame
        For Each child As Control In root.Controls
            If TypeOf child Is CrmFrame Then Return DirectCast(child, CrmFrame)
            Dim found = FindFrame(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function
    <Fact>
    Public Sub Dbg()
        Dim app = WeldaVan.App.SharedInstance
        app.GetType().GetMethod("SetLogger", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, {New CollectLogger()})
        WeldaVan.UI.ErrorHandler.ExceptionManager.ExceptionOutputMode = WeldaVan.UI.ErrorHandler.ExceptionOutputMode.LogFileOnly
        Dim host = WeldaVan.CrmCore.UI.CrmHostForm.Instance
        Dim frame = CType(host.Invoke(Function() FindFrame(host)), CrmFrame)
        Dim log As New List(Of String)
        Dim r = host.BeginInvoke(Sub()
                                     For Each tab As RibbonTab In host.Ribbon.CommandTabs
                                         For Each group As RadRibbonBarGroup In tab.Items
                                             For Each button In group.Items.OfType(Of RadButtonElement)()
                                                 log.Add(tab.Name & "/" & group.Name & "/" & button.Name)
                                                 If button.Name = "CONTACTS" Then button.PerformClick()
                                             Next
                                         Next
                                     Next
                                 End Sub)
        log.Add("click done: " & r.AsyncWaitHandle.WaitOne(30000))
        r = host.BeginInvoke(Sub() log.Add("sheets: " & String.Join(",", frame.Sheets.Select(Function(s) s.Name & ":" & s.Text & ":" & If(s.Viewer Is Nothing, "-", CStr(s.Viewer.RowCount))))))
        log.Add("q done: " & r.AsyncWaitHandle.WaitOne(30000))
        If r.IsCompleted Then
            r = host.BeginInvoke(Sub()
                                     Try
                                         frame.OpenDetail("contact", "990901")
                                         log.Add("opened")
                                     Catch ex As Exception
                                         log.Add("OPEN FAILED " & ex.ToString())
                                     End Try
                                 End Sub)
            log.Add("load done: " & r.AsyncWaitHandle.WaitOne(60000))
            r = host.BeginInvoke(Sub() log.Add("sheets: " & String.Join(",", frame.Sheets.Select(Function(s) s.Name & ":" & s.Text))))
            log.Add("q2 done: " & r.AsyncWaitHandle.WaitOne(30000))
        End If
        SyncLock CollectLogger.Lines
            log.AddRange(CollectLogger.Lines)
        End SyncLock
        Assert.True(False, String.Join(vbLf & "----" & vbLf, log))
    End Sub
End Class
