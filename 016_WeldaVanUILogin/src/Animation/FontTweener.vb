' Animates a Font by easing only its size. The typed overload forwards to the Object overload,
' which reads the start size from a Font and the target size from either a Font or any value
' convertible to Double. Each step builds a new Font in the start font's family; intermediate
' sizes are kept from passing the target, and the last step is set exactly to it. The sequence is
' lazy, so fonts are created as it is enumerated.
Imports System.Drawing

Namespace Animation
    Friend Class FontTweener
        Inherits Tweener(Of Font)

        Public Shared DefaultEasing As EasingAlgorithm = EasingAlgorithm.EaseInOutQuad

        Public Sub New(ByVal easing As EasingAlgorithm)
            MyBase.New(easing)
        End Sub

        Public Sub New()
            MyBase.New(DefaultEasing)
        End Sub

        Private Function Clamp(ByVal value As Double) As Integer
            If Double.IsNaN(value) OrElse Double.IsPositiveInfinity(value) Then Return 255
            If Double.IsNegativeInfinity(value) Then Return 0
            Return If(value > 255, 255, If(value < 0, 0, value))
        End Function

        Public Overrides Function ComputeValues(ByVal steps As Integer, ByVal start As Font, ByVal finish As Font) As IEnumerable(Of Font)
            ' The Select result is an IEnumerable(Of Font), so the cast back succeeds.
            Return DirectCast(Me.ComputeValues(steps, CObj(start), CObj(finish)), IEnumerable(Of Font))
        End Function

        Public Overrides Function ComputeValues(ByVal steps As Integer, ByVal start As Object, ByVal finish As Object) As IEnumerable
            Dim source As System.Drawing.Font = DirectCast(start, Font)
            Dim sourceSize As Double = source.Size
            Dim destinationSize As Double
            If TypeOf finish Is Font Then
                destinationSize = DirectCast(finish, Font).Size
            Else
                ' A bare number such as 14 is accepted as the target size; a value that ChangeType
                ' cannot turn into a Double throws here.
                destinationSize = CType(Convert.ChangeType(finish, GetType(Double)), Double)
            End If
            Dim computeDiminishing = sourceSize > destinationSize
            Return Enumerable.Range(0, steps).Select(Function(i)
                                                         ' For 10 to 20 over 4 steps with EaseInOutQuad, the
                                                         ' sizes are 10, 11.25, 15 and 20; without this
                                                         ' branch the last would ease only to 18.75.
                                                         If i = steps - 1 Then
                                                             Return New Font(source.FontFamily, destinationSize)
                                                         Else
                                                             Dim propValue = PerformStep(i, sourceSize, destinationSize - sourceSize, steps)
                                                             If computeDiminishing Then
                                                                 If propValue < destinationSize Then propValue = destinationSize
                                                             Else
                                                                 If propValue > destinationSize Then propValue = destinationSize
                                                             End If

                                                             Return New Font(source.FontFamily, propValue)
                                                         End If

                                                     End Function)
        End Function

    End Class
End Namespace
