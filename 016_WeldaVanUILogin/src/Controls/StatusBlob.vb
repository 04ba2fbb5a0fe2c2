' Paints a filled, antialiased circle in ForeColor over a transparent background, repainting
' whenever ForeColor changes.
Namespace Controls
''' <summary>
''' A round status dot drawn in ForeColor (the ping state of a database).
''' </summary>
Public Class StatusBlob
    Inherits Control

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
        BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnForeColorChanged(e As EventArgs)
        MyBase.OnForeColorChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Using brush As New SolidBrush(ForeColor)
            ' One pixel is taken off the width and height so the right and bottom edges of the
            ' ellipse are not clipped.
            e.Graphics.FillEllipse(brush, 0, 0, Width - 1, Height - 1)
        End Using
    End Sub
End Class
End Namespace
