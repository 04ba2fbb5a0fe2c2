Imports Telerik.WinControls

''' <summary>
''' The shell's edit keys (028 CRM.Copy and ExecCommand, through IECommands and the window calls) on a detail's field
''' and on a list, and the Telephony tab's call history report (database/rows/110_shell3.sql).
''' </summary>
Partial Public Class ShellTests

    ''' <summary>Ctrl+key as the keyboard gives it to the shortcut manager (the application's message filter); True when the shell handled it, so the key goes no further.</summary>
    Private Function CtrlKey(key As Keys, focused As Control) As Boolean
        Return Ui(Function() CBool(GetType(RadShortcutManager).GetMethod("ProcessKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(RadShortcutManager.Instance, {key, Keys.Control, focused})))
    End Function

    <Fact>
    Public Sub EditKeys_CopySelectAllAndPaste_ActOnTheDetailsFieldAndOnAList()
        InsertDetailRows()
        Execute("update dba.lead set description = 'Oak staircase', salesperson = null where leadno = 7001")
        Dim sheet = OpenRecord("lead", "7001")
        ShownFields(sheet)
        Dim grid = Ui(Function() FindControls(Of DataGridView)(sheet).First())
        ' A click in the description cell, then Ctrl+C: the cell's text is copied and the letter does not land in it.
        Ui(Sub()
               grid.Focus()
               grid.CurrentCell = grid.Rows(0).Cells("lead_description")
               Clipboard.SetText("before")
           End Sub)
        Assert.True(CtrlKey(Keys.C, grid))
        Assert.Equal("Oak staircase", Ui(Function() Clipboard.GetText()))
        Assert.False(Ui(Function() grid.IsCurrentCellInEditMode))
        ' Ctrl+A selects the field's text in its edit box; Ctrl+V pastes over it.
        Assert.True(CtrlKey(Keys.A, grid))
        Dim edit = Ui(Function() CType(grid.EditingControl, TextBox))
        Assert.Equal("Oak staircase", Ui(Function() edit.SelectedText))
        Ui(Sub() Clipboard.SetText("Oak handrail"))
        Assert.True(CtrlKey(Keys.V, edit))
        Assert.Equal("Oak handrail", Ui(Function() edit.Text))
        ' An empty field copies nothing, and that is no error.
        Ui(Sub()
               grid.EndEdit()
               grid.CurrentCell = grid.Rows(0).Cells("lead_salesperson")
           End Sub)
        Assert.True(CtrlKey(Keys.C, grid))
        Assert.Equal("Oak handrail", Ui(Function() Clipboard.GetText()))

        ' A list: Ctrl+C copies the current cell, again when the clipboard holds that text already; Ctrl+A selects every row.
        Assert.True(ClickRibbonButton("LEADS"))
        Settle()
        Dim list = Ui(Function() _frame.ActiveSheet)
        Dim rows = Ui(Function() FindControls(Of DataGridView)(list).Single())
        Dim row = Ui(Function() list.Viewer.DataWindowControl.FindRow("lead_leadno = 7001", 1, list.Viewer.RowCount))
        Ui(Sub()
               rows.Focus()
               rows.CurrentCell = rows.Rows(row - 1).Cells("lead_leadno")
           End Sub)
        Assert.True(CtrlKey(Keys.C, rows))
        Assert.True(CtrlKey(Keys.C, rows))
        Assert.Equal("7001", Ui(Function() Clipboard.GetText()))
        Assert.True(CtrlKey(Keys.A, rows))
        Assert.Equal(Ui(Function() list.Viewer.RowCount), Ui(Function() Enumerable.Range(1, list.Viewer.RowCount).Count(Function(r) list.Viewer.DataWindowControl.IsSelected(r))))
    End Sub

    <Fact>
    Public Sub TelephonyTab_CallHistory_OpensTheReport_SearchedByNumberAndUser()
        Dim number = "0115 496 " & New Random().Next(1000, 9999)
        Execute("insert into dba.telephony_history (calltype, telephonenumber, starttime, endtime, userid) values (3, ?, now(), now(), 'dba'), (2, ?, now(), now(), 't35other')", number, number)
        Dim click = Threading.Tasks.Task.Run(Function() ClickRibbonButton("TELEPHONY CALL HISTORY"))
        Dim dialog = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.UI.CRM.Search.ReportDialog)().FirstOrDefault(Function(f) f.Visible), 30)
        Try
            Assert.NotNull(dialog)
            Assert.Equal("Telephony History", Ui(Function() dialog.Text))
            Dim search = Ui(Function() dialog.GetSearchControl())
            Dim arguments = WaitFor(Function() search.Controls.Find("rvArguments", True).OfType(Of WeldaVan.UI.DataWindow.ReportViewer)().FirstOrDefault(Function(v) v.RowCount = 1), 30)
            Dim results = Ui(Function() search.Controls.Find("rvResults", True).OfType(Of WeldaVan.UI.DataWindow.ReportViewer)().Single())
            Dim rows = Function() Enumerable.Range(1, results.RowCount).Select(Function(r) results.GetItem(r, "calltype") & "|" & results.GetItem(r, "telephonenumber") & "|" & results.GetItem(r, "userid")).ToList()
            ' Opened, it searches with the arguments offered: any number, the signed-in user's calls.
            Assert.Equal("dba", Ui(Function() CStr(arguments.GetItem(1, "as_userid"))))
            Dim found = WaitFor(Function() If(results.RowCount > 0, rows(), Nothing), 30)
            Assert.Contains("Missed|" & number & "|dba", found)
            Assert.DoesNotContain("Outgoing|" & number & "|t35other", found)
            ' Searched by the number.
            Ui(Sub()
                   arguments.SetItem(1, "as_number", number)
                   search.PerformSearch()
               End Sub)
            Assert.Equal({"Missed|" & number & "|dba"}, WaitFor(Function() If(results.RowCount = 1, rows(), Nothing), 30))
        Finally
            If dialog IsNot Nothing Then Ui(Sub() dialog.Close())
            Execute("delete from dba.telephony_history where telephonenumber = ?", number)
        End Try
        Assert.True(click.Wait(TimeSpan.FromSeconds(30)))
    End Sub
End Class
