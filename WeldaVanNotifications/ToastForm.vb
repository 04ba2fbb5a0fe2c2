Imports WeldaVan.UI.Resources

''' <summary>
''' A notification's toast: its image (013's ResourceManager), title and text, shown for the given number of seconds
''' (0 = DefaultDuration). Clicking it runs its action and closes it.
''' </summary>
Public Class ToastForm
    Inherits Form

    Public Const DefaultDuration As Integer = 8

    Private ReadOnly _command As NotifyAction
    Private WithEvents _closeTimer As New Timer()

    Public Sub New(title As String, text As String, imagePath As String, duration As Integer, command As NotifyAction)
        _command = command
        FormBorderStyle = FormBorderStyle.FixedSingle
        ControlBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        BackColor = Color.White
        Size = New Size(320, 90)

        Dim image As Image = Nothing
        Try
            image = ResourceManager.GetImage(imagePath, ResourceManager.ImageSize.ImageSize48)
        Catch ex As Exception
            ' No such image: the toast shows without one.
        End Try
        Dim left = 10
        If image IsNot Nothing Then
            Controls.Add(New PictureBox With {.Image = image, .SizeMode = PictureBoxSizeMode.Zoom, .Bounds = New Rectangle(10, 10, 48, 48)})
            left = 68
        End If
        Controls.Add(New Label With {.Text = title, .Font = New Font(Font, FontStyle.Bold), .AutoEllipsis = True, .Bounds = New Rectangle(left, 8, Width - left - 10, 20)})
        Controls.Add(New Label With {.Text = text, .AutoEllipsis = True, .Bounds = New Rectangle(left, 30, Width - left - 10, 50)})
        For Each child As Control In Controls
            AddHandler child.Click, AddressOf Toast_Click
        Next

        _closeTimer.Interval = If(duration > 0, duration, DefaultDuration) * 1000
        _closeTimer.Start()
    End Sub

    ''' <summary>A toast does not take the focus from the window the user works in.</summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Private Sub Toast_Click(sender As Object, e As EventArgs) Handles Me.Click
        Close()
        NotificationService.RunCommand(_command, False)
    End Sub

    Private Sub CloseTimer_Tick(sender As Object, e As EventArgs) Handles _closeTimer.Tick
        Close()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _closeTimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
