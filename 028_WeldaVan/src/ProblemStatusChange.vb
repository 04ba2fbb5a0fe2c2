' A modal dialog in which the user picks the next status and status detail for a problem.
' Initialise must be called before the form is shown. It stores the problem number, current status
' and owner, loads the cached status-sequence and detail lists, and narrows the sequence list to
' transitions out of the current status. On load, both lists are bound to their controls, and the
' detail list follows the selected target status. OK, or a double-click on either list, checks the
' transition's hook, writes a problem action log record and sets DialogResult to OK, after which
' callers read the result properties.
Option Strict Off
Option Explicit On

Imports Sybase.DataWindow
Imports System.Windows.Forms
Imports WeldaVan.Configuration
Imports WeldaVan.UI
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.XmlApi

Public Class ProblemStatusChange
	Inherits UI.Forms.BaseForm

	Private _app As App = App.SharedInstance

    ''' <summary>
    ''' Set by Initialise. The new status, detail and hook fields are refilled from the current rows
    ''' on each attempt, even when the hook check then fails.
    ''' </summary>
    Private _initialStts As String = ""
    Private _newStts As String = ""
    Private _newSttsDtl As String = ""
    Private _probNo As String = ""
    Private _hookUsed As String = ""
    Private _owner As String = ""

    ''' <summary>
    ''' The status store holds only transitions from the initial status; the detail store holds
    ''' details for all statuses and is filtered per target status.
    ''' </summary>
    Private lo_statusDS As WeldaVan.DataWindow.DataStore
    Private lo_detailDS As WeldaVan.DataWindow.DataStore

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

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.CompatibilityName = "w_response_select_probstts"

        btnOK.CompatibilityName = "cb_ok"
        btnCancel.CompatibilityName = "cb_cancel"

        rvProbStts.CompatibilityName = "dw_list"
        rvProbSttsDtl.CompatibilityName = "dw_linked"

    End Sub

    ''' <summary>
    ''' Returns False when no transition leaves the current status, telling the caller not to show
    ''' the form.
    ''' </summary>
    Public Function Initialise(ByVal as_probNo As String, ByVal as_stts As String,
                                ByVal owner As String) As Boolean

        _initialStts = as_stts
        _probNo = as_probNo
        _owner = owner
        lo_detailDS = _app.GetCacheManager().LoadCachedReport("d_list_cache_psttsdtl", "",
                          CacheManager.LoadCachedMode.UpdateCache, New String() {"datavalues\probstts", "datavalues\psttsdtl"}, Nothing)

        lo_statusDS = _app.GetCacheManager().LoadCachedReport("d_list_cache_probstts", "",
                                               CacheManager.LoadCachedMode.UpdateCache,
                                               New String() {"datavalues\probstts", "datavalues\psttsseq"},
                                                New String() {_initialStts})

        ' For example, an initial status of OPEN keeps only rows whose psttsseq_fromsttscd is
        ' OPEN. The value is inserted into the filter text as given.
        lo_statusDS.SetFilter("psttsseq_fromsttscd='" & _initialStts & "'")
        lo_statusDS.Filter()

        If lo_statusDS.RowCount < 1 Then
            MessageBox.Show(UI.Config.ParentForm, "You cannot change the status of this problem because no further statuses have been configured.",
                    UI.Config.ApplicationTitle)
            Return False
        End If

        Return True
    End Function

	''' <summary>
	''' Relies on Initialise having created both stores; the detail filter is applied after binding
	''' so it sees the status list's current row.
	''' </summary>
	Private Sub ProblemStatusChange_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

		Try
			rvProbSttsDtl.SetDataStore(lo_detailDS, True)

        rvProbStts.SetDataStore(lo_statusDS, True)
        SetDetailFilter()


		Catch ex As Exception
			Call ExceptionManager.HandleError(ex)
		End Try
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
		Try
			DialogResult = DialogResult.Cancel
		Catch ex As Exception
			Call ExceptionManager.HandleError(ex)
		End Try
	End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
		Try
			Call ProcessStatusSelection()
		Catch ex As Exception
			Call ExceptionManager.HandleError(ex)
		End Try

	End Sub

	Private Sub ProcessStatusSelection()

		' All three values come from the rows currently focused, so the double-click handlers
		' commit whatever rows have focus.
		_newStts = rvProbStts.GetItem(rvProbStts.CurrentRow, "psttsseq_tosttscd")
		_newSttsDtl = rvProbSttsDtl.GetItem(rvProbSttsDtl.CurrentRow, "psttsdtlcd")
		_hookUsed = rvProbStts.GetItem(rvProbStts.CurrentRow, "psttsseq_hook")

		If ValidateHook() Then
			Using actionLog As ProblemActionLog = New ProblemActionLog(App.SharedInstance)
				' The status is only written when the new log record is created. On failure the
				' dialog stays open so the user can retry.
				If actionLog.NewRecord() = ProblemActionLog.Status.Success Then
					actionLog.SetProblemStatus(ProblemActionLog.ChangeStatusAction.ProblemStatusChange,
													CInt(_probNo), _newStts, _newSttsDtl)
					actionLog.Save(True)
					DialogResult = DialogResult.OK
				Else
					MsgBox("Unable to set problem status! Please try again.", MsgBoxStyle.OkOnly,
						"Unable to set problem status!")
				End If
			End Using
		End If
	End Sub

	Private Sub SetDetailFilter()
		' Rows are 1-based. With no valid current row the detail list keeps its previous filter,
		' or none at all.
		If (rvProbStts.CurrentRow > 0 AndAlso rvProbStts.CurrentRow <= rvProbStts.RowCount) Then
			rvProbSttsDtl.DataWindowControl.SetFilter("probsttscd='" & rvProbStts.GetItem(rvProbStts.CurrentRow, "psttsseq_tosttscd") & "'")
			rvProbSttsDtl.DataWindowControl.Filter()
		End If
	End Sub

	Private Sub rvProbStts_RowFocusChanged(ByVal sender As Object, ByVal e As RowFocusChangedEventArgs) Handles rvProbStts.RowFocusChanged
		Try
			SetDetailFilter()
		Catch ex As Exception
			ExceptionManager.HandleError(ex)
		End Try
	End Sub

	Private Function ValidateHook() As Boolean
		' Matching ignores case and surrounding spaces, so " None " is treated as "none".
		Select Case Trim(LCase(_hookUsed))
			Case "", "none"
				Return True
			' These three hook names share one rule: the user must hold the Administrator role.
			Case "onlydbaauthority", "onlythedba", "onlyadmingroup"
				If App.SharedInstance.GetCurrentUser().HasRole(User.UserRole.Administrator) Then
					Return True
				End If
				MessageBox.Show("You cannot select this status as this requires you to have CRM Administrator rights.", UI.Config.ApplicationTitle)
				Return False
			Case "closetooriginator"
				Return True
			Case "closebyoriginator"
				' Compares the user ID with the owner passed to Initialise, ignoring case.
				If LCase(App.SharedInstance.GetUserID()) = LCase(_owner) Then
					Return True
				End If
				MessageBox.Show("You cannot select this status because you are not the originator.", UI.Config.ApplicationTitle)
				Return False
			' Any hook not listed above blocks the selection.
			Case Else ' handle error
				MessageBox.Show("The specified status hook '" & _hookUsed & "' is unknown.", "Status Hook")
				Return False
		End Select
	End Function

	Private Sub rvProbStts_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles rvProbStts.DoubleClick
		Try
			Call ProcessStatusSelection()
		Catch ex As Exception
			Call ExceptionManager.HandleError(ex)
		End Try
	End Sub

	''' <summary>
	''' A double-click here commits the focused detail together with the focused status row.
	''' </summary>
	Private Sub rvProbSttsDtl_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles rvProbSttsDtl.DoubleClick
		Try
			Call ProcessStatusSelection()
		Catch ex As Exception
			Call ExceptionManager.HandleError(ex)
		End Try
	End Sub

End Class
