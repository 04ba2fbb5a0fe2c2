' Paints eight dots in a ring in CircleColor. While its timer runs, a bright head advances one dot
' every 100 ms with fading dots behind it. IsRunning is the timer's state, so Start and Stop both
' change what OnPaint draws; when stopped, every dot is drawn at alpha 120. AutoStart starts the
' timer when the control is first created.
Namespace Controls
''' <summary>
''' A spinner: a ring of dots in CircleColor whose bright dot moves round while it runs.
''' </summary>
Public Class ProgressIndicator
    Inherits Control

    Private Const DOTS As Integer = 8
    Private WithEvents _timer As New Timer With {.Interval = 100}
    Private _position As Integer

    Public Property CircleColor As Color = Color.White
    ''' <summary>Starts spinning as soon as the control is created.</summary>
    Public Property AutoStart As Boolean

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
        BackColor = Color.Transparent
    End Sub

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return _timer.Enabled
        End Get
    End Property

    Public Sub Start()
        _timer.Start()
    End Sub

    Public Sub [Stop]()
        _timer.Stop()
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        If AutoStart Then Start()
    End Sub

    Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        _position = (_position + 1) Mod DOTS
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim size = Math.Min(Width, Height)
        ' Dot diameter is a fifth of the smaller side, at least 2. A 40 px control gives 8 px dots
        ' centred on a 16 px radius, so the ring just fits.
        Dim dot = Math.Max(2.0F, size / 5.0F)
        Dim radius = (size - dot) / 2.0F
        For i = 0 To DOTS - 1
            Dim angle = i * 2 * Math.PI / DOTS
            ' Alpha falls by 25 per dot behind the head: the head gets 255, the dot one step
            ' behind gets 230, and the seventh gets 80.
            Dim alpha = If(IsRunning, 255 - ((_position - i + DOTS) Mod DOTS) * 25, 120)
            Using brush As New SolidBrush(Color.FromArgb(Math.Max(alpha, 40), CircleColor))
                e.Graphics.FillEllipse(brush, CSng(Width / 2 + radius * Math.Cos(angle) - dot / 2), CSng(Height / 2 + radius * Math.Sin(angle) - dot / 2), dot, dot)
            End Using
        Next
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
