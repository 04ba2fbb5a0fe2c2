' The tests set the machine's EventSpyEnabled value and the user's EventSpy settings, raise events
' through EventManager and inspect the spy's forms. The constructor records five user settings and
' the machine value. Dispose closes the spy forms still open and turns the handler off. It then
' writes the settings back, rebuilds both pause lists from the saved strings and restores the
' machine value. Event data is passed through new EventMessage instances. The tests rely on a
' message filled before ProcessEvent being seen by the manager, and on edits being seen by a later
' message.
Imports Microsoft.Win32
Imports WeldaVan.CrmCore.Integration
Imports WeldaVan.XmlApi

''' <summary>
''' The event spy as the shell runs it: 028's EventManager opens the spy when the machine enables it
''' and the user's AutoLoad setting says so, records each event it handles, and stops at the events
''' the options list for a pause. The machine's and user's settings are put back after each test.
''' </summary>
Public Class EventSpyTests
    Implements IDisposable

    Private Const SPY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\EventSpy"
    Private ReadOnly _saved As New Dictionary(Of String, String)
    ''' <summary>
    ''' Read when the test object is built; if the value is absent, Dispose writes "0" in its place.
    ''' </summary>
    Private ReadOnly _savedEnabled As Object = Registry.GetValue(SPY_KEY, "EventSpyEnabled", Nothing)

    Public Sub New()
        For Each name In {"Active", "AutoLoad", "OnTop", "PauseBeforeEvents", "PauseAfterEvents"}
            ' A setting that does not exist is saved as "" and written back as "".
            _saved(name) = Interaction.GetSetting("WeldaVan CRM", "EventSpy", name, "")
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList takes a copy first, because closing forms changes OpenForms while it is being
        ' enumerated.
        For Each form In System.Windows.Forms.Application.OpenForms.OfType(Of Form).Where(Function(f) f.GetType.Namespace = "WeldaVan.CrmCore.EventSpy").ToList()
            form.Close()
        Next
        EventSpyHandler.Active = False
        For Each pair In _saved
            Interaction.SaveSetting("WeldaVan CRM", "EventSpy", pair.Key, pair.Value)
        Next
        ' Splitting on "|" with empty entries removed means an empty saved string restores an
        ' empty set.
        EventSpyHandler.SetPauseEvents(PauseEventType.Before, New HashSet(Of String)(_saved("PauseBeforeEvents").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)))
        EventSpyHandler.SetPauseEvents(PauseEventType.After, New HashSet(Of String)(_saved("PauseAfterEvents").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)))
        Registry.SetValue(SPY_KEY, "EventSpyEnabled", If(_savedEnabled, "0"))
    End Sub

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Sub SetEventData(name As String, value As String)
        ' A new message is cleared and given one item; the event raised afterwards still sees it.
        Dim message As New EventMessage()
        message.ClearData()
        message.SetDataString(name, value)
    End Sub

    <Fact>
    Public Sub SpyWindowListsEventsAsTheShellRaisesThemAndFromTheSavedLog()
        Registry.SetValue(SPY_KEY, "EventSpyEnabled", "1")
        EventSpyHandler.SaveSetting("AutoLoad", "1")
        EventSpyHandler.SaveSetting("Active", "1")
        ' The log is reset so that the tree and the saved log hold only this test's event.
        EventSpyHandler.ResetEventLog()

        ' Constructing the manager opens the spy, because the machine enables it and AutoLoad is
        ' "1". Single fails unless exactly one spy form is open.
        Dim manager As New EventManager()
        Dim spy = System.Windows.Forms.Application.OpenForms.OfType(Of EventSpyForm)().Single()
        ' Lets the form's queued messages run before the event is raised.
        System.Windows.Forms.Application.DoEvents()

        SetEventData("contno", "42")
        manager.ProcessEvent("Test.Spy.Event")

        Dim tree = Find(Of TreeView)(spy, "tvEvents")
        ' The newest event is the last node, and its name is lowercased. Its child holds the data
        ' name in Text and the value in Tag.
        Dim node = tree.Nodes(tree.Nodes.Count - 1)
        Assert.Equal("test.spy.event", node.Text)
        Assert.Equal("contno", node.Nodes(0).Text)
        Assert.Equal("42", node.Nodes(0).Tag)
        ' The log is the suite's own file in the temp folder.
        Assert.Contains("E|test.spy.event", IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetTempPath(), "WeldaVan CRM Event Spy.0")))

        ' A spy window opened later reads the same events back from the log.
        spy.Close()
        Using reopened As New EventSpyForm()
            reopened.Show()
            ' After the reset and one event, the reopened window must read back exactly one node.
            Dim saved = Find(Of TreeView)(reopened, "tvEvents").Nodes.Cast(Of TreeNode).Single()
            Assert.Equal("test.spy.event", saved.Text)
            Assert.Equal("42", saved.Nodes(0).Tag)
        End Using
    End Sub

    <Fact>
    Public Sub PauseBeforeAnEventLetsItsDataBeEditedThenContinues()
        EventSpyHandler.SetPauseEvents(PauseEventType.Before, New HashSet(Of String) From {"Test.Pause.Event"})
        SetEventData("contno", "42")

        Dim paused As Boolean = False
        ' The Windows Forms timer ticks while ProcessEvent waits on the pause form. It stops on
        ' the first tick that finds the form visible, so the edit happens only once.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim form = System.Windows.Forms.Application.OpenForms.OfType(Of PauseEventForm)().FirstOrDefault()
                If form Is Nothing OrElse Not form.Visible Then Return
                timer.Stop()
                paused = True
                Dim grid = Find(Of DataGridView)(form, "dgvMain")
                Assert.Equal("contno", grid.Rows(0).Cells(0).Value)
                ' Setting the value cell to "43" before OK is what makes the data read back as
                ' "43" below.
                grid.Rows(0).Cells(1).Value = "43"
                Find(Of Button)(form, "cbOK").PerformClick()
            End Sub
        timer.Start()

        Assert.Equal(1, New EventManager().ProcessEvent("Test.Pause.Event"))

        Assert.True(paused)
        Assert.Equal("43", New EventMessage().GetDataValueString("contno"))
    End Sub

    <Fact>
    Public Sub OptionsSaveThePauseListsInLowerCase()
        EventSpyHandler.SetPauseEvents(PauseEventType.Before, New HashSet(Of String) From {"contact.open.before"})
        EventSpyHandler.SetPauseEvents(PauseEventType.After, New HashSet(Of String))
        Using options As New OptionsForm()
            options.Show()
            Dim before = Find(Of DataGridView)(options, "dgvBefore")
            before.Rows.Add(New Object() {"Application.Login.After"})
            ' A blank row, which must not reach the saved list.
            before.Rows.Add(New Object() {"  "})
            Find(Of DataGridView)(options, "dgvAfter").Rows.Add(New Object() {"Contact.Save.After"})
            Find(Of Button)(options, "cbOK").PerformClick()
            Assert.Equal(DialogResult.OK, options.DialogResult)
        End Using

        ' Lists are saved lowercased and in order: the existing entry first, then the added one,
        ' with the blank dropped.
        Assert.Equal({"contact.open.before", "application.login.after"}, EventSpyHandler.PauseBeforeEvents.ToArray())
        Assert.Equal({"contact.save.after"}, EventSpyHandler.PauseAfterEvents.ToArray())
        ' The setting holds the same entries joined by "|".
        Assert.Equal("contact.open.before|application.login.after", EventSpyHandler.GetSetting("PauseBeforeEvents"))
    End Sub

End Class
