Namespace Controls
''' <summary>
''' A label that shows HoverColor while the mouse is over it and DownColor while a button is held on it.
''' </summary>
Public Class HoverLabel
    Inherits Label

    Private _normalColor As Color
    Private _hovering As Boolean

    Public Property HoverColor As Color = Color.White
    Public Property DownColor As Color = Color.Gray

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        If Not _hovering Then _normalColor = ForeColor
        _hovering = True
        ForeColor = HoverColor
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        If _hovering Then ForeColor = _normalColor
        _hovering = False
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        ForeColor = DownColor
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        ForeColor = If(_hovering, HoverColor, _normalColor)
        MyBase.OnMouseUp(e)
    End Sub
End Class
End Namespace
