' A user control that wraps each click in cancelable ClickedBefore and ClickedAfter events. It
' shows itself only when both the normal visibility request and a separate customisation flag are
' true. It exchanges data with the server script through the EventMessage of the
' PsControlEventHandler created in its constructor, using keys prefixed with FullName. When
' IsBaseControl is set, the report viewers it holds add their details as well.
Imports System.ComponentModel

Namespace Forms
Public Partial Class UserControl
    Implements IControl

#Region "Designer"
    ''' <summary>
    ''' The event handler is created after the designer controls, and the PsControlEventHandler
    ''' property returns it only after this point.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _eventHandler = New PsControlEventHandler(Me)
    End Sub
#End Region

#Region "BaseControl class members"
    Private _eventHandler As PsControlEventHandler
    Private _customisationVisible As Boolean = True
    Private _visible As Boolean = True

    Private _fullName As String
    Private _compatibilityName As String
    ''' <summary>
    ''' A set, so each viewer is held at most once.
    ''' </summary>
    Private _reportViewers As New HashSet(Of DataWindow.ReportViewer)

#End Region

#Region "BaseControl inheritance"
    ''' <summary>
    ''' Only when this is True does PopulateEventDetails write the title, handle and cancel entries
    ''' and ask the report viewers for their details.
    ''' </summary>
    Public Property IsBaseControl As Boolean

    ''' <summary>
    ''' If a ClickedBefore handler sets Cancel, the base OnClick is skipped, so neither Click nor
    ''' ClickedAfter is raised.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        Dim ao_args As New CancelEventArgs
        OnClickBefore(ao_args)
        If ao_args.Cancel Then
            Exit Sub
        End If

        MyBase.OnClick(e)
        OnClickAfter(EventArgs.Empty)
    End Sub

    Public Event ClickedBefore As CancelEventHandler Implements IControl.ClickedBefore
    Public Event ClickedAfter As EventHandler Implements IControl.ClickedAfter

    Protected Overridable Sub OnClickBefore(ByVal e As CancelEventArgs)
        RaiseEvent ClickedBefore(Me, e)
    End Sub

    Protected Overridable Sub OnClickAfter(ByVal e As EventArgs)
        RaiseEvent ClickedAfter(Me, e)
    End Sub


    ''' <summary>
    ''' Records the requested state, but shows the control only if customisation also allows it. For
    ''' example, Visible = True with the flag False keeps it hidden until
    ''' SetCustomisationVisible(True).
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        _visible = value
        MyBase.SetVisibleCore(_visible And _customisationVisible)
    End Sub

    ''' <summary>
    ''' Applies the last requested visibility again under the new flag. _visible is saved and
    ''' written back, so the recorded request is the same after the call as before.
    ''' </summary>
    Public Sub SetCustomisationVisible(value As Boolean) Implements IControl.SetCustomisationVisible
        Dim visible As Boolean = _visible
        _customisationVisible = value
        Me.SetVisibleCore(_visible)
        _visible = visible
    End Sub

    Public Function GetCustomisationVisible() As Boolean Implements IControl.GetCustomisationVisible
        Return _customisationVisible
    End Function

    Public ReadOnly Property PsControlEventHandler As PsControlEventHandler
        Get
            Return _eventHandler
        End Get
    End Property
#End Region

#Region "IControl members"
	Public Property CompatibilityName As String Implements IControl.CompatibilityName
		Get
			Return _compatibilityName
		End Get
		Set(value As String)
			_compatibilityName = value
		End Set
	End Property

    Public Property FullName As String Implements IControl.FullName
		Get
            ' Generated the first time it is read, then cached. Setting it to Nothing or an empty
            ' string makes the next read generate it again.
            If String.IsNullOrEmpty(_fullName) Then
                _fullName = PsControlEventHandler.GenerateFullName(Me)
            End If

            Return _fullName
		End Get
		Set(value As String)
			_fullName = value
		End Set
	End Property

    Public Sub HandleGeneralEventFeedback() Implements IControl.HandleGeneralEventFeedback
        Dim ls_value As String = PsControlEventHandler.EventMessage.GetDataValueString(Me.FullName & ".text")
        ' Text is replaced only when the script's value differs and is not blank after trimming.
        ' For example, "  " or a missing key leaves the current text, so the script cannot clear
        ' it this way.
        If (Me.Text <> ls_value And Trim(ls_value) <> "") Then
            Me.Text = ValueHelper.IfEmptyString(ls_value)
        End If
    End Sub

    Public Sub PopulateEventDetails() Implements IControl.PopulateEventDetails
        Dim eventMessage As WeldaVan.XmlApi.EventMessage = PsControlEventHandler.EventMessage

        If (Me.IsBaseControl) Then
            eventMessage.SetDataString(Me.FullName & ".title", Me.Text)
            eventMessage.SetDataString(Me.FullName & ".handle", Me.Handle.ToString)
            ' Resets the cancel flag to "0" for each event, so the control is not cancelled unless
            ' the script sets it to "1".
            eventMessage.SetDataString(Me.FullName & ".cancel", "0")

            PopulateReportReviewerEventDetails()
        End If

        eventMessage = Nothing
    End Sub

    Private Sub PopulateReportReviewerEventDetails()
        ' Runs only when IsBaseControl is True, after this control's own entries are written.
        For Each reportViewer As DataWindow.ReportViewer In _reportViewers
            reportViewer.PopulateEventDetails()
        Next
    End Sub

    Friend Sub AddReportViewer(reportViewer As DataWindow.ReportViewer)
        ' Adding a viewer that is already held does nothing, and so does removing one that is not.
        If Not _reportViewers.Contains(reportViewer) Then
            _reportViewers.Add(reportViewer)
        End If
    End Sub

    Friend Sub RemoveReportViewer(reportViewer As DataWindow.ReportViewer)
        If _reportViewers.Contains(reportViewer) Then
            _reportViewers.Remove(reportViewer)
        End If
    End Sub

#End Region
End Class
End Namespace
