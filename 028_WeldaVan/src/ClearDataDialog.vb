' Lets the user pick which kinds of cached application data to clear, then runs the clearing
' function paired with each ticked checkbox in _actions. After clearing, it can optionally
' download profile configuration on the UI thread and refresh report definitions on a thread-pool
' thread. While that worker runs, the dialog locks its close controls. The worker reports progress
' back through SetStatusText and marshals every UI update with Invoke.
Imports WeldaVan.Configuration
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.CrmCore.Extensions
Imports WeldaVan.CrmCore.Globals
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.UI.Login

Partial Public Class ClearDataDialog
    Implements IStatusText
    ''' <summary>
    ''' Pairs of checkboxes and functions that clear the cached data that relates to the checkbox.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _actions As New Dictionary(Of CheckBox, Func(Of Boolean))()
    Private _appProfile As AppProfile
    Private _installation As Installation
    Private Sub llblSelectNone_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblSelectNone.LinkClicked
        For Each action In _actions.Keys
            action.Checked = False
        Next
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles cbApply.Click
        ' Apply stays disabled while the actions run, so a second click cannot start a parallel
        ' clear.
        cbApply.Enabled = False
        lblStatus.Visible = False
        ' Checked actions run in dictionary order. A False result, or an exception passed to
        ' ExceptionManager, ends the whole click, so later actions, the profile download and the
        ' report refresh are all skipped.
        For Each dele In _actions
            If dele.Key.Checked Then
                Try
                    If Not dele.Value.Invoke() Then Return
                Catch ex As Exception
                    ExceptionManager.HandleError(ex)
                    Return
                End Try
            End If
        Next

        If chkProfilesXml.Checked Then
            lblStatus.Visible = True
            lblStatus.Text = "Downloading profile configuration..."
            'Refresh profiles.xml
            Dim pipeFactory As System.ServiceModel.ChannelFactory(Of WeldaVan.BraberexClientService.IProfileHandler) = Nothing
            ' This call runs synchronously on the UI thread, so the dialog stays unresponsive
            ' until GetContactProfiles returns.
            Dim pipeProxy As WeldaVan.BraberexClientService.IProfileHandler = WeldaVan.Database.Utility.CreateProfileClient(pipeFactory)
            pipeProxy.GetContactProfiles(CrmHostForm.Instance.ClientInfo.Contno,
                                         CrmHostForm.Instance.ClientInfo.CWSKey,
                                         CInt(App.SharedInstance.GetProfile()))
            pipeFactory.Close()
            lblStatus.Visible = False
        End If
        If chkReportPbd.Checked Then
            lblStatus.Text = "Downloading reports..."
            lblStatus.Visible = True
            ' Closing is blocked because the worker still calls back into this form through
            ' Invoke.
            cbClose.Enabled = False
            Me.ControlBox = False
            Threading.ThreadPool.QueueUserWorkItem(
                AddressOf CheckReportDefsOnNewThread)
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Init()
    End Sub

    Public Sub SetStatusText(message As String) Implements IStatusText.SetStatusText
        ' CheckReportDefs calls this from the worker thread. Invoke re-enters the method on the UI
        ' thread, where InvokeRequired is False.
        If InvokeRequired Then
            Invoke(New Action(Sub() SetStatusText(message)))
        Else
            lblStatus.Text = message
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles cbClose.Click
        Close()
    End Sub

    Private Sub CheckReportDefsOnNewThread()
        Try
            ' The dialog itself is passed as the IStatusText receiver for progress messages.
            CrmCore.Globals.CacheManager.GetDwManager().CheckReportDefs(Me)
        Finally
            ' This runs in Finally so the controls unlock even if CheckReportDefs throws; the
            ' success message below is skipped in that case.
            Invoke(Sub()
                       cbClose.Enabled = True
                       Me.ControlBox = True
                       cbApply.Enabled = True
                       lblStatus.Visible = False
                   End Sub)
        End Try
        Me.Invoke(Sub() MessageBox.Show(
                                    "Application data cleared successfully." & vbNewLine & "It is recommended that you now restart the application."))
    End Sub
End Class
