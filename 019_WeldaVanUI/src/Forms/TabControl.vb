' Tab control that joins the event system through IControl. The constructor attaches a
' PsTabControlEventHandler, and clicks raise a cancelable ClickedBefore and then ClickedAfter
' around the base click. Actual visibility requires both the requested value and a customisation
' flag. The selected index travels through the shared EventMessage under FullName +
' ".selectedindex": PopulateEventDetails writes it and HandleGeneralEventFeedback reads it back.
Imports System.ComponentModel

Namespace Forms
Public Class TabControl
    Implements IControl

    Public Event ClickedBefore As CancelEventHandler Implements IControl.ClickedBefore
    Public Event ClickedAfter As EventHandler Implements IControl.ClickedAfter

    Private _eventHandler As PsControlEventHandler
    Private _customisationVisible As Boolean = True
    Private _visible As Boolean = True
    Private _fullName As String
    Private _compatibilityName As String

    Public Sub New()
        _eventHandler = New PsTabControlEventHandler(Me)
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        Dim ce As New ComponentModel.CancelEventArgs
        OnClickBefore(ce)
        ' A cancel from any ClickedBefore handler skips both the base click and ClickedAfter.
        If ce.Cancel Then

        Else
            MyBase.OnClick(e)
            OnClickAfter(EventArgs.Empty)
        End If
    End Sub

    Protected Overridable Sub OnClickBefore(e As ComponentModel.CancelEventArgs)
        RaiseEvent ClickedBefore(Me, e)
    End Sub

    Protected Overridable Sub OnClickAfter(e As EventArgs)
        RaiseEvent ClickedAfter(Me, e)
    End Sub

#Region " Properties Customisation "
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        ' The request is kept separately, so lifting the customisation flag later restores it;
        ' e.g. requested visible but hidden by customisation shows again after
        ' SetCustomisationVisible(True).
        _visible = value
        MyBase.SetVisibleCore((_visible And _customisationVisible))
    End Sub

    Public Sub SetCustomisationVisible(value As Boolean) Implements IControl.SetCustomisationVisible
        ' The stored request is reapplied together with the new flag, and it is saved and restored
        ' around that call.
        Dim tmpVisible As Boolean = _visible

        _customisationVisible = value
        SetVisibleCore(_visible)

        _visible = tmpVisible
    End Sub

    Public Function GetCustomisationVisible() As Boolean Implements IControl.GetCustomisationVisible
        Return _customisationVisible
    End Function
#End Region

#Region " Implementation of IControl "
    Public ReadOnly Property PsControlEventHandler As PsControlEventHandler
        Get
            Return _eventHandler
        End Get
    End Property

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
            ' Generated on the first read while unset or empty and then cached. Setting an empty
            ' value makes the next read generate it again.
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
        Dim tab As Integer
        ' A missing or non-numeric value leaves the selection alone, and the index is assigned
        ' only when it differs.
        If Integer.TryParse(PsControlEventHandler.EventMessage.GetDataValueString(FullName + ".selectedindex"), tab) Then
            If Not (tab = Me.SelectedIndex) Then
                Me.SelectedIndex = tab
            End If
        End If
    End Sub

    Public Sub PopulateEventDetails() Implements IControl.PopulateEventDetails
        With PsControlEventHandler.EventMessage
            ' Writes the current index under the same key that HandleGeneralEventFeedback reads.
            .SetDataString(FullName + ".selectedindex", SelectedIndex)
        End With
    End Sub
#End Region

End Class
End Namespace
