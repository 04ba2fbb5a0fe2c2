' Shows the properties of the current EventSpyHandler.EventMessage in a grid so they can be edited
' while an event is paused, then writes the edits back on OK. The caller sets the pause type
' through SetPauseEventType before the form loads. Load uses that type to pick the title text and
' fills the grid from the message, and ApplyChanges sends each row back through SetDataString.
' Cancel leaves the message untouched.
Imports WeldaVan.Core
Imports WeldaVan.UI
Imports WeldaVan.UI.ErrorHandler

Public Class PauseEventForm

    Private Const TITLE_BEFORE As String = "This form allows for event properties to be adjusted before they are passed to plug-ins."
    Private Const TITLE_AFTER As String = "This form allows for event properties to be adjusted after they have been passed to plug-ins."

    ''' <summary>
    ''' Holds the type set by SetPauseEventType. If it is never set it stays zero, which matches no
    ''' PauseEventType member and so falls to the Case Else branch on load.
    ''' </summary>
    Private _pauseType As PauseEventType

    '-------------------------------------------------------
    Public Sub SetPauseEventType(eventType As PauseEventType)
        _pauseType = eventType
    End Sub

    '-------------------------------------------------------
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = UI.Config.ActiveTheme.GetFormIcon()

    End Sub

    '-------------------------------------------------------
    Private Sub PauseEventForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            Select Case _pauseType

                Case PauseEventType.Before
                    lblTitle.Text = TITLE_BEFORE
                    Me.Text = "Pause before event"

                Case PauseEventType.After
                    lblTitle.Text = TITLE_AFTER
                    Me.Text = "Pause after event"

                Case Else
                    MessageBox.Show(Config.ParentForm, "Unknown pause event type.", Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()

            End Select

            lblEventId.Text = EventSpyHandler.EventMessage.GetEventID()

            LoadGridView()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    '-------------------------------------------------------
    Private Sub LoadGridView()

        Dim eventMessage = EventSpyHandler.EventMessage

        Dim propertyName As String
        Dim propertyValue As String

        Dim propertyCount = eventMessage.GetDataCount()
        ' Data items are numbered from 1, so a message with three items is read at indexes 1, 2
        ' and 3, and a count of zero adds no rows.
        For i = 1 To propertyCount
            propertyName = eventMessage.GetDataName(i)
            ' The value is looked up by name, not by index, and is shown as a string.
            propertyValue = eventMessage.GetDataValueString(propertyName)

            Me.dgvMain.Rows.Add(New Object() {propertyName, propertyValue})
        Next

    End Sub

    '-------------------------------------------------------
    Private Sub ApplyChanges()

        Dim propertyName As Object
        Dim propertyValue As Object

        ' Every row is written back, edited or not, with column 0 as the name and column 1 as the
        ' value.
        For i As Integer = 0 To Me.dgvMain.Rows.Count - 1

            propertyName = Me.dgvMain.Rows(i).Cells(0).Value
            propertyValue = Me.dgvMain.Rows(i).Cells(1).Value

            EventSpyHandler.EventMessage.SetDataString(propertyName, propertyValue)

        Next

    End Sub

    '-------------------------------------------------------
    Private Sub cbOK_Click(sender As Object, e As EventArgs) Handles cbOK.Click
        Try
            ApplyChanges()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    '-------------------------------------------------------
    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cbCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
