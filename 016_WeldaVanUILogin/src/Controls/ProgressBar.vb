' Draws a row of five small filled circles that a timer slides left to right across the control,
' each moving fast when left of the control and slowly near its centre, then restarts the row once
' every dot has passed the right edge. The constructor and OnSizeChanged cache the width-based
' divisor and vertical offset that the tick handler and OnPaint read. The timer starts on load,
' and each tick moves the dots and repaints.
Imports System.Collections.Generic
Imports System.Drawing


Namespace Controls

    Friend Class ProgressBar

        Private Const DOT_COUNT As Integer = 5
        Private Const DOT_PADDING As Integer = 80
        Private Const DOT_SIZE As Integer = 6
        ''' <summary>
        ''' X positions of the dots' left edges in pixels, in left-to-right order, 86 pixels apart.
        ''' </summary>
        Private ReadOnly _dotList As List(Of Decimal)
        Private _widthOverPi As Decimal
        Private _middleLine As Decimal
        Private _dotBrush As SolidBrush

#Region "Constructors"

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Setting the control style.
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
            Me.SetStyle(ControlStyles.Selectable, False)
            Me.SetStyle(ControlStyles.UserPaint, True)

            _dotList = New List(Of Decimal)

            Dim dotCtr As Integer
            For dotCtr = 0 To DOT_COUNT - 1
                ' Starts the dots at -350, -264, -178, -92 and -6, so at first only the last dot
                ' is partly visible.
                Me._dotList.Add(-350 + dotCtr * (DOT_SIZE + DOT_PADDING))

            Next

            Me._widthOverPi = CDec(Me.Width / Math.PI * -1)

            ' Top edge that centres the dots vertically; for example, Height 20 gives (20 - 6) / 2
            ' = 7.
            Me._middleLine = CDec(CInt(Math.Round((Me.Height - DOT_SIZE) / 2)))

            Me._dotBrush = New SolidBrush(Me.ForeColor)

        End Sub

#End Region

#Region "Override methods"

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)

            Me.tmrAnimate.Start()

        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)

            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

            For Each dotX As Decimal In Me._dotList
                e.Graphics.FillEllipse(Me._dotBrush,
                                            Convert.ToSingle(dotX),
                                            Convert.ToSingle(Me._middleLine),
                                            Convert.ToSingle(DOT_SIZE),
                                            Convert.ToSingle(DOT_SIZE)
                                            )
            Next

        End Sub


#End Region

#Region "Control event handlers"

        Private Sub tmrAnimate_Tick(sender As Object, e As EventArgs) Handles tmrAnimate.Tick

            ' A reset tick moves nothing and does not repaint, so the next tick draws the row from
            ' its reset positions.
            If Me._dotList.All(Function(d) d > Me.Width) Then
                Me.ResetDots()
            Else

                For dotCtr As Integer = 0 To Me._dotList.Count - 1
                    Dim dotX As Decimal = Me._dotList(dotCtr)
                    ' The step is between 2.1 and 16.1 pixels, so every dot moves right on every
                    ' tick.
                    Me._dotList(dotCtr) += Me.GetAcceleration(dotX) * 7
                Next

                Me.Refresh()

            End If

        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)

            Me._widthOverPi = CDec(Me.Width / Math.PI * -1)
            Me._middleLine = CDec(CInt(Math.Round((Me.Height - DOT_SIZE) / 2)))

        End Sub


        Protected Overrides Sub OnForeColorChanged(e As EventArgs)
            MyBase.OnForeColorChanged(e)

            ' Frees the previous brush before replacing it; the check covers a colour change that
            ' can arrive before the constructor creates the first brush.
            If Me._dotBrush IsNot Nothing Then
                Me._dotBrush.Dispose()
            End If

            Me._dotBrush = New SolidBrush(Me.ForeColor)

        End Sub

#End Region

#Region "Control methods"

        Private Function GetAcceleration(x As Decimal) As Decimal
            ' Computes sin(-pi * x / Width) + 1.3, which lies in 0.3 to 2.3. For example, x =
            ' Width / 2 gives 0.3 (slowest), x = 0 gives 1.3, and x = -Width / 2 gives 2.3. A
            ' Width of zero makes the divisor zero, and the Decimal division throws.
            Return CDec(Math.Sin(CDbl(x / Me._widthOverPi)) + 1.3)
        End Function

        Private Sub ResetDots()
            Me._dotList.Clear()

            Dim dotCtr As Integer
            For dotCtr = 0 To DOT_COUNT - 1
                ' Restarts the row at -430 to -86, one spacing further left than the constructor's
                ' layout.
                Me._dotList.Add(-DOT_COUNT * (DOT_SIZE + DOT_PADDING) + dotCtr * (DOT_SIZE + DOT_PADDING))
            Next

        End Sub

#End Region

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

            ' Answers message &H84 with -1 itself and passes all other messages to the base
            ' procedure.
            If m.Msg = &H84 Then
                m.Result = New System.IntPtr(-1)
            Else
                MyBase.WndProc(m)
            End If

        End Sub

    End Class

End Namespace
