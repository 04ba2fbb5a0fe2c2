' Shows the databases of the signed-in client's data profile as a list, pings each one in the
' background, and reports the user's pick through DatabaseSelected or a logout through Logout.
' Reload asks ProfileHelper for the profile configuration and marshals the answer onto the UI
' thread into SetProfileList, which builds one DatabaseListItem per database and starts a Pings
' run. Pings reports each result through DatabaseChecked, where DatabaseChecker_Checked updates
' the matching row via _controlLookup, keyed by publisher, and may auto-select the remembered
' database. The ClientDbSelection setting is shared by the remember checkbox, logout and
' auto-selection, and "!" means remembering is turned off.
Namespace Controls
Partial Friend Class DatabaseListBox
    Inherits UserControl

    ''' <summary>
    ''' Database type codes as stored in Database.Type; the sort in SetProfileList and the Pings
    ''' class compare against the same letters.
    ''' </summary>
    Public Const DB_ENUM_CONSOLIDATED As String = "C"
    Public Const DB_ENUM_FAILOVER As String = "F"
    Public Const DB_ENUM_REMOTE As String = "R"

    Public Event DatabaseSelected(database As Braberex.Database, rememberSelection As Boolean)
    Public Event Logout()

    ''' <summary>
    ''' Maps each publisher to its row, so ping results, which carry only the database, can find the
    ''' control to update; it is cleared on every reload and list build.
    ''' </summary>
    Dim _controlLookup As New Dictionary(Of String, DatabaseListItem)
    Dim _lastClient As STS.ClientInfo 'So we can refresh
    Dim _profile As Integer


    ''' <summary>
    ''' Set by Reload before the profile request goes out. A non-forced Reload is skipped once it is
    ''' True, and SetProfileList uses it to allow a single automatic retry when the profile is
    ''' missing. It is also passed to Pings as the ping force flag.
    ''' </summary>
    Property HasReloaded As Boolean = False

    Dim _config As Braberex.ProfileConfiguration
    Dim _hasFailover As Boolean = False
    ReadOnly Property Config As Braberex.ProfileConfiguration
        Get
            Return _config
        End Get
    End Property

    ''' <summary>
    ''' The current ping run; it is stopped before a new list is built, so late results from the old
    ''' run are dropped.
    ''' </summary>
    Private _dbChecks As Pings

    ReadOnly Property HasFailover As Boolean
        Get
            Return _hasFailover
        End Get
    End Property

#Region "Database management"
    ''' <summary>
    ''' Controls.Add on this control is rerouted here. List items are moved into pnlList and docked
    ''' to the top, and BringToFront puts each new item in front so WinForms docks it below the
    ''' earlier ones, keeping the list in insertion order.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        If TypeOf e.Control Is DatabaseListItem Then
            e.Control.Parent = pnlList
            e.Control.Dock = DockStyle.Top
            e.Control.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Returns False without doing anything when a load already happened and force is False.
    ''' Otherwise it clears the list, shows the spinner and returns True while the profile request
    ''' runs; results arrive later through the callbacks below.
    ''' </summary>
    Friend Function Reload(client As STS.ClientInfo, force As Boolean) As Boolean


        If Not force And HasReloaded Then Return False

        llblRefresh.Visible = False

        prgSpinner.Visible = True
        prgSpinner.Start()

        HasReloaded = True
        _controlLookup.Clear()
        pnlList.Controls.Clear()

        PingManager.Clear()

        ProfileHelper.GetProfiles(client, True,
                                  Sub(config)


                                      Try
                                          ' The profile callback arrives off the UI thread. Errors
                                          ' from SetProfileList are reported; errors from Invoke,
                                          ' for example once the control is gone, are swallowed.
                                          Invoke(Sub() SetProfileList(config, client))
                                      Catch ex As Exception
                                          ' SetProfileList may have suspended layout before it
                                          ' threw, so layout is resumed before the splash screen
                                          ' shows the error.
                                          Try
                                              Invoke(Sub()
                                                         ResumeLayout()
                                                         DirectCast(FindForm(), SplashScreen).HandleError(ex)
                                                     End Sub)
                                          Catch
                                          End Try
                                      End Try
                                  End Sub, 'complete
                                  Sub(ex)

                                      ' On failure the spinner is hidden and the error goes to the
                                      ' hosting SplashScreen; exceptions from Invoke itself are
                                      ' ignored.
                                      Try
                                          Invoke(Sub()
                                                     prgSpinner.Visible = False
                                                     prgSpinner.Stop()

                                                     DirectCast(FindForm(), SplashScreen).HandleError(ex)
                                                 End Sub)
                                      Catch

                                      End Try
                                  End Sub) 'fail

        Return True

    End Function

    ''' <summary>
    ''' Runs on the UI thread. Stops any previous ping run, rebuilds the rows for the client's
    ''' profile and starts a new run, with layout suspended while rows are added.
    ''' </summary>
    Sub SetProfileList(config As Braberex.ProfileConfiguration, client As STS.ClientInfo)

        If _dbChecks IsNot Nothing Then _dbChecks.Stop()
        SuspendLayout()

        _config = config
        _lastClient = client
        lblTitle.Text = client.Database.DataProfileDesc

        _controlLookup.Clear()
        pnlList.Controls.Clear()
        llblLogout.Visible = True

        lblTitle.Visible = True
        prgSpinner.Visible = False
        prgSpinner.Stop()

        llblRefresh.Visible = True

        ' "!" means the user unticked remember; any other value, including an empty one, leaves
        ' the box ticked.
        Dim x = LoginProvider.Settings("ClientDbSelection")
        chkRememberSelection.Checked = x <> "!"

        If DirectCast(ParentForm, SplashScreen).WorkingOffline Then
            lblOffline.Visible = True
        End If


        ' The profile is matched by the id on the client's database. When none matches, a call
        ' without a prior reload forces one reload, and a call after a reload tells the user and
        ' raises Logout.
        Dim profile = config.Profiles.FirstOrDefault(Function(p) p.Id = client.Database.DataProfile)

        If profile Is Nothing Then
            If Not HasReloaded Then
                Reload(client, True)
            Else
                MessageBox.Show(Global.WeldaVan.UI.Config.ParentForm, "No matching profile found for " & client.Database.DataProfileDesc & " (" & client.Database.DataProfile & ")." & vbNewLine & "Please contact your support provider to help resolve this issue.")
                RaiseEvent Logout()
            End If
            Return
        End If

        _profile = profile.Id

        ' Consolidated comes first, then remote, then failover, then any other type, each group
        ' sorted by publisher. For example (C,"B"), (R,"A"), (C,"A") list as C/A, C/B, R/A.
        For Each database As Braberex.Database In profile.Databases _
                                .OrderBy(Function(db)
                                             Select Case db.Type
                                                 Case "C" : Return 0
                                                 Case "R" : Return 1
                                                 Case "F" : Return 2
                                                 Case Else
                                                     Return 3
                                             End Select
                                         End Function).ThenBy(Function(db) db.Publisher)
            Dim ctl As New DatabaseListItem(database, profile, client, Me)
            AddHandler ctl.Selected, AddressOf Database_Selected
            ' Added to this control rather than to pnlList, so OnControlAdded can move and dock
            ' it.
            Controls.Add(ctl)
            ' Dictionary.Add throws ArgumentException if two databases share a publisher.
            _controlLookup.Add(database.Publisher, ctl)
        Next

        ' Pings receives the full, unsorted database list and HasReloaded as its force flag.
        _dbChecks = New Pings(profile.Id, _lastClient, profile.Databases, HasReloaded)
        AddHandler _dbChecks.DatabaseChecked, AddressOf DatabaseChecker_Checked
        _dbChecks.Start()
        CustomScrollBar1.Refresh()
        ResumeLayout()

    End Sub
#End Region

    ''' <summary>
    ''' Lays a QuestionPanel over the list, full width and 40 pixels short of the control's height,
    ''' and passes its DialogResult to callback when the panel closes. It is not a DatabaseListItem,
    ''' so OnControlAdded leaves it on this control.
    ''' </summary>
    Friend Sub ShowOverlay(question As String, callback As Action(Of DialogResult))

        Dim qp As New QuestionPanel
        qp.Text = question
        Me.Controls.Add(qp)
        qp.Dock = DockStyle.None
        qp.Width = Width
        qp.Height = Me.Height - 40
        qp.Location = New Point(0, 0)
        qp.AutoScroll = False
        qp.BringToFront()

        AddHandler qp.Closed, Sub(result) callback(result)

    End Sub

    ''' <summary>
    ''' Raised by a row when the user picks it. Pings are stopped first, so results arriving
    ''' afterwards are dropped.
    ''' </summary>
    Private Sub Database_Selected(sender As Object, e As EventArgs)
        StopPings()
        RaiseEvent DatabaseSelected(DirectCast(sender, DatabaseListItem).Database, chkRememberSelection.Checked)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' 132 is the Windows WM_NCHITTEST message and -1 is HTTRANSPARENT, so mouse hit tests on
        ' this control fall through to the window beneath it.
        If m.Msg = 132 Then 'A hack to see if this control can be redraged from the start
            m.Result = -1
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub llblLogout_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblLogout.LinkClicked
        StopPings()
        ' Keeps "!" so remember stays off after logout; any other stored value is replaced with an
        ' empty string.
        LoginProvider.Settings("ClientDbSelection") = If(LoginProvider.Settings("ClientDbSelection") = "!", "!", "")
        RaiseEvent Logout()
    End Sub

    Private Sub chkRememberSelection_CheckedChanged(sender As Object, e As EventArgs) Handles chkRememberSelection.CheckedChanged
        ' Only unticking writes the setting; ticking the box again does not clear the stored "!".
        If Not chkRememberSelection.Checked Then LoginProvider.Settings("ClientDbSelection") = "!"
    End Sub

    Private Sub llblRefresh_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblRefresh.LinkClicked
        llblRefresh.Visible = False
        ' Forced, so the profile is fetched again even though a load already happened.
        Reload(_lastClient, True)
    End Sub

    Private Sub pnlProfileWrapper_Resize(sender As Object, e As EventArgs) Handles pnlProfileWrapper.Resize
        ' The 9999 height leaves room for any wrapped height, so the result is the title's height
        ' when wrapped to the wrapper's width. Both the header and the wrapper take that height.
        Dim sz = TextRenderer.MeasureText(lblTitle.Text, lblTitle.Font, New Size(pnlProfileWrapper.Width, 9999), TextFormatFlags.WordBreak)
        pnlProfileWrapper.Height = sz.Height

        pnlHeader.Height = sz.Height
    End Sub


#Region "Pings"

    ''' <summary>
    ''' Pings every database of one profile and raises DatabaseChecked for each result. Remote
    ''' results are reported as they arrive. The consolidated result is held back until the failover
    ''' check is done, because an enabled failover turns the consolidated database Inactive.
    ''' </summary>
    Private Class Pings

        Private _databases As IEnumerable(Of Braberex.Database)
        Private _failover As Braberex.Database
        Private _tasks As New List(Of Task(Of Braberex.PingResult))
        Private _consolidatedTask As Task(Of Braberex.PingResult)
        Private _consolidated As Braberex.Database

        Private _failoverTask As Task(Of Braberex.PingResult)

        Private _failoverState As ActiveState
        Private _failoverChecked As Boolean
        Private _consolidatedReported As Boolean
        Private ReadOnly _consolidatedLock As New Object

        Private _profile As Integer
        Private _force As Boolean
        Private _client As STS.ClientInfo

        Event DatabaseChecked(database As Braberex.Database, result As Braberex.PingResult)

        ''' <summary>
        ''' If several databases share type F or C, the last one in the list is kept.
        ''' </summary>
        Public Sub New(profile As Integer, client As STS.ClientInfo, databases As IEnumerable(Of Braberex.Database), force As Boolean)
            _profile = profile
            _client = client
            _force = force
            For Each db In databases
                If db.Type = "F" Then
                    _failover = db
                ElseIf db.Type = "C" Then
                    _consolidated = db
                End If
            Next
            _databases = databases
        End Sub

        ''' <summary>
        ''' Queries the database's own system_database row over ODBC and converts enablefailover to
        ''' ActiveState by number: 0 Disabled, 1 Enabled, 2 Hybrid. Connection and query errors
        ''' propagate to FailoverPinged.
        ''' </summary>
        Private Shared Function GetDatabaseActiveState(profile As Integer, database As Braberex.Database) As ActiveState
            'Just need to check whether the failover/re-route is active or not.
            Dim connectionString = ProfileHelper.Client.GetConnectionString(profile, database.Publisher, "", "", "odbc")
            Using conn As New Data.Odbc.OdbcConnection(connectionString)
                conn.Open()
                Using cmd As New Data.Odbc.OdbcCommand("SELECT enablefailover FROM dba.system_database WHERE ""publisher"" = ?;", conn)
                    Dim param = cmd.CreateParameter()
                    param.Value = database.Publisher
                    cmd.Parameters.Add(param)
                    Return CInt(cmd.ExecuteScalar)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Clearing the list is how a run is cancelled. The tasks keep running, but
        ''' HandleTaskComplete drops any result whose task is no longer listed.
        ''' </summary>
        Public Sub [Stop]()
            SyncLock _tasks
                _tasks.Clear()
            End SyncLock
        End Sub
        Public Sub Start()

            For Each database As Braberex.Database In _databases
                Dim db = database
                Dim task = PingManager.Ping(_profile, db, _force)
                SyncLock _tasks
                    _tasks.Add(task)
                End SyncLock
                If db.Type = "F" Then
                    _failoverTask = task
                ElseIf db.Type = "C" Then
                    _consolidatedTask = task
                End If
                ' A task that has already finished is handled synchronously here; any other is
                ' handled in a continuation, possibly on another thread.
                If task.IsFaulted OrElse task.IsCompleted Then
                    HandleTaskComplete(db, task)
                Else
                    task.ContinueWith(Sub(t) HandleTaskComplete(db, task))
                End If
            Next
        End Sub

        Private Sub HandleTaskComplete(database As Braberex.Database, task As Task(Of Braberex.PingResult))
            SyncLock _tasks
                If Not _tasks.Contains(task) Then Return 'Stopped
            End SyncLock
            If task.IsFaulted Then
                OnDatabaseChecked(database, TaskFaulted(database, task))
                ' A faulted failover never reaches FailoverPinged, so a consolidated result that
                ' was held back waiting for it is released here.
                If database.Type = DatabaseListBox.DB_ENUM_FAILOVER AndAlso _consolidatedTask IsNot Nothing AndAlso _consolidatedTask.IsCompleted AndAlso Not _consolidatedTask.IsFaulted Then ConsolidatedPinged(_consolidatedTask)
            Else
                ' Databases of any type other than C, F or R get no report.
                Select Case database.Type
                    Case DatabaseListBox.DB_ENUM_CONSOLIDATED
                        ConsolidatedPinged(task)
                    Case DatabaseListBox.DB_ENUM_FAILOVER
                        FailoverPinged(task)
                    Case DatabaseListBox.DB_ENUM_REMOTE
                        OnDatabaseChecked(database, task.Result)
                End Select
            End If

        End Sub

        Private Function TaskFaulted(database As Braberex.Database, task As Task(Of Braberex.PingResult)) As Braberex.PingResult
            Return New Braberex.PingResult() With {.Status = Braberex.PingStatus.Unavailable, .Message = task.Exception.ToString, .Profile = _profile, .Database = database}
        End Function

        Private Sub OnDatabaseChecked(database As Braberex.Database, result As Braberex.PingResult)
            RaiseEvent DatabaseChecked(database, result)
        End Sub

        ''' <summary>
        ''' A failover is queried only when it is reachable and unlocked. An enablefailover of 0
        ''' marks it Inactive, while Enabled or Hybrid keep its ping status. Unavailable or Locked
        ''' skip the query and leave _failoverState at its default Disabled, so the consolidated
        ''' result is then reported unchanged.
        ''' </summary>
        Private Sub FailoverPinged(task As Task(Of Braberex.PingResult))
            Try
                If task.Result.Status <> Braberex.PingStatus.Unavailable AndAlso
                            task.Result.Status <> Braberex.PingStatus.Locked Then
                    _failoverState = GetDatabaseActiveState(_profile, task.Result.Database)

                    Select Case _failoverState
                        Case Is <> ActiveState.Disabled

                        Case Else
                            task.Result.Status = Braberex.PingStatus.Inactive
                            task.Result.Message &= " - Database not active"
                    End Select

                End If

                OnDatabaseChecked(task.Result.Database, task.Result)
            Catch ex As Exception
                ' Any error, including one from the ODBC query, reports the failover as
                ' Unavailable with the exception text.
                task.Result.Status = Braberex.PingStatus.Unavailable
                task.Result.Message = ex.ToString
                OnDatabaseChecked(task.Result.Database, task.Result)
            End Try

            ' Set under the same lock that ConsolidatedPinged reads it with, so both threads agree
            ' on whether consolidated may be reported.
            SyncLock _consolidatedLock
                _failoverChecked = True
            End SyncLock

            ' Re-runs the consolidated check that may have returned early while failover was
            ' pending. The consolidated result is reported only once.
            If _consolidatedTask IsNot Nothing AndAlso (_consolidatedTask.IsCompleted OrElse _consolidatedTask.IsFaulted) Then
                ConsolidatedPinged(_consolidatedTask)
            End If

        End Sub

        ''' <summary>
        ''' Called from the consolidated continuation, from FailoverPinged and after a faulted
        ''' failover. The lock and _consolidatedReported let at most one of these calls report. It
        ''' waits while a failover exists that is neither checked nor faulted.
        ''' </summary>
        Private Sub ConsolidatedPinged(task As Task(Of Braberex.PingResult))
            Try
                SyncLock _consolidatedLock
                    If _failover IsNot Nothing AndAlso Not _failoverChecked AndAlso Not (_failoverTask IsNot Nothing AndAlso _failoverTask.IsFaulted) Then
                        'Failover hasn't been pinged yet, so don't update the UI.
                        Return
                    End If
                    If _consolidatedReported Then Return
                    _consolidatedReported = True
                End SyncLock

                ' For example, enablefailover 1 gives Enabled, so consolidated is reported
                ' Inactive with " - Database disabled by failover"; values 0 or 2 leave its pinged
                ' status as is.
                If _failoverTask IsNot Nothing AndAlso _failoverTask.IsCompleted Then
                    'Failover has been pinged, let's check if it's relevant.
                    If _failoverState = ActiveState.Enabled Then
                        'Consolidated is disabled, so don't report consolidated' status.
                        task.Result.Message &= " - Database disabled by failover"
                        task.Result.Status = Braberex.PingStatus.Inactive
                    End If
                End If

                'If no failover task (i.e. no failover), then or if failover failed, then fall through the below as-is
                OnDatabaseChecked(_consolidated, task.Result)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

        End Sub
    End Class

#End Region

    ''' <summary>
    ''' May run on a task continuation thread. When the result is OK and the publisher equals the
    ''' stored ClientDbSelection, that database is selected on the UI thread as if the user had
    ''' clicked it.
    ''' </summary>
    Private Sub DatabaseChecker_Checked(database As Braberex.Database, result As Braberex.PingResult)
        If _controlLookup.ContainsKey(database.Publisher) Then
            Dim rw = _controlLookup(database.Publisher)
            rw.Result = result
            If result.Status = Braberex.PingStatus.OK Then
                Dim db = LoginProvider.Settings("ClientDbSelection")
                If database.Publisher = db Then
                    Invoke(Sub()
                               StopPings()
                               RaiseEvent DatabaseSelected(database, chkRememberSelection.Checked)
                           End Sub)
                End If
            End If
        End If
    End Sub

    Public Sub StopPings()
        _dbChecks.Stop()
    End Sub

    ''' <summary>
    ''' Members take the values 0, 1 and 2 in order, matching the enablefailover integers read by
    ''' GetDatabaseActiveState.
    ''' </summary>
    Private Enum ActiveState
        Disabled
        Enabled
        Hybrid 'MDX
    End Enum

End Class
End Namespace
