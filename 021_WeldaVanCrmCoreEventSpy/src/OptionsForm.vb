' Lets the user edit the two lists of event names on which EventSpyHandler pauses, with one grid
' for before events and one for after events. On load each grid is filled from the handler's
' current list, one name per row. On OK each grid is read back into a set, and that set is passed
' to SetPauseEvents with the matching PauseEventType. Any exception goes to ExceptionManager, and
' the dialog result becomes OK only after both lists have been stored.
Imports WeldaVan.Core
Imports WeldaVan.UI
Imports WeldaVan.UI.Config
Imports WeldaVan.UI.DialogForms
Imports WeldaVan.UI.ErrorHandler

Public Class OptionsForm

    '--------------------------------------------------------------------------------------------
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = ActiveTheme.GetFormIcon()

    End Sub

    '--------------------------------------------------------------------------------------------
    Private Sub OptionsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            'Load the before events...
            For Each eventName As String In EventSpyHandler.PauseBeforeEvents
                dgvBefore.Rows.Add(New Object() {eventName})
            Next

            'Load the after events...
            For Each eventName As String In EventSpyHandler.PauseAfterEvents
                dgvAfter.Rows.Add(New Object() {eventName})
            Next

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    '--------------------------------------------------------------------------------------------
    Private Sub cbOK_Click(sender As Object, e As EventArgs) Handles cbOK.Click

        Try

            ' A HashSet drops repeats, so a name entered twice in one grid is stored once.
            Dim events As HashSet(Of String) _
                = New HashSet(Of String)

            Dim eventName As String

            'Retrieve the before events...
            For i As Integer = 0 To dgvBefore.Rows.Count - 1
                ' Cell values are trimmed, and blank or empty cells are skipped so that no empty
                ' name enters the set.
                eventName = Trim(dgvBefore.Item(0, i).Value)
                If eventName = "" Then
                    Continue For
                End If

                events.Add(eventName)
            Next

            EventSpyHandler.SetPauseEvents(PauseEventType.Before, events)

            ' A fresh set is used so that the set already handed to SetPauseEvents is left
            ' unchanged.
            events = New HashSet(Of String)

            'Retrieve the after events...
            For i As Integer = 0 To dgvAfter.Rows.Count - 1
                eventName = Trim(dgvAfter.Item(0, i).Value)
                If eventName = "" Then
                    Continue For
                End If

                events.Add(eventName)
            Next

            EventSpyHandler.SetPauseEvents(PauseEventType.After, events)

            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    '--------------------------------------------------------------------------------------------
    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cbCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
