' Lets the user move a lead from its current status to one of the statuses configured as reachable
' from it, and pick a detail code for that status. Initialise must run before the form is shown:
' it loads two cached datastores, filters the status-flow rows to those leaving the initial
' status, and returns False when none remain. On load both datastores are bound to the two grids,
' and every row focus change refilters the detail grid to the current row's target status. OK, or
' a double-click on either grid, checks the row's hook and writes the new status through a lead
' action log. The dialog closes with OK only on success, and callers then read the three read-only
' properties.
Imports WeldaVan.DataWindow
Imports WeldaVan.UI
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.Configuration

Public Class LeadStatusChange

#Region "Declarations"

    Private _app As App = App.SharedInstance
    ''' <summary>
    ''' Status the lead starts from; it is both the retrieval argument and the filter value for the
    ''' status-flow datastore.
    ''' </summary>
    Private _initialStts As String = ""
    Private _newStts As String = ""
    Private _newSttsDtl As String = ""
    Private _leadNo As String = ""
    ''' <summary>
    ''' Filled only when a selection is processed, so after Cancel all three properties still return
    ''' empty strings.
    ''' </summary>
    Private _hookUsed As String = ""

    'datastore for status flow
    Private _detailDS As DataStore
    ''' <summary>
    ''' Status-flow rows, each with a target status code and a hook; _detailDS holds detail codes
    ''' keyed by status code.
    ''' </summary>
    Private _statusDS As DataStore


#End Region

#Region "Properties"

    Public ReadOnly Property NewStatusCode As String
        Get
            Return _newStts
        End Get
    End Property

    Public ReadOnly Property NewStatusDetail As String
        Get
            Return _newSttsDtl
        End Get
    End Property

    Public ReadOnly Property HookUsed As String
        Get
            Return _hookUsed
        End Get
    End Property

#End Region

#Region "Methods"

    Public Sub New()
        InitializeComponent()
        CompatibilityName = "w_response_select_leadstts"

        btnOK.CompatibilityName = "cb_ok"
        btnCancel.CompatibilityName = "cb_cancel"
        rvLeadStts.CompatibilityName = "dw_list"
        rvLeadSttsDtl.CompatibilityName = "dw_linked"
    End Sub

    ''' <summary>
    ''' Returns False, after telling the user, when no flow rows leave as_stts; the datastores are
    ''' loaded either way.
    ''' </summary>
    Public Function Initialise(as_leadNo As String, as_stts As String) As Boolean

        _initialStts = as_stts
        _leadNo = as_leadNo

        'Retrieve datastore for detail status
        _detailDS = _app.GetCacheManager().LoadCachedReport("d_list_cache_lsttsdtl",
                                               "",
                                               CacheManager.LoadCachedMode.CreateAndLoadIfNotFound,
                                               New List(Of String) From {
                                                    "datavalues\leadstts",
                                                    "datavalues\lsttsdtl"},
                                               Nothing)


        'Retrieve datastore
        _statusDS = _app.GetCacheManager().LoadCachedReport("d_list_cache_leadstts",
                                               "",
                                               CacheManager.LoadCachedMode.CreateAndLoadIfNotFound,
                                               New List(Of String) From {
                                                     "datavalues\leadstts",
                                                    "datavalues\lsttsseq"},
                                               New Object() {_initialStts})

        'do filter
        _statusDS.SetFilter("lsttsseq_fromsttscd='" & _initialStts & "'")
        ' Keeps only the transitions out of the initial status, e.g. initial "NEW" keeps rows
        ' whose lsttsseq_fromsttscd is "NEW".
        _statusDS.Filter()

        ' Zero rows means the lead has nowhere to move.
        If _statusDS.RowCount < 1 Then
            MessageBox.Show(Config.ParentForm, "You cannot change the status of this lead because no further statuses have been configured.",
                            Config.ApplicationTitle)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' This sub first populates the datawindows with data and then filters the child datawindow
    ''' </summary>
    Private Sub LeadStatusChange_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            'Populate datawindows
            rvLeadSttsDtl.SetDataStore(_detailDS, True)
            ' The detail grid is bound first, so the filter below has data to narrow once the
            ' status grid has a current row.
            rvLeadStts.SetDataStore(_statusDS, True)

            ' Without this call the detail grid would list the details of every status until the
            ' user changes row.
            SetDetailFilter()

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Filters detail status datawindow
    ''' </summary>
    Private Sub SetDetailFilter()
        ' CurrentRow is 1-based; 0 or a row past the end, as in an empty grid, leaves the detail
        ' filter as it was.
        If rvLeadStts.CurrentRow > 0 AndAlso rvLeadStts.CurrentRow <= rvLeadStts.RowCount Then
            ' Shows only the detail codes of the current row's target status, e.g. target "WON"
            ' shows the details whose leadsttscd is "WON".
            rvLeadSttsDtl.DataWindowControl.SetFilter("leadsttscd='" & rvLeadStts.GetItem(rvLeadStts.CurrentRow, "lsttsseq_tosttscd") & "'")
            rvLeadSttsDtl.DataWindowControl.Filter()
        End If
    End Sub

    ''' <summary>
    ''' On row focus change of the lead status datawindow, filter the detail status datawindow
    ''' </summary>
    Private Sub rvLeadStts_RowFocusChanged(sender As Object, e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles rvLeadStts.RowFocusChanged
        Try
            SetDetailFilter()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' On cancel button click, return cancel value
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub


    ''' <summary>
    '''When OK button is clicked, process the status selection
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ProcessStatusSelection()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Process the status selection
    ''' </summary>
    Private Sub ProcessStatusSelection()

        ' Reads the current rows of both grids, so the detail code comes from the filtered set for
        ' the chosen status.
        _newStts = rvLeadStts.GetItem(rvLeadStts.CurrentRow, "lsttsseq_tosttscd")
        _newSttsDtl = rvLeadSttsDtl.GetItem(rvLeadSttsDtl.CurrentRow, "lsttsdtlcd")
        _hookUsed = rvLeadStts.GetItem(rvLeadStts.CurrentRow, "lsttsseq_hook")

        ' A rejected hook saves nothing and leaves the dialog open.
        If ValidateHook() Then
            Using leadActionLog As New XmlApi.LeadActionLog(App.SharedInstance)
                Dim retCode As Integer = leadActionLog.NewRecord()
                ' The UI thread sleeps 1.2 seconds before the return code is checked.
                Threading.Thread.Sleep(1200)
                If retCode = 1 Then
                    ' CInt converts the lead number; a non-numeric value throws, and the event
                    ' handler that called this method catches it.
                    leadActionLog.SetLeadStatus(1, CInt(_leadNo), _newStts, _newSttsDtl)
                    leadActionLog.Save(True)
                    ' Setting DialogResult closes the modal dialog with OK.
                    DialogResult = DialogResult.OK
                Else
                    ' On failure the dialog stays open so the user can try again.
                    MsgBox("Unable to set lead status! Please try again.", MsgBoxStyle.OkOnly, "Unable to set lead status!")
                End If
            End Using
        End If
    End Sub


    ''' <summary>
    ''' Validate the hook
    ''' </summary>
    Private Function ValidateHook() As Boolean
        ' Hooks are matched after trimming and lowercasing, so " CheckPostponed " matches
        ' "checkpostponed".
        Select Case Trim(LCase(_hookUsed))
            Case "", "none"
                Return True
            ' Accepted here without any further check.
            Case "checkpostponed"
                Return True
            ' These three hooks all require the current user to hold the CRM Administrator role.
            Case "onlydbaauthority", "onlyadmingroup", "onlythedba"
                If App.SharedInstance.GetCurrentUser.HasRole(XmlApi.User.UserRole.CrmAdministrator) Then
                    Return True
                Else
                    MessageBox.Show("You cannot select this status as this requires you to have CRM Administrator rights.",
                                    Config.ApplicationTitle)
                    Return False
                End If
            ' Any other hook text blocks the selection and shows the text to the user.
            Case Else
                MessageBox.Show("The specified status hook '" & _hookUsed & "' is unknown.", "Status Hook")
                Return False

        End Select

    End Function

    ''' <summary>
    ''' Double click on lead status datawindow should process status selection
    ''' </summary>
    Private Sub rvLeadStts_DoubleClick(sender As Object, e As EventArgs) Handles rvLeadStts.DoubleClick
        Try
            ' A double-click on either grid acts the same as OK.
            ProcessStatusSelection()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Double click on lead status detail datawindow should process status selection
    ''' </summary>
    Private Sub rvLeadSttsDtl_DoubleClick(sender As Object, e As EventArgs) Handles rvLeadSttsDtl.DoubleClick
        Try
            ProcessStatusSelection()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

#End Region
End Class
