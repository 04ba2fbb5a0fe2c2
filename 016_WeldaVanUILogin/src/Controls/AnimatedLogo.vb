' Draws Text in Font and ForeColor and fades it in each time the control becomes visible.
' OnVisibleChanged resets _alpha to zero and starts the timer, each tick raises _alpha and
' repaints, and OnPaint uses _alpha as the alpha of the text colour.
Namespace Controls
''' <summary>
''' The product name on the splash: Text in Font and ForeColor, faded in when the control is shown.
''' </summary>
Public Class AnimatedLogo
    Inherits Control

    Private WithEvents _timer As New Timer With {.Interval = 40}
    Private _alpha As Integer

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
        BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible Then
            _alpha = 0
            _timer.Start()
        End If
    End Sub

    Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        ' Steps of 25 every 40 ms go 0, 25 … 250 and are then clamped to 255, so the fade takes 11
        ' ticks, about 440 ms, and the timer stops itself.
        _alpha = Math.Min(255, _alpha + 25)
        If _alpha = 255 Then _timer.Stop()
        Invalidate()
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Color.FromArgb(_alpha, ForeColor), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
