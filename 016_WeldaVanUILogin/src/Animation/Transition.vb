Namespace Animation
    ''' <summary>
    ''' Pairs one AnimatedElement with its start, finish and step count. Start, Finish and Values
    ''' are each evaluated on first read and then kept, so later changes to Steps or to the
    ''' element's value do not affect them.
    ''' </summary>
    Friend Class Transition

        ''' <summary>
        ''' Gets or sets the <see cref="AnimatedElement"/> that will be modified by this transition.
        ''' </summary>
        Public Property Element As AnimatedElement

        ''' <summary>
        ''' Gets or sets the number of steps that this transition will use when computing its
        ''' <see cref="Values"/>. The preferred way of computing the number of steps is by dividing
        ''' the total <see cref="Animator.Duration"/>, of the enclosing <see cref="Animator"/>, by
        ''' the total <see cref="Animator.Interval"/>. This gives the preferred amount of steps to
        ''' give a consistent, smooth movement respective of the animation curve used.
        ''' </summary>
        Public Property Steps As Integer

        Private _start As Object
        Private computeStart As Func(Of AnimatedElement, Object)

        ''' <summary>
        ''' Gets the starting position of the <see cref="Element"/>. This value is initialized
        ''' lazily or can be specified manually in the constructor, based upon what overload you use.
        ''' </summary>
        Public ReadOnly Property Start As Object
            Get
                ' A computed start that comes back as Nothing is not kept, so computeStart runs
                ' again on every read.
                If _start Is Nothing AndAlso computeStart IsNot Nothing Then _start = computeStart.Invoke(Me.Element)
                Return _start
            End Get
        End Property

        Private _finish As Object

        Private computeFinish As Func(Of AnimatedElement, Object)

        ''' <summary>
        ''' Gets or sets the end position of the <see cref="Element"/>. This value is initialized
        ''' lazily or can be specified manually in the constructor, based upon what overload you use.
        ''' </summary>
        Public ReadOnly Property Finish As Object
            Get
                ' Likewise, a computed finish of Nothing makes computeFinish run again on every
                ' read.
                If _finish Is Nothing AndAlso computeFinish IsNot Nothing Then _finish = computeFinish.Invoke(Me.Element)
                Return _finish
            End Get
           
        End Property

        Private _values As System.Collections.IEnumerable

        ''' <summary>
        ''' Gets the set of values to be applied onto the <see cref="Element"/>. These values are
        ''' not computed during construction, instead they are computed on-demand by the
        ''' <see cref="Animator"/> itself. The <see cref="Start"/> position, <see cref="Finish"/>
        ''' position and the <see cref="Steps"/> are fed into the
        ''' <see cref="AnimatedElement.Tweening"/>'s <see cref="ComputeValues"/> method that in turn
        ''' generates the set of values.
        ''' </summary>
        Public ReadOnly Property Values As System.Collections.IEnumerable
            Get
                If Me._values Is Nothing Then
                    ' Only the enumerable is kept. Each enumeration of a lazy tweener sequence
                    ' recomputes its values, and for FontTweener that means new Font objects each
                    ' time.
                    _values = Me.Element.Tweening.ComputeValues(Me.Steps, Me.Start, Me.Finish)
                End If
                Return _values
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the <see cref="Action"/> to be invoked after an element is updated in the
        ''' animation. The hook receives the latest <see cref="Transition"/> instance and the
        ''' iteration index. Use this in order to monitor the progress of the animation and/or
        ''' perform callbacks based on the progress.
        ''' </summary>
        Public Property Hook As Action(Of Transition, Integer)

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Transition"/> class.
        ''' </summary>
        ''' <param name="animation">The target element for this transition</param>
        ''' <param name="steps">The number of steps, more steps makes the animation smoother</param>
        ''' <param name="computeStart">The function that computes the start value, the value will
        ''' be evaluated when the <see cref="Transition"/> gets constructed.</param>
        ''' <param name="computeFinish">The function that computes the finish value, the value will
        ''' be evaluated when the <see cref="Transition"/> gets constructed.</param>
        Public Sub New(ByVal animation As AnimatedElement, ByVal steps As Integer, ByVal computeStart As Func(Of AnimatedElement, Object), ByVal computeFinish As Func(Of AnimatedElement, Object))
            ' Both ends are computed from the element on first read, not here.
            Me.Element = animation
            Me.Steps = steps
            Me.computeStart = computeStart
            Me.computeFinish = computeFinish
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Transition"/> class.
        ''' </summary>
        ''' <param name="animation">The target element for this transition</param>
        ''' <param name="steps">The number of steps, more steps makes the animation smoother</param>
        ''' <param name="start">The function that computes the start value, the value will
        ''' be evaluated when the <see cref="Transition"/> gets constructed.</param>
        ''' <param name="finish">The start value, it will be applied to the element when the
        ''' <see cref="Transition"/> gets constructed.</param>
        Public Sub New(ByVal animation As AnimatedElement, ByVal steps As Integer, ByVal computeStart As Func(Of AnimatedElement, Object), ByVal finish As Object)
            ' The start is computed on first read; the finish is stored as given.
            Me.Element = animation
            Me.Steps = steps
            Me.computeStart = computeStart
            _finish = finish
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Transition"/> class.
        ''' </summary>
        ''' <param name="animation">The target element for this transition</param>
        ''' <param name="steps">The number of steps, more steps makes the animation smoother</param>
        ''' <param name="start">The start value, it will be applied to the element when the
        ''' <see cref="Transition"/> gets constructed.</param>
        ''' <param name="computeFinish">The function that computes the start value, the value will
        ''' be evaluated when the <see cref="Transition"/> gets constructed.</param>
        Public Sub New(ByVal animation As AnimatedElement, ByVal steps As Integer, ByVal start As Object, ByVal computeFinish As Func(Of AnimatedElement, Object))
            ' The start is stored as given; the finish is computed on first read.
            Me.Element = animation
            Me.Steps = steps
            _start = start
            Me.computeFinish = computeFinish
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Transition"/> class.
        ''' </summary>
        ''' <param name="animation">The target element for this transition</param>
        ''' <param name="steps">The number of steps, more steps makes the animation smoother</param>
        ''' <param name="start">The start value, it will be applied to the element when the
        ''' <see cref="Transition"/> gets constructed.</param>
        ''' <param name="finish">The start value, it will be applied to the element when the
        ''' <see cref="Transition"/> gets constructed.</param>
        Public Sub New(ByVal animation As AnimatedElement, ByVal steps As Integer, ByVal start As Object, ByVal finish As Object)
            Me.Element = animation
            Me.Steps = steps
            _start = start
            _finish = finish
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Transition"/> class.
        ''' </summary>
        ''' <param name="animation">The target element for this transition</param>
        ''' <param name="steps">The number of steps, more steps makes the animation smoother</param>
        ''' <param name="start">The start value, it will be applied to the element when the
        ''' <see cref="Transition"/> gets constructed.</param>
        Public Sub New(ByVal animation As AnimatedElement, ByVal steps As Integer, ByVal start As Object)
            ' The finish is the element's DefaultValue as it stands at construction.
            Me.New(animation, steps, start, animation.DefaultValue)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Transition"/> class.
        ''' </summary>
        ''' <param name="animation">The target element for this transition</param>
        ''' <param name="steps">The number of steps, more steps makes the animation smoother</param>
        Public Sub New(ByVal animation As AnimatedElement, ByVal steps As Integer)
            ' Unlike Animator.AddTransition, the start is read from the member here, at
            ' construction, not when the animation starts.
            Me.New(animation, steps, animation.Member.Get, animation.DefaultValue)
        End Sub
    
    End Class
End Namespace
