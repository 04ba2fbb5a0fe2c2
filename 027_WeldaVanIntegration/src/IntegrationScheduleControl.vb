' Hosts the editing and running of one schedule item: choosing when it runs, choosing which of its
' batch integration items are active, and starting, stopping or running it once. The item's batch
' items appear as checkable rows in lvMain, and each row's check state is kept in step with the
' item's settings Active flag in both directions. Selecting a row builds, on first use, a split
' panel holding that item's settings and output controls, then brings it to the front of pnlMail.
' Loading and event handling can happen off the UI thread, so most UI-touching methods re-enter
' themselves through Invoke. SetScheduleItem only loads tabs and settings once the control's Load
' has run; before that, Load does it.
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.Integration.ServiceManager
Imports System.ComponentModel
Imports System.Threading
Imports WeldaVan.UI.Forms


Public Class IntegrationScheduleControl

#Region "Declarations"
    ''' <summary>
    ''' Schedule being edited; WithEvents lets the ScheduleStarted, ScheduleCompleted and
    ''' RecurringScheduleFinished handlers below be wired by Handles clauses.
    ''' </summary>
    Protected WithEvents io_scheduleItem As ScheduleItem
    ''' <summary>
    ''' Set at the start of Load; LoadTabs, LoadSettings and SetScheduleItem do nothing to the UI
    ''' while it is False.
    ''' </summary>
    Private ib_hasLoaded As Boolean = False
    Private ib_tabsLoaded As Boolean
    ''' <summary>
    ''' One split container per batch item, created lazily by AddBatchItemControl; the ContainsKey
    ''' checks before each add keep a single control and a single set of event handlers per item.
    ''' </summary>
    Private io_controls As New Dictionary(Of BatchIntegrationItem, SplitContainer)
    ''' <summary>
    ''' Every row built by LoadTabs, in the same order as BatchIntegrationItems, kept so the "only
    ''' show selected" filter can re-add rows without rebuilding them.
    ''' </summary>
    Private io_nodes As New List(Of ListViewItem)
    Const APP_NAME As String = "WeldaVan Automation Manager"
    ''' <summary>
    ''' Set only after InitializeComponent returns, so radio CheckedChanged events raised while the
    ''' designer code runs are ignored by SetScheduleOptions.
    ''' </summary>
    Private _initialised As Boolean
    ''' <summary>
    ''' Running totals shown by UpdateMessageLabel; both are reset to zero when the schedule starts.
    ''' </summary>
    Private ii_messageCount As Integer
    Private ii_errorCount As Integer
    ''' <summary>
    ''' True only between a Run Once click and the next ScheduleCompleted, which uses it to decide
    ''' whether to restore the buttons.
    ''' </summary>
    Private ib_runOnce As Boolean

#End Region

#Region "Properties"

    Public ReadOnly Property ScheduleItem As ScheduleItem
        Get
            Return io_scheduleItem
        End Get
    End Property

    ''' <summary>
    ''' Stores the item first; tabs and settings are loaded now only if Load has already happened
    ''' and the control is alive, otherwise Load does it later.
    ''' </summary>
    Public Sub SetScheduleItem(ByVal ao_scheduleItem As ScheduleItem)
        Me.io_scheduleItem = ao_scheduleItem

        If Me.HasLoaded AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            LoadTabs()
            LoadSettings()
        End If
    End Sub

    Protected ReadOnly Property HasLoaded As Boolean
        Get
            Return ib_hasLoaded
        End Get
    End Property

    ''' <summary>
    ''' Assumes io_scheduleItem is set; callers reach this only after the null checks in LoadTabs or
    ''' LoadSettings.
    ''' </summary>
    Private ReadOnly Property BatchIntegrationItems() As List(Of BatchIntegrationItem)
        Get
            Return io_scheduleItem.BatchIntegrationItems
        End Get
    End Property

#End Region

#Region "Private Functions"

#Region "UI"

    ''' <summary>
    ''' Settings to list direction of the Active sync: when an item's settings change, its row's
    ''' check box is made to match. The inequality test stops the loop with lvMain_ItemChecked,
    ''' which copies the check back to the settings.
    ''' </summary>
    Private Sub IntegrationItemSettingPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)

        If Me.InvokeRequired() Then
            Dim methodToCallOnInvokeControlThread As New Action(Of Object, PropertyChangedEventArgs)(AddressOf IntegrationItemSettingPropertyChanged)
            Me.Invoke(methodToCallOnInvokeControlThread, sender, e)
        Else
            Dim lo_setting As IntegrationItemSettings = CType(sender, IntegrationItemSettings)

            Dim io_batchItem As BatchIntegrationItem = lo_setting.GetIntegrationItem
            ' Can be Nothing when the row is hidden by the "only show selected" filter, since only
            ' rows currently in lvMain are searched.
            Dim lo_node As ListViewItem = Me.GetNodeByIntegrationItem(io_batchItem)

            If Not lo_node Is Nothing AndAlso lo_setting.Active <> lo_node.Checked Then
                lo_node.Checked = lo_setting.Active
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear search of the visible rows by their Tag; returns Nothing when no visible row carries
    ''' the item.
    ''' </summary>
    Private Function GetNodeByIntegrationItem(ByVal ao_item As BatchIntegrationItem) As ListViewItem
        For Each lo_node As ListViewItem In Me.lvMain.Items
            If DirectCast(lo_node.Tag, BatchIntegrationItem).Equals(ao_item) Then
                Return lo_node
            End If
        Next

        Return Nothing
    End Function

    Private Sub AddListViewItem(ByVal ao_node As ListViewItem)
        If Me.InvokeRequired Then
            Dim methodToCallOnInvokeControlThread As New Action(Of ListViewItem)(AddressOf AddListViewItem)
            Me.Invoke(methodToCallOnInvokeControlThread, ao_node)
        Else
            lvMain.Items.Add(ao_node)
        End If

    End Sub

    Private Sub AddControlToMainPanel(ByVal ao_control As Control)
        If Me.InvokeRequired Then
            Dim methodToCallOnInvokeControlThread As New Action(Of Control)(AddressOf AddControlToMainPanel)
            Me.Invoke(methodToCallOnInvokeControlThread, ao_control)
        Else
            pnlMail.Controls.Add(ao_control)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds every row from the schedule's batch items and selects the first active one. The
    ''' list itself is touched through Invoke so this can be called from a non-UI thread, as
    ''' LoadScheduleControl does.
    ''' </summary>
    Public Sub LoadTabs()
        If Me.HasLoaded AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso Not Me.DesignMode AndAlso Not io_scheduleItem Is Nothing AndAlso Not io_scheduleItem.BatchIntegrationItems Is Nothing Then

            io_nodes.Clear()
            ' io_nodes is cleared above as well so the stored rows and the visible rows start from
            ' the same empty state.
            Me.Invoke(New Action(AddressOf lvMain.Items.Clear))

            For Each batchItem In io_scheduleItem.BatchIntegrationItems
                ' A failure on one item shows a message and moves on to the next, so the remaining
                ' rows still load.
                Try

                    Dim lo_node As New ListViewItem(batchItem.GetTitle())
                    lo_node.Tag = batchItem
                    io_nodes.Add(lo_node)
                    ' The check is set before the row is added, so no row exists in lvMain yet to
                    ' raise ItemChecked for this initial value.
                    lo_node.Checked = batchItem.GetIntegrationItemSettings.Active
                    AddListViewItem(lo_node)
                Catch ex As Exception
                    MsgBox("Error loading tab: " & ex.Message)
                End Try

            Next

            ib_tabsLoaded = True
            ' Example: Active flags False, True, True give index 1; with no active items the index
            ' is 0.
            Dim firstSelectedIndex As Integer = GetIndexOfFirstSelectedTab()

            ' Guards the empty list: with zero items, 0 > 0 is False and no selection is
            ' attempted. Selecting the row raises SelectedIndexChanged, which builds and shows
            ' that item's panel.
            If Not io_scheduleItem Is Nothing AndAlso io_scheduleItem.BatchIntegrationItems.Count > firstSelectedIndex Then
                Me.Invoke(New Action(Of Integer)(AddressOf SelectListViewItem), firstSelectedIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds panels for every active item that has none yet, so output from each active item has a
    ''' control to go to before the schedule starts.
    ''' </summary>
    Private Sub LoadActiveTabs()
        For Each item As BatchIntegrationItem In io_scheduleItem.BatchIntegrationItems
            If item.GetIntegrationItemSettings.Active Then
                If Not Me.io_controls.ContainsKey(item) Then
                    AddBatchItemControl(item)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The index is into lvMain.Items, which matches BatchIntegrationItems order only while every
    ''' row is listed.
    ''' </summary>
    Private Sub SelectListViewItem(ByVal ai_index As Integer)

        Me.lvMain.Items(ai_index).Selected = True
    End Sub

    ''' <summary>
    ''' Returns the position of the first active batch item, or 0 when none is active.
    ''' </summary>
    Private Function GetIndexOfFirstSelectedTab() As Integer
        For li_batchItem = 0 To Me.BatchIntegrationItems.Count - 1
            If Me.BatchIntegrationItems(li_batchItem).GetIntegrationItemSettings.Active Then
                Return li_batchItem
            End If
        Next

        Return 0
    End Function


    ''' <summary>
    ''' Builds one item's panel: settings control in the fixed top pane, output control filling the
    ''' bottom pane. It also subscribes to the item's settings and run events, so it must run once
    ''' per item; callers check io_controls first.
    ''' </summary>
    Private Sub AddBatchItemControl(ByVal ao_batchItem As BatchIntegrationItem)
        Dim io_control As IntegrationItemControl
        Dim io_split As SplitContainer

        With ao_batchItem
            io_control = .GetVisualComponent
            io_control.SetIntegrationItem(ao_batchItem)
            AddHandler .GetIntegrationItemSettings.PropertyChanged, AddressOf IntegrationItemSettingPropertyChanged

            Dim lo_setting As IntegrationItemSettingsControl = .GetIntegrationItemSettings.GetVisualComponent
            ' New panels take the verbosity currently chosen in cmbShowData.
            io_control.SetOutputVerbosity(Me.GetOutputVerbosity())

            io_split = New SplitContainer
            ' Splitter placed at the settings control's height, and FixedPanel keeps that top
            ' pane's size when the container is resized.
            io_split.SplitterDistance = lo_setting.Height
            io_split.Orientation = Orientation.Horizontal
            io_split.FixedPanel = FixedPanel.Panel1
            io_split.Dock = DockStyle.Fill

            io_split.Panel1.Controls.Add(lo_setting)
            lo_setting.Dock = DockStyle.Fill
            io_split.Panel2.Controls.Add(io_control)
            io_control.Dock = DockStyle.Fill

            ' These handlers may be raised from the schedule's worker thread; each one re-invokes
            ' itself on the UI thread.
            AddHandler .Starting, AddressOf HandleItemStarting
            AddHandler .Message, AddressOf HandleMessage
            AddHandler .IntegrationError, AddressOf HandleIntegrationError

            io_controls.Add(ao_batchItem, io_split)

            ' Each panel is docked to fill pnlMail, so they stack and BringItemToFront picks the
            ' visible one.
            Me.AddControlToMainPanel(io_split)
        End With


    End Sub

    ''' <summary>
    ''' Index 0 gives Full, 1 gives Simple, and any other index, including -1 for no selection,
    ''' gives None.
    ''' </summary>
    Private Function GetOutputVerbosity() As OutputVerbosity

        Select Case cmbShowData.SelectedIndex
            Case 0
                Return OutputVerbosity.Full
            Case 1
                Return OutputVerbosity.Simple
            Case Else
                Return OutputVerbosity.None
        End Select

    End Function

#End Region

    ''' <summary>
    ''' Rebinds the schedule fields to the time pickers, day boxes and this control's ScheduleType
    ''' property, then sets the radio buttons to match the stored type.
    ''' </summary>
    Public Sub LoadSettings()
        If Me.InvokeRequired() Then
            Dim methodToCallOnInvokeControlThread As New Action(AddressOf LoadSettings)
            Me.Invoke(methodToCallOnInvokeControlThread)
        Else
            If Me.HasLoaded AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso Not Me.DesignMode AndAlso
                    Not io_scheduleItem Is Nothing AndAlso Not BatchIntegrationItems Is Nothing Then

                ' Old bindings are cleared first because adding a second binding to the same
                ' control property raises an error, and this method runs again whenever a new
                ' schedule item is set.
                Me.DataBindings.Clear()
                Me.dtpFrom.DataBindings.Clear()
                Me.dtpTo.DataBindings.Clear()
                Me.dtpEvery.DataBindings.Clear()
                Me.chkMonday.DataBindings.Clear()
                Me.chkTuesday.DataBindings.Clear()
                Me.chkWednesday.DataBindings.Clear()
                Me.chkThursday.DataBindings.Clear()
                Me.chkFriday.DataBindings.Clear()
                Me.chkSaturday.DataBindings.Clear()
                Me.chkSunday.DataBindings.Clear()
                ' Bound in OnValidation mode, which is why the ScheduleType setter raises
                ' Validating after a change.
                Me.DataBindings.Add("ScheduleType", io_scheduleItem, "ScheduleType", False, DataSourceUpdateMode.OnValidation)
                Me.dtpFrom.DataBindings.Add("Value", io_scheduleItem, "StartTime", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.dtpTo.DataBindings.Add("Value", io_scheduleItem, "EndTime", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.dtpEvery.DataBindings.Add("Value", io_scheduleItem, "Interval", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.chkMonday.DataBindings.Add("Checked", io_scheduleItem, "RunOnMonday", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.chkTuesday.DataBindings.Add("Checked", io_scheduleItem, "RunOnTuesday", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.chkWednesday.DataBindings.Add("Checked", io_scheduleItem, "RunOnWednesday", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.chkThursday.DataBindings.Add("Checked", io_scheduleItem, "RunOnThursday", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.chkFriday.DataBindings.Add("Checked", io_scheduleItem, "RunOnFriday", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.chkSaturday.DataBindings.Add("Checked", io_scheduleItem, "RunOnSaturday", False, DataSourceUpdateMode.OnPropertyChanged)
                Me.chkSunday.DataBindings.Add("Checked", io_scheduleItem, "RunOnSunday", False, DataSourceUpdateMode.OnPropertyChanged)

                ' Defaults the output detail to Simple; if this changes the index,
                ' cmbShowData_SelectedIndexChanged pushes the level to every batch item's output
                ' control.
                cmbShowData.SelectedIndex = 1

                ' Only the matching radio is checked; its CheckedChanged then runs
                ' SetScheduleOptions to enable the fitting inputs.
                Select Case Me.ScheduleItem.ScheduleType
                    Case Integration.ScheduleType.Disabled
                        Me.optDisabled.Checked = True
                    Case Integration.ScheduleType.Daily
                        Me.optDaily.Checked = True
                    Case Integration.ScheduleType.Recurring
                        Me.optRecurring.Checked = True
                End Select

            End If
        End If

    End Sub

    ''' <summary>
    ''' Binding target for the schedule type. The setter writes straight to the schedule item and
    ''' then raises Validating so the OnValidation binding sees the change.
    ''' </summary>
    Public Property ScheduleType As ScheduleType
        Get
            Return Me.ScheduleItem.ScheduleType
        End Get
        Set(value As ScheduleType)

            ' When the value is unchanged, it exits at once. This ends the round trip when the
            ' radio handler calls back in through SetScheduleOptions.
            If value <> Me.ScheduleItem.ScheduleType Then
                Me.ScheduleItem.ScheduleType = value
                MyBase.OnValidating(New CancelEventArgs(False))
            Else
                Exit Property
            End If

            ' Checks the matching radio for changes made through the binding rather than by
            ' clicking.
            Select Case Me.ScheduleItem.ScheduleType

                Case Integration.ScheduleType.Disabled
                    Me.optDisabled.Checked = True
                Case Integration.ScheduleType.Daily
                    Me.optDaily.Checked = True
                Case Integration.ScheduleType.Recurring
                    Me.optRecurring.Checked = True

            End Select
        End Set
    End Property

    ''' <summary>
    ''' Applies a schedule type picked with the radios: stores it through ScheduleType, then enables
    ''' only the inputs that type uses.
    ''' </summary>
    Private Sub SetScheduleOptions(ByVal ao_scheduleType As ScheduleType)
        If Not _initialised Then Exit Sub

        ScheduleType = ao_scheduleType
        Dim lb_enableDays As Boolean

        ' Disabled turns off every time and day input. Daily uses one start time labelled "At:".
        ' Recurring labels it "From:" and also enables the end time and interval. Daily and
        ' Recurring enable all seven day boxes.
        Select Case ao_scheduleType
            Case Integration.ScheduleType.Disabled
                lb_enableDays = False
                dtpFrom.Enabled = False
                dtpTo.Enabled = False
                dtpEvery.Enabled = False

            Case Integration.ScheduleType.Daily
                lb_enableDays = True
                dtpFrom.Enabled = True
                lblAt.Text = "At:"
                dtpTo.Enabled = False
                dtpEvery.Enabled = False

            Case Integration.ScheduleType.Recurring
                lb_enableDays = True
                dtpFrom.Enabled = True

                lblAt.Text = "From:"
                dtpTo.Enabled = True
                dtpEvery.Enabled = True
        End Select

        chkMonday.Enabled = lb_enableDays
        chkTuesday.Enabled = lb_enableDays
        chkWednesday.Enabled = lb_enableDays
        chkThursday.Enabled = lb_enableDays
        chkFriday.Enabled = lb_enableDays
        chkSaturday.Enabled = lb_enableDays
        chkSunday.Enabled = lb_enableDays
    End Sub

#End Region

#Region "Service Control"

    ''' <summary>
    ''' Starts the schedule on its own STA thread so the UI thread stays responsive while Start
    ''' runs.
    ''' </summary>
    Private Sub StartScheduleItem()
        Dim lo_thread As New Thread(AddressOf _StartScheduleItem)
        lo_thread.SetApartmentState(ApartmentState.STA)
        lo_thread.Start()

    End Sub

    ''' <summary>
    ''' On failure, it reports the error and then calls the finish handler directly, which
    ''' re-enables Start and Run Once and disables Stop.
    ''' </summary>
    Private Sub _StartScheduleItem()
        Try
            Me.io_scheduleItem.Start()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            io_scheduleItem_StopRequestedByUser(Me, EventArgs.Empty)
        End Try

    End Sub


    ''' <summary>
    ''' Same threading as StartScheduleItem, but for a single run; buttons are restored by
    ''' ScheduleCompleted because cbRunOnce_Click sets ib_runOnce.
    ''' </summary>
    Private Sub RunScheduleOnce()
        Dim lo_thread As New Thread(AddressOf _runScheduleOnce)
        lo_thread.SetApartmentState(ApartmentState.STA)
        lo_thread.Start()

    End Sub

    Private Sub _runScheduleOnce()
        Try
            io_scheduleItem.StartOneOffSchedule()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Shows an item's panel, building it first if the item has never been shown, and puts the
    ''' item's title on the detail group box.
    ''' </summary>
    Private Sub BringItemToFront(ByVal ao_batchItem As BatchIntegrationItem)
        If Me.InvokeRequired Then
            Dim methodToCallOnInvokeControlThread As New Action(Of BatchIntegrationItem)(AddressOf BringItemToFront)
            Me.Invoke(methodToCallOnInvokeControlThread, ao_batchItem)
        Else
            If Not io_controls.ContainsKey(ao_batchItem) Then
                AddBatchItemControl(ao_batchItem)
            End If

            Me.io_controls(ao_batchItem).BringToFront()

            grpItemDetail.Text = ao_batchItem.GetTitle

        End If
    End Sub

    ''' <summary>
    ''' Takes an Object argument so it can be passed as a ProgressForm action from Load. Tabs are
    ''' loaded before settings, the same order SetScheduleItem uses.
    ''' </summary>
    Private Sub LoadScheduleControl(ByVal args As Object)
        Me.LoadTabs()
        Me.LoadSettings()
    End Sub

#Region "Batch Item Events"

    ''' <summary>
    ''' When an item starts, selects its row so its output panel is brought to the front. Nothing
    ''' happens if a handler already cancelled the start.
    ''' </summary>
    Private Sub HandleItemStarting(sender As Object, e As CancelEventArgs)
        If Me.InvokeRequired Then
            Dim methodToCallOnInvokeControlThread As New CancelEventHandler(AddressOf HandleItemStarting)
            Me.Invoke(methodToCallOnInvokeControlThread, sender, e)
        Else
            If e.Cancel = True Then
                Exit Sub
            End If


            GetNodeByIntegrationItem(CType(sender, BatchIntegrationItem)).Selected = True

        End If
    End Sub

    ''' <summary>
    ''' Counts a message and refreshes the label; DoEvents lets the label repaint while messages
    ''' arrive in quick succession.
    ''' </summary>
    Private Sub HandleMessage(sender As Object, e As MessageEventArgs)
        If Me.InvokeRequired Then
            Dim methodToCallOnInvokeControlThread As New EventHandler(Of MessageEventArgs)(AddressOf HandleMessage)
            Me.Invoke(methodToCallOnInvokeControlThread, sender, e)
        Else
            ii_messageCount += 1
            UpdateMessageLabel()
            Application.DoEvents()
        End If
    End Sub

    Private Sub HandleIntegrationError(sender As Object, e As ErrorEventArgs)
        If Me.InvokeRequired Then
            Dim methodToCallOnInvokeControlThread As New EventHandler(Of ErrorEventArgs)(AddressOf HandleIntegrationError)
            Me.Invoke(methodToCallOnInvokeControlThread, sender, e)
        Else
            ii_errorCount += 1
            UpdateMessageLabel()
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Builds the summary text. For example, 3 messages and 2 errors give "3 messages and 2
    ''' errors"; 0 messages and 1 error give "1 errors"; both zero give an empty label.
    ''' </summary>
    Private Sub UpdateMessageLabel()
        If Me.InvokeRequired Then
            Dim methodToCallOnInvokeControlThread As New Action(AddressOf UpdateMessageLabel)
            Me.Invoke(methodToCallOnInvokeControlThread)
        Else
            Dim ls_message As String = ""

            If ii_messageCount > 0 Then
                ls_message = ii_messageCount & " messages"
            End If

            If ii_errorCount > 0 Then
                If ii_messageCount > 0 Then
                    ls_message = ls_message & " and "
                End If

                ls_message = ls_message & ii_errorCount & " errors"
            End If

            lblMessageCount.Text = ls_message
        End If
    End Sub


#End Region

#End Region

#Region "Events"

#Region "UI Events"

    ''' <summary>
    ''' Each radio handler acts only on the button becoming checked, so the one being unchecked at
    ''' the same moment does not apply its type.
    ''' </summary>
    Private Sub optDisabled_CheckedChanged(sender As Object, e As EventArgs) Handles optDisabled.CheckedChanged
        Try
            If optDisabled.Checked Then
                Me.SetScheduleOptions(Integration.ScheduleType.Disabled)
            End If
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub optDaily_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDaily.CheckedChanged
        Try

            If optDaily.Checked Then
                Me.SetScheduleOptions(Integration.ScheduleType.Daily)
            End If

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub optRecurring_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRecurring.CheckedChanged
        Try
            If optRecurring.Checked Then
                Me.SetScheduleOptions(Integration.ScheduleType.Recurring)
            End If

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves through a modal ProgressForm given the schedule item's SaveSettings as its action, and
    ''' disposes the form once the dialog closes.
    ''' </summary>
    Private Sub SaveScheduleSettings()
        Dim f As New ProgressForm
        f.SetAction(AddressOf Me.ScheduleItem.SaveSettings, "Saving Schedule Settings...", Nothing)
        f.ShowDialog()
        f.Dispose()
    End Sub

    Private Sub cbSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSaveSettings.Click
        Try

            SaveScheduleSettings()
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the schedule after checking that it is Daily or Recurring and has at least one day
    ''' ticked. Yes installs and starts it as a service and exits. Cancel exits. No falls through to
    ''' run it inside this control.
    ''' </summary>
    Private Sub cbStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbStart.Click
        Try
            If optDaily.Checked Or optRecurring.Checked Then
                If chkMonday.Checked Or chkTuesday.Checked Or chkWednesday.Checked Or chkThursday.Checked Or chkFriday.Checked Or chkSaturday.Checked Or chkSunday.Checked Then


                    Select Case MessageBox.Show("Would you like to run this as a service?", APP_NAME, MessageBoxButtons.YesNoCancel)

                        Case Windows.Forms.DialogResult.Yes
                            ' Settings are saved before any service work, so the service reads the
                            ' current schedule.
                            Me.SaveScheduleSettings()
                            Dim service As New ServiceManager

                            ' An already running service for this schedule is stopped first, with
                            ' up to 30 seconds allowed, before it is started again with possibly
                            ' new credentials.
                            If service.IsScheduleServiceRunningOnMachine(io_scheduleItem.ScheduleItemID) Then

                                Dim lo_f As New ProgressForm
                                lo_f.SetAction(AddressOf _stopService, "Stopping Service " & io_scheduleItem.DisplayName, io_scheduleItem.ScheduleItemID)
                                lo_f.ShowDialog(Me)
                                lo_f.Dispose()

                            End If

                            Dim f As New ServiceUserLogin
                            f.ShowDialog()

                            ' Credentials are copied only when the user chose another account and
                            ' gave a non-blank user name; otherwise the schedule keeps the values
                            ' it already has.
                            If f.UseOtherAccount AndAlso Not String.IsNullOrWhiteSpace(f.UserName) Then
                                Me.io_scheduleItem.ServiceUserName = f.UserName
                                Me.io_scheduleItem.ServiceUserPassword = f.Password
                            End If
                            f.Dispose()

                            Dim io_f As New ProgressForm
                            io_f.SetAction(AddressOf _startService, "Starting Service " & io_scheduleItem.DisplayName, io_scheduleItem)
                            io_f.ShowDialog(Me)
                            io_f.Dispose()
                            Exit Sub

                        Case Windows.Forms.DialogResult.Cancel
                            Exit Sub

                    End Select

                Else
                    MessageBox.Show("A repeat schedule cannot be started while no days have been selected.", APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                MessageBox.Show("A repeat schedule cannot be started while it is currently disabled.", APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub

            End If


            ' In-process run: the buttons are switched before starting, then panels for all active
            ' items are built so their output has a target.
            cbStart.Enabled = False
            cbRunOnce.Enabled = False
            cbStop.Enabled = True
            Me.SaveScheduleSettings()


            LoadActiveTabs()
            Me.StartScheduleItem()

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try


    End Sub

    Private Sub _stopService(ByVal ai_scheduleItem As Integer)
        Try
            Dim io_serviceManager As New ServiceManager
            io_serviceManager.StopScheduleService(ai_scheduleItem, New TimeSpan(0, 0, 30))
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Takes the schedule item as Object to fit the ProgressForm action. It installs the service
    ''' only if it is not already installed, starts it with a 30 second timeout, and then closes the
    ''' parent form on the UI thread.
    ''' </summary>
    Private Sub _startService(ByVal ao_scheduleItem As Object)
        Try
            Dim io_serviceManager As New ServiceManager
            Dim lo_scheduleItem As ScheduleItem = CType(ao_scheduleItem, ScheduleItem)
            If Not io_serviceManager.IsScheduleServiceInstalledOnMachine(Me.io_scheduleItem.ScheduleItemID) Then
                io_serviceManager.InstallScheduleService(Me.io_scheduleItem.ScheduleItemID, lo_scheduleItem.AppObject.GetProfile, False, io_scheduleItem.ServiceUserName, io_scheduleItem.ServiceUserPassword, False)
            End If

            io_serviceManager.StartScheduleService(Me.io_scheduleItem.ScheduleItemID, New TimeSpan(0, 0, 30))
            Me.Invoke(New Action(AddressOf ParentForm.Close))
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Only requests the stop and shows "Stopping..."; the buttons come back when the schedule
    ''' raises its finish event.
    ''' </summary>
    Private Sub cbStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbStop.Click

        Try
            Me.io_scheduleItem.Stop()

            cbStop.Enabled = False
            cbStop.Text = "Stopping..."
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each Checked change raises lvMain_ItemChecked, so these three handlers also change each
    ''' item's Active setting. They reach only the rows currently listed.
    ''' </summary>
    Private Sub cbSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles llSelectAll.Click
        Try

            For Each lo_tab As ListViewItem In lvMain.Items
                lo_tab.Checked = True
            Next

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbInvertSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles llInvertSelection.Click
        Try
            For Each lo_tab As ListViewItem In lvMain.Items
                lo_tab.Checked = Not lo_tab.Checked
            Next
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles llSelectNone.Click
        Try

            For Each lo_tab As ListViewItem In lvMain.Items
                lo_tab.Checked = False
            Next

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _initialised = True
    End Sub

    ''' <summary>
    ''' Restores the buttons after a Run Once run. When ib_runOnce is False the completion is
    ''' ignored here, and the finish handler below restores them.
    ''' </summary>
    Private Sub io_scheduleItem_ScheduleCompleted(sender As Object, e As EventArgs) Handles io_scheduleItem.ScheduleCompleted

        Try


            If Me.InvokeRequired Then
                Dim methodToCallOnInvokeControlThread As New EventHandler(AddressOf io_scheduleItem_ScheduleCompleted)
                Me.Invoke(methodToCallOnInvokeControlThread, sender, e)

            Else
                If ib_runOnce Then
                    Me.cbRunOnce.Enabled = True
                    Me.cbStart.Enabled = True
                    Me.cbStop.Enabled = False
                    cbStop.Text = "Stop"
                    ib_runOnce = False
                End If
            End If
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub EmailStandardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmailStandardToolStripMenuItem.Click
        Try
            Me.ScheduleItem.SendEmailToStandard(False)
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub EmailOtherToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmailOtherToolStripMenuItem.Click
        Try
            Me.ScheduleItem.SendEmailToOther()
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbAdvancedSettings_Click(sender As Object, e As EventArgs) Handles cbAdvancedSettings.Click
        Try
            Dim f As New ScheduleSettingsForm
            f.SetScheduleItem(Me.ScheduleItem)
            f.ShowDialog(Me)
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub lblMessageCount_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblMessageCount.LinkClicked
        Try
            Dim frm As New ScheduleFeedbackForm()
            ' Opens the feedback view for this schedule's current run ID, so it shows the messages
            ' counted on the label.
            frm.SetRunID(Me.io_scheduleItem.ScheduleItemID, Me.io_scheduleItem.RunID)

            frm.Show()

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A new run resets both counters and clears the label.
    ''' </summary>
    Private Sub io_scheduleItem_ScheduleStarted(sender As Object, e As EventArgs) Handles io_scheduleItem.ScheduleStarted
        Try
            ii_errorCount = 0
            ii_messageCount = 0
            UpdateMessageLabel()

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmbShowData_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbShowData.SelectedIndexChanged
        Try
            UpdateBatchItemOutputVerbosity()
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the chosen detail level to every batch item's output control, including items whose
    ''' panel has not been built yet.
    ''' </summary>
    Private Sub UpdateBatchItemOutputVerbosity()
        For Each lo_batchItem In io_scheduleItem.BatchIntegrationItems
            Select Case cmbShowData.SelectedIndex
                Case 0
                    lo_batchItem.GetVisualComponent.SetOutputVerbosity(OutputVerbosity.Full)
                Case 1
                    lo_batchItem.GetVisualComponent.SetOutputVerbosity(OutputVerbosity.Simple)
                Case Else
                    lo_batchItem.GetVisualComponent.SetOutputVerbosity(OutputVerbosity.Full)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Despite its name, this is wired to RecurringScheduleFinished and is also called directly
    ''' when starting fails. It re-enables Start and Run Once, resets Stop, and clears the run-once
    ''' flag.
    ''' </summary>
    Private Sub io_scheduleItem_StopRequestedByUser(sender As Object, e As EventArgs) Handles io_scheduleItem.RecurringScheduleFinished

        Try

            If Me.InvokeRequired Then
                Dim methodToCallOnInvokeControlThread As New EventHandler(AddressOf io_scheduleItem_StopRequestedByUser)
                Me.Invoke(methodToCallOnInvokeControlThread, sender, e)
            Else


                cbStart.Enabled = True
                cbRunOnce.Enabled = True
                cbStop.Enabled = False
                cbStop.Text = "Stop"
                ib_runOnce = False

            End If
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the stored rows, reusing the same row objects so their check states
    ''' stay. li_index pairs each batch item with the row LoadTabs built for it at the same
    ''' position.
    ''' </summary>
    Private Sub chkOnlyShowSelected_CheckedChanged(sender As Object, e As EventArgs) Handles chkOnlyShowSelected.CheckedChanged
        Try
            Dim li_index As Integer = 0
            lvMain.Items.Clear()

            For Each lo_batchItem In io_scheduleItem.BatchIntegrationItems
                If Not chkOnlyShowSelected.Checked OrElse lo_batchItem.GetIntegrationItemSettings.Active Then
                    lvMain.Items.Add(io_nodes(li_index))
                End If

                li_index = li_index + 1
            Next

        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' List to settings direction of the Active sync; writing Active raises the settings'
    ''' PropertyChanged, and the inequality test in IntegrationItemSettingPropertyChanged stops it
    ''' there.
    ''' </summary>
    Private Sub lvMain_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvMain.ItemChecked
        Try
            Dim lo_item As BatchIntegrationItem = CType(e.Item.Tag, BatchIntegrationItem)

            If lo_item.GetIntegrationItemSettings.Active <> e.Item.Checked Then
                lo_item.GetIntegrationItemSettings.Active = e.Item.Checked
            End If
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With several rows selected, only the first is shown.
    ''' </summary>
    Private Sub lvMain_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvMain.SelectedIndexChanged
        Try
            If lvMain.SelectedItems.Count > 0 Then
                Me.BringItemToFront(CType(lvMain.SelectedItems(0).Tag, BatchIntegrationItem))
            End If
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets ib_runOnce before starting so ScheduleCompleted knows to restore the buttons, then
    ''' saves settings and builds active panels, as the in-process start does.
    ''' </summary>
    Private Sub cbRunOnce_Click(sender As Object, e As EventArgs) Handles cbRunOnce.Click
        Try
            ib_runOnce = True

            cbStart.Enabled = False
            cbRunOnce.Enabled = False
            cbStop.Enabled = True
            Me.SaveScheduleSettings()


            LoadActiveTabs()
            Me.RunScheduleOnce()


        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' ib_hasLoaded is set before loading because LoadTabs and LoadSettings do nothing while it is
    ''' False. Loading runs as a modal ProgressForm action.
    ''' </summary>
    Private Sub IntegrationScheduleControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ib_hasLoaded = True
            If Not Me.Disposing Then
                Dim f As New ProgressForm()
                f.SetAction(AddressOf LoadScheduleControl, "Loading Schedule...", Nothing)
                f.ShowDialog()

            End If
        Catch ex As Exception

            ExceptionManager.HandleError(ex)
        End Try


    End Sub

    Private Sub optRecurring_ControlRemoved(sender As Object, e As ControlEventArgs) Handles optRecurring.ControlRemoved

    End Sub

#End Region

End Class
