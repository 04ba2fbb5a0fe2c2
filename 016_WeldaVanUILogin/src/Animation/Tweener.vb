' Holds the easing choice and turns a step index into an eased value for the tweeners. The
' non-generic base exposes an Object-based ComputeValues. The generic subclass implements it by
' converting start and finish to T with Convert.ChangeType and calling the typed overload each
' concrete tweener supplies, which then calls PerformStep for each index.
Namespace Animation
    Friend MustInherit Class Tweener
        Public Enum EasingAlgorithm
            Linear
            EaseInOutQuad
        End Enum


        Private _Easing As EasingAlgorithm
        Public Property Easing As EasingAlgorithm
            Get
                Return _Easing
            End Get
            Set(ByVal value As EasingAlgorithm)
                _Easing = value
            End Set
        End Property


        Public Sub New()
            Me.New(EasingAlgorithm.Linear)
        End Sub

        Public Sub New(ByVal easing As EasingAlgorithm)
            Me.Easing = easing
        End Sub

        Public MustOverride Function ComputeValues(ByVal steps As Integer, ByVal start As Object, ByVal finish As Object) As IEnumerable

        Dim s As Double = 1.70158

        Dim p As Double

        ''' <summary>
        ''' The parameters are time, start, change and duration; an Easing outside the two enum
        ''' members falls through to 0.
        ''' </summary>
        Protected Function PerformStep(ByVal currentTime As Double, ByVal startValue As Double, ByVal change As Double, ByVal duration As Double) As Double
            Select Case Easing
                Case Tweener.EasingAlgorithm.Linear
                    Return Linear(currentTime, startValue, change, duration)
                Case Tweener.EasingAlgorithm.EaseInOutQuad
                    Return EaseInOutQuad(currentTime, startValue, change, duration)
            End Select
            Return 0
        End Function

        Private Function Linear(ByVal t As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double) As Double
            ' Straight line: t=1, b=10, c=10, d=4 gives 12.5.
            Return c * t / d + b
        End Function

        Private Function EaseInOutQuad(ByVal t As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double) As Double
            ' t is rescaled so that 0 to 2 spans the whole duration. Below 1 the value accelerates
            ' quadratically and above it decelerates, and t=d/2 lands on b+c/2.
            t /= d / 2

            If (t < 1) Then
                Return c / 2 * t * t + b
            End If
            t -= 1
            Return -c / 2 * (t * (t - 2) - 1) + b
        End Function

    End Class
    Friend MustInherit Class Tweener(Of T)
        Inherits Tweener

        Public MustOverride Overloads Function ComputeValues(ByVal steps As Integer, ByVal start As T, ByVal finish As T) As IEnumerable(Of T)


        Public Sub New(ByVal easing As Tweener.EasingAlgorithm)
            MyBase.New(easing)
        End Sub

        ''' <summary>
        ''' The empty body still calls the base constructor without arguments, so the easing is
        ''' Linear.
        ''' </summary>
        Public Sub New()


        End Sub

        Public Overrides Function ComputeValues(ByVal steps As Integer, ByVal start As Object, ByVal finish As Object) As IEnumerable
            ' A value already of type T passes through unchanged, and an Integer 5 becomes 5.0 for
            ' a Double tweener.
            Return Me.ComputeValues(steps, DirectCast(Convert.ChangeType(start, GetType(T)), T), DirectCast(Convert.ChangeType(finish, GetType(T)), T))
        End Function
    End Class
End Namespace
