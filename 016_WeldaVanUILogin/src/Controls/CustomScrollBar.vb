' Acts as a vertical scroll bar for the ScrollableControl in BoundTo. It reads that control's
' DisplayRectangle, ClientSize and AutoScrollPosition, and writes new positions back through
' ScrollTo. ThumbBounds maps the scroll position to pixels and OnMouseMove maps a dragged thumb
' back, so the two must stay inverse. Arrow clicks, page clicks on the track, the wheel and thumb
' drags all end in ScrollTo, which clamps and repaints. The bound control's own Scroll event also
' triggers a repaint.
Namespace Controls
''' <summary>
''' A flat vertical scroll bar for the scrollable control it is BoundTo: arrows at both ends
''' (ArrowImage, pointing down, flipped for the top one), a track and a thumb that can be dragged.
''' </summary>
Public Class CustomScrollBar
    Inherits Control

    Private Const STEP_SIZE As Integer = 20
    Private WithEvents _bound As ScrollableControl
    ''' <summary>
    ''' Distance from the thumb's top to the grab point during a drag; -1 means no drag is in
    ''' progress.
    ''' </summary>
    Private _dragOffset As Integer = -1

    Public Property ArrowColor As Color
    Public Property ArrowImage As Image
    Public Property ThumbColor As Color = Color.Gray
    Public Property TrackColor As Color = Color.DarkGray

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
    End Sub

    Public Property BoundTo As ScrollableControl
        Get
            Return _bound
        End Get
        Set(value As ScrollableControl)
            _bound = value
            Invalidate()
        End Set
    End Property

    Private ReadOnly Property ArrowHeight As Integer
        Get
            Return Width
        End Get
    End Property

    ''' <summary>Height of the content that is out of view (0 when everything fits).</summary>
    Private ReadOnly Property ScrollRange As Integer
        Get
            If _bound Is Nothing Then Return 0
            Dim content = _bound.DisplayRectangle.Height
            Return Math.Max(0, content - _bound.ClientSize.Height)
        End Get
    End Property

    Private ReadOnly Property ScrollPosition As Integer
        Get
            ' AutoScrollPosition reads negative while scrolled down, so it is negated to give a
            ' 0-based offset.
            Return If(_bound Is Nothing, 0, -_bound.AutoScrollPosition.Y)
        End Get
    End Property

    Private Function ThumbBounds() As Rectangle
        Dim track = Height - 2 * ArrowHeight
        If track <= 0 OrElse _bound Is Nothing Then Return Rectangle.Empty
        Dim content = Math.Max(1, _bound.DisplayRectangle.Height)
        ' Thumb length is the visible share of the content, at least 10 px. With Height 200 and
        ' Width 16 the track is 168 px, and client 250 of content 1000 gives a 42 px thumb.
        ' Position 375 of range 750 then puts its top at 16 + 63 = 79.
        Dim thumb = Math.Max(10, CInt(track * Math.Min(1.0, _bound.ClientSize.Height / content)))
        Dim top = If(ScrollRange = 0, 0, CInt((track - thumb) * ScrollPosition / ScrollRange))
        Return New Rectangle(0, ArrowHeight + top, Width, thumb)
    End Function

    Public Sub ScrollTo(position As Integer)
        If _bound Is Nothing Then Return
        ' The value is clamped to 0..ScrollRange. The setter takes a positive offset even though
        ' the getter returns a negative one.
        _bound.AutoScrollPosition = New Point(0, Math.Max(0, Math.Min(ScrollRange, position)))
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Dim thumb = ThumbBounds()
        If e.Y < ArrowHeight Then
            ScrollTo(ScrollPosition - STEP_SIZE)
        ElseIf e.Y >= Height - ArrowHeight Then
            ScrollTo(ScrollPosition + STEP_SIZE)
        ElseIf thumb.Contains(e.Location) Then
            _dragOffset = e.Y - thumb.Top
        Else
            ' A click on the track beside the thumb pages by one client height toward the click.
            ScrollTo(ScrollPosition + If(e.Y < thumb.Top, -1, 1) * _bound.ClientSize.Height)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If _dragOffset < 0 Then Return
        Dim thumb = ThumbBounds()
        Dim free = Height - 2 * ArrowHeight - thumb.Height
        ' Inverts ThumbBounds by scaling the thumb's top within the track, over the free track
        ' length, to ScrollRange. With the example above, a thumb top of 63 maps back to 375.
        If free > 0 Then ScrollTo(CInt((e.Y - _dragOffset - ArrowHeight) * ScrollRange / free))
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        _dragOffset = -1
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ScrollTo(ScrollPosition - Math.Sign(e.Delta) * STEP_SIZE)
    End Sub

    Private Sub _bound_Scroll(sender As Object, e As ScrollEventArgs) Handles _bound.Scroll
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.Clear(TrackColor)
        Using brush As New SolidBrush(ThumbColor)
            e.Graphics.FillRectangle(brush, ThumbBounds())
        End Using
        Dim bottom As New Rectangle(0, Height - ArrowHeight, Width, ArrowHeight)
        Dim top As New Rectangle(0, 0, Width, ArrowHeight)
        If ArrowImage IsNot Nothing Then
            e.Graphics.DrawImage(ArrowImage, bottom)
            ' A flipped copy is made and disposed on every paint, so ArrowImage itself is left
            ' unflipped.
            Using flipped = CType(ArrowImage.Clone(), Image)
                flipped.RotateFlip(RotateFlipType.RotateNoneFlipY)
                e.Graphics.DrawImage(flipped, top)
            End Using
        Else
            Using brush As New SolidBrush(ArrowColor)
                e.Graphics.FillPolygon(brush, {New Point(3, bottom.Top + 5), New Point(Width - 3, bottom.Top + 5), New Point(Width \ 2, bottom.Bottom - 5)})
                e.Graphics.FillPolygon(brush, {New Point(3, top.Bottom - 5), New Point(Width - 3, top.Bottom - 5), New Point(Width \ 2, top.Top + 5)})
            End Using
        End If
    End Sub
End Class
End Namespace
