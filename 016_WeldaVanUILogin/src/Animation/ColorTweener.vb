' Interpolates a Color by easing each of A, R, G and B separately, clamping each channel into 0 to
' 255 before FromArgb rebuilds it.
Imports System.Drawing

Namespace Animation
    Friend Class ColorTweener
        Inherits Tweener(Of Color)

        Public Shared DefaultEasing As EasingAlgorithm = EasingAlgorithm.EaseInOutQuad

        Public Sub New(ByVal easing As EasingAlgorithm)
            MyBase.New(easing)
        End Sub

        Public Sub New()
            MyBase.New(DefaultEasing)
        End Sub

        ''' <summary>
        ''' NaN and positive infinity give 255, negative infinity gives 0; anything else is bounded
        ''' to 0..255.
        ''' </summary>
        Private Function Clamp(ByVal value As Double) As Integer
            If Double.IsNaN(value) OrElse Double.IsPositiveInfinity(value) Then Return 255
            If Double.IsNegativeInfinity(value) Then Return 0
            Return If(value > 255, 255, If(value < 0, 0, value))
        End Function

        Public Overrides Function ComputeValues(ByVal steps As Integer, ByVal start As Color, ByVal finish As Color) As IEnumerable(Of Color)
            ' CInt makes each channel difference signed, so a falling channel such as 200 to 50
            ' gives -150. The result holds exactly steps colors, for indexes 0 to steps-1.
            Return Enumerable.Range(0, steps).Select(Function(i) Color.FromArgb(Clamp(PerformStep(i, start.A, CInt(finish.A) - start.A, steps)), Clamp(PerformStep(i, start.R, CInt(finish.R) - start.R, steps)), Clamp(PerformStep(i, start.G, CInt(finish.G) - start.G, steps)), Clamp(PerformStep(i, start.B, CInt(finish.B) - start.B, steps))))
        End Function
    End Class
End Namespace
