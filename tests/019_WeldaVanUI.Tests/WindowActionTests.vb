''' <summary>
''' WindowAction carries an action and its parameters to the running CRM's frame and brings back
''' its answer: in the CRM's own process directly, from another process through the registry
''' (HKCU\Software\WeldaVanCRM\Events), here played by a second AppDomain with its own frame.
''' </summary>
<Collection("WindowAction")>
Public Class WindowActionTests
    Implements IDisposable

    ''' <summary>
    ''' Each test that registers a receiver counts on this to leave none behind for the next one.
    ''' The tests share the "WindowAction" collection, so xUnit runs them one after another and
    ''' never has two receivers registered at the same time.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        WindowAction.UnregisterReceiver()
    End Sub

    ''' <summary>A CRM frame in another AppDomain: answers "addsystraymenuitem" with an index, and knows no other action.</summary>
    Public Class RemoteFrame
        Inherits MarshalByRefObject

        ''' <summary>
        ''' Start runs inside the second AppDomain, so it registers the receiver in that domain's
        ''' own static WindowAction state. A caller in the test's domain has no receiver of its own,
        ''' so its action has to take the cross-process route.
        ''' </summary>
        Public Sub Start()
            WindowAction.RegisterReceiver(Nothing, Function(action)
                                                       If action.GetAction() <> "addsystraymenuitem" Then Return WindowAction.RESULT_NOT_SUPPORTED
                                                       ' The index is the length of the item text. For
                                                       ' "Answer" that is 6, so the sender reads back "6",
                                                       ' which shows the answer was computed by this remote
                                                       ' code.
                                                       action.SetParameter("systraymenuitemindex", CStr(action.GetParameterValue("systraymenuitemtext").Length))
                                                       Return WindowAction.RESULT_OK
                                                   End Function)
        End Sub

        ''' <summary>
        ''' Called through the proxy, this unregisters in the remote domain, not in the test's
        ''' domain.
        ''' </summary>
        Public Sub [Stop]()
            WindowAction.UnregisterReceiver()
        End Sub
    End Class

    <Fact>
    Public Sub DoAction_InTheCrmProcess_CallsTheFrameAndReturnsItsAnswer()
        Dim received As WindowAction = Nothing
        WindowAction.RegisterReceiver(Nothing, Function(action)
                                                   received = action
                                                   ' The frame sets "error", but the test reads
                                                   ' "Error"; the sender sets "ObjectType", but the
                                                   ' test reads "objecttype". Both asserts need
                                                   ' parameter names to match without regard to case.
                                                   action.SetParameter("error", "no such window")
                                                   Return WindowAction.RESULT_ERROR
                                               End Function)
        Dim sent As New WindowAction()
        sent.SetAction("w_sheet_detail_document.refreshfromDB")
        sent.SetWindowHandle(42)
        sent.SetParameter("ObjectType", "document")

        ' True only because a receiver was registered in this process just above.
        Assert.True(sent.IsAppRunning())
        Assert.Equal(WindowAction.RESULT_ERROR, sent.DoAction())
        Assert.Equal("no such window", sent.GetParameterValue("Error"))
        Assert.Equal(42, received.GetWindowHandle())
        Assert.Equal("document", received.GetParameterValue("objecttype"))
    End Sub

    <Fact>
    Public Sub DoAction_WithNoCrmRunning_FailsWithAnError()
        ' With no receiver here and no other frame, IsAppRunning is false. DoAction then returns
        ' RESULT_ERROR and fills in a non-empty "error" parameter.
        WindowAction.UnregisterReceiver()
        Dim sent As New WindowAction()
        sent.SetAction("openwindow")

        Assert.False(sent.IsAppRunning())
        Assert.Equal(WindowAction.RESULT_ERROR, sent.DoAction())
        Assert.NotEqual("", sent.GetParameterValue("error"))
    End Sub

    <Fact>
    Public Sub LoadRecordInWeldaVanCRM_OpensTheRecordWithTheListItCameFrom()
        Dim received As WindowAction = Nothing
        WindowAction.RegisterReceiver(Nothing, Function(action)
                                                   received = action
                                                   Return WindowAction.RESULT_OK
                                               End Function)
        ' The bytes are arbitrary. Assert.Same checks that the frame gets this very state object,
        ' not an equal one.
        Dim state = Sybase.DataWindow.DataWindowFullState.FromByteArray({1, 2, 3})

        ' The row number 3 reaches the frame as the string "3" under "currentrow".
        WindowAction.LoadRecordInWeldaVanCRM("company", "C100", state, 3, Nothing)

        Assert.Equal("openwindow", received.GetAction())
        Assert.Equal("company", received.GetParameterValue("objecttype"))
        Assert.Equal("C100", received.GetParameterValue("objectid"))
        Assert.Equal("3", received.GetParameterValue("currentrow"))
        Assert.Same(state, received.FullState)
    End Sub

    <Fact>
    Public Sub DoAction_FromAnotherProcess_TravelsThroughTheRegistryAndBringsBackTheAnswer()
        ' This domain must have no receiver, so that the action can only reach the frame in the
        ' other domain.
        WindowAction.UnregisterReceiver()
        Dim domain = AppDomain.CreateDomain("crm", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' RemoteFrame is a MarshalByRefObject, so this returns a proxy. Start and Stop run in
            ' the other domain.
            Dim frame = CType(domain.CreateInstanceAndUnwrap(GetType(RemoteFrame).Assembly.FullName, GetType(RemoteFrame).FullName), RemoteFrame)
            frame.Start()

            Dim add As New WindowAction()
            add.SetAction("addsystraymenuitem")
            add.SetParameter("systraymenuitemtext", "Answer")
            Assert.True(add.IsAppRunning())
            Assert.Equal(WindowAction.RESULT_OK, add.DoAction())
            Assert.Equal("6", add.GetParameterValue("systraymenuitemindex"))

            Dim unknown As New WindowAction()
            ' The remote frame knows only "addsystraymenuitem", so RESULT_NOT_SUPPORTED has to
            ' come back along the same route.
            unknown.SetAction("w_tele2_frame.tab_summary.tabpage_phone.onidle")
            Assert.Equal(WindowAction.RESULT_NOT_SUPPORTED, unknown.DoAction())

            frame.Stop()
        Finally
            ' The domain and its receiver are unloaded even when an assert fails and frame.Stop is
            ' never reached.
            AppDomain.Unload(domain)
        End Try
    End Sub
End Class
