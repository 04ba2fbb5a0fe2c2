' Drives the telephony plug-in through call events on the first etLine device. A hidden Form
' registered as the WindowAction receiver records every action the plug-in sends as
' "action|CallerID then Number". The constructor runs the plug-in's login handler by reflection,
' with a timer that activates the progress form, because nothing else here activates it. Dispose
' sends application.login.after again, which in this unlicensed setup drops the listener, and then
' unregisters the receiver. Tests insert a contact with a random number, delete it in a Finally,
' and read the logged calls through LastLoggedCall.
Imports System.Reflection

' All tests drive the one line of the stand-in device (and make windows): they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Calls on the stand-in line as the plug-in handles them once the host has let it start
''' (application.login.after behind processevent's "telephony" licence check, which stays), with this
''' test playing the CRM's frame that receives the plug-in's window actions.
''' </summary>
Public Class IncomingCallTests
    Implements IDisposable

    ''' <summary>
    ''' Each entry is one action joined with its caller ID and number, as in
    ''' "…onoffering|0155512345". Tests look entries up with Contains, and the answered-call test
    ''' clears the list between calls.
    ''' </summary>
    Private ReadOnly _actions As New List(Of String)
    Private ReadOnly _frame As New System.Windows.Forms.Form()
    Private ReadOnly _plugin As JaldaRel.Plugin

    Public Sub New()
        XmlApiSession.Initialised()
        ' This gives the frame a window handle without ever showing it.
        _frame.CreateControl()
        WeldaVan.UI.WindowAction.RegisterReceiver(_frame, Function(a)
                                                              _actions.Add(a.GetAction() & "|" & a.GetParameterValue("CallerID") & a.GetParameterValue("Number"))
                                                              ' Every action is answered with RESULT_OK, so the
                                                              ' plug-in treats each window request as handled.
                                                              Return WeldaVan.UI.WindowAction.RESULT_OK
                                                          End Function)
        _plugin = New JaldaRel.Plugin()
        ' The progress window starts its work when it is activated: there is no window manager here to activate it.
        Dim lo_timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler lo_timer.Tick, Sub()
                                      ' OpenForms is copied with ToList, so forms that open or
                                      ' close during activation cannot disturb the loop. The timer
                                      ' stops at the first progress form it finds, so that form is
                                      ' activated only once.
                                      For Each lo_form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Name = "frmLoadProgress").ToList()
                                          lo_timer.Stop()
                                          ' OnActivated is protected, so it is called by
                                          ' reflection, just as the form would call it when it
                                          ' gains focus.
                                          GetType(System.Windows.Forms.Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lo_form, {EventArgs.Empty})
                                      Next
                                  End Sub
        lo_timer.Start()
        ' What processevent runs for application.login.after once the licence check has passed.
        RunHandler("handleApplicationLoginAfter")
        ' The timer ticks only while this thread pumps messages during the handler. Once the
        ' handler has returned, the timer is no longer needed.
        lo_timer.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The "telephony" module is not licensed here (dba.modules ships empty): the next event drops the listener.
        _plugin.processevent("application.login.after")
        WeldaVan.UI.WindowAction.UnregisterReceiver()
        _frame.Dispose()
    End Sub

    Private Sub RunHandler(name As String)
        ' The handler is called by name with no arguments. A misspelt name makes GetMethod return
        ' Nothing, and the Invoke then throws.
        GetType(JaldaRel.Plugin).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_plugin, Nothing)
    End Sub

    Private Shared Function PrivateField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>The newest call of the number in the CRM's Telephony History report, searched by its arguments (number, user): "type;number;user".</summary>
    Private Shared Function LastLoggedCall(ByVal as_number As String) As String
        ' Retrieve returns the row count, and no rows gives "". Row 1 is the newest call, as the
        ' summary above describes, for example "Missed;0155512345;" followed by the user ID.
        Using lo_report As New WeldaVan.DataWindow.DataStore("d_list_telephony_history")
            If lo_report.Retrieve(as_number, App.SharedInstance.GetUserID()) = 0 Then Return ""
            Return lo_report.GetItem(1, "calltype") & ";" & lo_report.GetItem(1, "telephonenumber") & ";" & lo_report.GetItem(1, "userid")
        End Using
    End Function

    <Fact>
    Public Sub IncomingCallFindsTheContactAndAnUnansweredCallIsLoggedAsMissed()
        ' Random.Next(99999) gives 0 to 99998, so contno lies between 880000000 and 880099998. Its
        ' digits after the fourth form the number. For example, 880012345 gives "12345" and so
        ' "0155512345".
        Dim li_contno As Integer = 880000000 + New Random().Next(99999)
        Dim ls_number As String = "01555" & CStr(li_contno).Substring(4)
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        ' The primephone is stored as "0155 512345", with a space, so the lookup at offering has
        ' to match the contact even though the dialled digits have no space.
        lo_db.ExecuteNonQuery("insert into dba.contact (contno, forename, surname, primephone) values (?, 'Tel', 'Caller', ?)", li_contno, "0155 5" & CStr(li_contno).Substring(4))
        Try
            etLine.Devices(0).IncomingCall(ls_number, "Tel Caller")
            Assert.Contains("w_tele2_frame.tab_summary.tabpage_phone.onoffering|" & ls_number, _actions)
            Dim lo_number = CType(PrivateField(_plugin, "_lastIncomingNumber"), PhoneNumber)
            Assert.Equal(CStr(li_contno), lo_number.ObjectID)
            Assert.Equal("contact", lo_number.ObjectType)

            etLine.Devices(0).RemoteHangup()
            ' A call that rings and is hung up without being answered counts one missed call.
            Assert.Equal(1, PrivateField(PrivateField(_plugin, "_missedCallHelper"), "ml_missedCallCount"))
            Assert.Equal("Missed;" & ls_number & ";" & App.SharedInstance.GetUserID(), LastLoggedCall(ls_number))

            ' With "telephony" unlicensed, this event drops the listener, so _tapiListener, which
            ' is a property and not a field, becomes Nothing.
            _plugin.processevent("application.login.after")
            Assert.Null(GetType(JaldaRel.Plugin).GetProperty("_tapiListener", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_plugin))
        Finally
            lo_db.ExecuteNonQuery("delete from dba.contact where contno = ?", li_contno)
        End Try
    End Sub

    <Fact>
    Public Sub AnsweringACallFromAnUnknownNumberOpensNoRecordOfAnEarlierCaller()
        Dim li_contno As Integer = 880000000 + New Random().Next(99999)
        Dim ls_number As String = "01555" & CStr(li_contno).Substring(4)
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        ' This time the primephone is stored without a space, the same as the dialled number.
        lo_db.ExecuteNonQuery("insert into dba.contact (contno, forename, surname, primephone) values (?, 'Tel', 'Caller', ?)", li_contno, ls_number)
        Try
            etLine.Devices(0).IncomingCall(ls_number, "Tel Caller")
            etLine.Devices(0).RemoteAnswer()
            etLine.Devices(0).RemoteHangup()
            ' The known caller was answered, so the plug-in asked to open a window. The empty text
            ' after "|" means neither a caller ID nor a number parameter was attached.
            Assert.Contains("OpenWindow|", _actions)
            ' Clearing the list means the next check sees only the second call's actions.
            _actions.Clear()

            ' "019" followed by contno, for example "019880012345", matches no contact. So any
            ' OpenWindow here would come from the earlier caller being reused.
            etLine.Devices(0).IncomingCall("019" & CStr(li_contno), "")
            etLine.Devices(0).RemoteAnswer()
            etLine.Devices(0).RemoteHangup()
            Assert.DoesNotContain("OpenWindow|", _actions)
        Finally
            lo_db.ExecuteNonQuery("delete from dba.contact where contno = ?", li_contno)
        End Try
    End Sub

    <Fact>
    Public Sub NumberDialledFromThePhoneTabIsCalledAndLoggedAsOutgoing()
        Dim lo_message As New WeldaVan.XmlApi.EventMessage()
        lo_message.ClearData()
        ' The number is placed in an event message under the phone tab's number field before the
        ' dialling handler runs.
        lo_message.SetDataString("w_tele2_frame.tab_summary.tabpage_phone.number", "015557777")
        ' What processevent runs for ...tabpage_phone.dialingnumber.before once the licence check has passed.
        RunHandler("handleDialingNumber")
        Assert.Contains("w_tele2_frame.tab_summary.tabpage_phone.showdialling|015557777", _actions)
        Assert.Equal("015557777", _plugin.CurrentCall.TelephoneNumber)

        ' The remote answer and hangup complete the dialled call, so it is logged as Outgoing.
        etLine.Devices(0).RemoteAnswer()
        etLine.Devices(0).RemoteHangup()
        Assert.Equal("Outgoing;015557777;" & App.SharedInstance.GetUserID(), LastLoggedCall("015557777"))
    End Sub

    <Fact>
    Public Sub ConfigurationDialogSavesTheDeviceAndDiallingSettings()
        ' The registry application name is the lower-cased profile, so these settings are kept per
        ' profile.
        Dim ls_app = "JaldaRel_" & LCase(App.SharedInstance.GetProfile())
        ' The dialog saves these sections; they are put back afterwards for the other tests.
        Dim lo_sections = {"DeviceConfig", "AppSettings", "Logging", "Advanced", "Dialling", "AppConfigured", "CallHistory", "RecentlyDialled"}
        ' GetAllSettings returns Nothing for an empty section. Each section's rows, or Nothing,
        ' are kept so they can be restored exactly in the Finally.
        Dim lo_saved = lo_sections.ToDictionary(Function(s) s, Function(s) GetAllSettings(ls_app, s))
        Dim lb_saving As Boolean
        Dim lo_user As New System.Windows.Forms.Timer With {.Interval = 100}
        ' The timer plays the user while the configuration dialog's modal loop runs. lb_saving
        ' makes the form get filled in only once, even though the timer keeps ticking.
        AddHandler lo_user.Tick, Sub()
                                     For Each lo_form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Visible).ToList()
                                         If lo_form.Name = "frmConfig" AndAlso Not lb_saving Then
                                             lb_saving = True
                                             CType(lo_form.Controls.Find("lstDevices", True).Single(), System.Windows.Forms.ComboBox).Text = etLine.Devices(0).Name
                                             CType(lo_form.Controls.Find("chkEnabled", True).Single(), System.Windows.Forms.CheckBox).Checked = True
                                             lo_form.Controls.Find("txtDialingPrefix", True).Single().Text = "8"
                                             ' The Save click is queued with BeginInvoke so that
                                             ' this tick returns before Save opens its own
                                             ' "Settings Saved" dialog loop.
                                             lo_form.BeginInvoke(New Action(AddressOf CType(lo_form.Controls.Find("cmdSave", True).Single(), System.Windows.Forms.Button).PerformClick))
                                         ElseIf lo_form.Text = "Settings Saved" Then
                                             ' The confirmation box is closed on a later tick,
                                             ' which lets the dialog's save finish.
                                             lo_form.BeginInvoke(New Action(AddressOf lo_form.Close))
                                         End If
                                     Next
                                 End Sub
        lo_user.Start()
        Try
            ' What processevent runs for ...tabpage_phone.cb_configure.clicked.after once the licence check has passed.
            RunHandler("handleTelephonyConfigureClicked")
            Assert.Equal("8", GetSetting(ls_app, "Dialling", "ExternalPrefix", ""))
            Assert.Equal(etLine.Devices(0).Name, GetSetting(ls_app, "DeviceConfig", "DeviceName", ""))
            Assert.Equal("1", GetSetting(ls_app, "AppSettings", "Enabled", ""))
        Finally
            lo_user.Dispose()
            For Each lo_section In lo_saved
                ' The section is deleted first, so keys the dialog added do not remain after the
                ' restore.
                If GetAllSettings(ls_app, lo_section.Key) IsNot Nothing Then DeleteSetting(ls_app, lo_section.Key)
                If lo_section.Value IsNot Nothing Then
                    For li_row As Integer = 0 To lo_section.Value.GetUpperBound(0)
                        ' Each row of GetAllSettings' two-dimensional array holds the key in
                        ' column 0 and the value in column 1.
                        SaveSetting(ls_app, lo_section.Key, lo_section.Value(li_row, 0), lo_section.Value(li_row, 1))
                    Next
                End If
            Next
        End Try
    End Sub

End Class
