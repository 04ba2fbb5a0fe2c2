' Produces an eased sequence of Double values from start to finish, with exactly steps items whose
' final item is finish itself.
Namespace Animation
    Friend Class NumericTweener
        Inherits Tweener(Of Double)

        Public Shared DefaultEasing As EasingAlgorithm = EasingAlgorithm.EaseInOutQuad

        Public Sub New(ByVal easing As EasingAlgorithm)
            MyBase.New(easing)
        End Sub

        Public Sub New()
            MyBase.New(DefaultEasing)
        End Sub

        Public Overrides Function ComputeValues(ByVal steps As Integer, ByVal start As Double, ByVal finish As Double) As IEnumerable(Of Double)
            ' The direction decides which way the clamp below works, so an eased value never
            ' passes finish, whether counting up or down.
            Dim computeDiminishing = start > finish
            Return Enumerable.Range(0, steps).Select(Function(i)
                                                         ' Snapping the final index matters because the
                                                         ' easing at steps-1 stops short: 0 to 100 in 4 steps
                                                         ' gives 87.5 there. A steps of 0 yields nothing, and
                                                         ' a steps of 1 yields only finish.
                                                         If i = steps - 1 Then
                                                             Return finish
                                                         Else
                                                             Dim propValue = PerformStep(i, start, finish - start, steps)
                                                             If computeDiminishing Then
                                                                 If propValue < finish Then propValue = finish
                                                             Else
                                                                 If propValue > finish Then propValue = finish
                                                             End If

                                                             Return propValue
                                                         End If

                                                     End Function)
        End Function


    End Class
End Namespace
