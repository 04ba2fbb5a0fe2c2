' Splitter that double-buffers its painting and can draw a thin light-grey vertical guide line
' down its centre.
Imports System.Drawing.Drawing2D

Namespace CrmCore.UI
Friend Class PanelSplitter
    Inherits Splitter
    Public Sub New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Private _drawLine As Boolean
    Public Property Drawline() As Boolean
        Get
            Return _drawLine
        End Get
        Set(ByVal value As Boolean)
            _drawLine = value
            ' Repaints at once so toggling the line shows without waiting for another paint.
            Me.Refresh()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Wipes the whole surface first, so anything painted before this line is covered by the
        ' back colour.
        e.Graphics.Clear(Me.BackColor)

        If Me.Drawline Then
            Using objPen As New Pen(Color.FromArgb(217, 217, 217))
                ' CInt rounds halves to even: a width of 9 puts the line at x = 4, a width of 11
                ' at x = 6; the line stops 15 pixels short of the bottom.
                e.Graphics.DrawLine(objPen, CInt(Me.Width / 2), 0, CInt(Me.Width / 2), Me.Height - 15)
            End Using
        End If
    End Sub

End Class
End Namespace
