Imports System.Threading

Namespace Animation
    ''' <summary>
    ''' Runs all transitions in lockstep on one background thread. Each tick advances every
    ''' transition by one value, then sleeps. After the last tick the worker is cleared and Animated
    ''' is raised.
    ''' </summary>
    Friend Class Animator
    
        ''' <summary>
        ''' Occurs when the animation is complete. An animation is complete when all of the values in
        ''' all of the <see cref="Transitions"/> have been iterated through, even if the transition
        ''' results in no visible change.
        ''' </summary>
        ''' <remarks>This event is raised on the <see cref="Animator"/>'s internal worker thread.</remarks>
        Public Event Animated As EventHandler
    
        Private worker As Thread
    
        ''' <summary>
        ''' Gets or sets the number of steps to be taken for each transition. A higher number of
        ''' steps will provide more values but will have less change between values, resulting in the
        ''' effect being smoother. A lower number of steps will result in faster speeds as less
        ''' values are being processed, but the effect will not be as smooth as certain large changes
        ''' may be noticeable depending on the curve being used. Ensure that you are using
        ''' <see cref="Steps"/> in the calculation of your transitions (such as the current position
        ''' on the graph).
        ''' </summary>
        Public Property Steps As Integer
    
        ''' <summary>
        ''' Gets or sets the duration for the animation. The <see cref="Duration"/> represents the
        ''' time that the animation should take from start to finish. You should give your animation
        ''' a small period of time in order to allow the GUI thread to process after each iteration.
        ''' I recommend period of less than a second.
        ''' </summary>
        Public Property Duration As TimeSpan
    
        ''' <summary>
        ''' Gets or sets the <see cref="Interval"/> between each iteration in the animation. You can
        ''' compare the <see cref="Interval"/> to the timer interval on Windows Form's timer control.
        ''' To restate, this <see cref="Interval"/> represents the sleep time between each iteration
        ''' of the various <see cref="Transitions"/> in the animation. If you are animating to the
        ''' GUI make sure you give it several milliseconds to render so that the transitions appear
        ''' smooth.
        ''' </summary>
        Public Property Interval As Integer

        ''' <summary>
        ''' Gets or sets the list of <see cref="Transitions"/> that are to be computed and
        ''' invoked during this animation. All <see cref="Transitions"/> are computed concurrently
        ''' as a single value from each transition is computed per iteration. Therefore, if you want a
        ''' only a part of your animation to be delayed, you need to specify the delay by, for
        ''' example, using a step value and incremental counting. This can be achieved generically by
        ''' adding a "Delay" and counter property to your <see cref="AnimatedElement"/>.
        ''' </summary>
        Public Property Transitions As List(Of Transition)

        ''' <summary>
        ''' Gets or sets the control through which invocation needs to be made. Make sure you always
        ''' set this if you are animating values to your GUI.
        ''' </summary>
        Public Property Invoker As Windows.Forms.Control

        ''' <summary>
        ''' Gets the status of the animator, whether it is currently running an animation or is idle.
        ''' </summary>
        Public ReadOnly Property IsRunning
            Get
                Return Me.worker IsNot Nothing AndAlso Me.worker.IsAlive
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the <see cref="PreventCapture"/> boolean flag used to determine whether to
        ''' set the <see cref="Windows.Forms.Control.Capture"/> property of the <see cref="Invoker"/>
        ''' to <see cref="False"/> before invoking an element set. The Capture property is sometimes
        ''' and obstacle used to conduct of operations on the control by other threads, and may in
        ''' rare circumstances be used by an <see cref="AnimatedElement"/>. Setting it to False
        ''' during the invocation phase of the animator prevents possible deadlocks, given that the
        ''' <see cref="Invoker"/> is in the capture mode.
        ''' </summary>
        Public Property PreventCapture As Boolean = True

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Animator"/> class with the specified
        ''' target duration (total time) and invoker control.
        ''' </summary>
        ''' <param name="duration">The total time for the animation</param>
        ''' <param name="invoker">The GUI control through which operations are invoked on the
        ''' appropriate thread. You should generally always specify an invoker, even if it is not
        ''' necessary
        ''' </param>
        Public Sub New(ByVal duration As TimeSpan, Optional ByVal invoker As Windows.Forms.Control = Nothing)
            Me.Invoker = invoker
            Me.Duration = duration
            Me.Interval = 13
            Me.Transitions = New List(Of Transition)
            ' Each tick is budgeted as Interval plus 3 ms, so the step count is the duration
            ' divided by 16, rounded up. For example, 400 ms gives 25 steps and 500 ms gives 32.
            ' Steps is fixed here and is not recomputed when Interval or Duration change later.
            Me.Steps = CInt(Math.Ceiling(duration.TotalMilliseconds / (Me.Interval + 3)))
        End Sub

        ''' <summary>
        ''' Starts this <see cref="Animator"/>. This runs the animator, iterating through
        ''' <see cref="Transitions"/> on the worker thread.
        ''' </summary>
        Public Sub [Start]()
            ' A restart aborts any earlier worker first, so the new loop replaces the old one
            ' rather than running beside it.
            If Me.worker IsNot Nothing Then Me.[Stop]()
            Me.worker = New Thread(AddressOf Me.Animate)
            Me.worker.Name = "Animation Thread"
            ' As a background thread it does not keep the process alive if the screen closes
            ' mid-animation.
            Me.worker.IsBackground = True
            Me.worker.Start()
        End Sub

        ''' <summary>
        ''' Stops this <see cref="Animator"/>. If an animation is currently taking place, it gets
        ''' cleanly aborted.
        ''' </summary>
        Public Sub [Stop]()
            Try
                ' Any exception from Abort is ignored, so the worker reference is always cleared
                ' afterwards.
                If Me.worker IsNot Nothing Then Me.worker.Abort()
            Catch ex As Exception
            End Try
            Me.worker = Nothing
        End Sub

        ''' <summary>
        ''' Adds a new element to this <see cref="Animator"/>. Use this method if you're animating
        ''' some value from its current position to a new finish. You use the specified
        ''' <paramref name="computeFinish"/> function which is expected to compute the
        ''' <paramref name="element"/>'s finish state. The starting value for this transition will
        ''' be the current value of the <paramref name="element"/>.
        ''' </summary>
        ''' <param name="element">The target animation element</param>
        ''' <param name="computeFinish">The function to be invoked in order to compute
        ''' the finishing value for the <paramref name="element"/></param>
        ''' <param name="hook">The optional hook to be invoked after each iteration of the animation
        ''' on this particular element. If you're doing GUI work, you should have a hook to CaptureExt
        ''' the most recent values </param>
        Public Sub AddTransition(ByVal element As AnimatedElement, ByVal computeFinish As Func(Of AnimatedElement, Object), Optional ByVal hook As Action(Of Transition, Integer) = Nothing)
            ' The start is a lambda, so the element's current value is read when Values is first
            ' read, which happens when the animation starts, not when the transition is added.
            Transitions.Add(New Transition(element, Steps, Function(o) element.Member.Get, computeFinish) With {
                            .Hook = hook
                            })
        End Sub

        ''' <summary>
        ''' Adds a new element to this <see cref="Animator"/>. Use this method if you're animating
        ''' some value to its default value. The starting value for this transition will be the
        ''' current value of the <paramref name="element"/>.
        ''' </summary>
        ''' <param name="element">The target animation element</param>
        ''' <param name="hook">The optional hook to be invoked after each iteration of the animation
        ''' on this particular element. If you're doing GUI work, you should have a hook to CaptureExt
        ''' the most recent values</param>
        Public Sub AddTransition(ByVal element As AnimatedElement, Optional ByVal hook As Action(Of Transition, Integer) = Nothing)
            ' The finish is the element's DefaultValue as it stands at this call.
            Transitions.Add(New Transition(element, Steps, Function(o) element.Member.Get, element.DefaultValue) With {
                            .Hook = hook
                            })
        End Sub

        ''' <summary>
        ''' Adds a new element to this <see cref="Animator"/>. Use this method if you're animating
        ''' some value from its current position to a known <paramref name="finish"/> value. The
        ''' starting value for this transition will be the current value of the
        ''' <paramref name="element"/>.
        ''' </summary>
        ''' <param name="element">The target animation element</param>
        ''' <param name="finish">The target value for the <paramref name="element"/>. Be should
        ''' be of the type that is expected by the <paramref name="element"/> member </param>
        ''' <param name="hook">The optional hook to be invoked after each iteration of the animation
        ''' on this particular element. If you're doing GUI work, you should have a hook to CaptureExt
        ''' the most recent values</param>
        Public Sub AddTransition(ByVal element As AnimatedElement, ByVal finish As Object, Optional ByVal hook As Action(Of Transition, Integer) = Nothing)
            ' The finish is stored as given. It must be something the element's tweener can
            ' convert to its own value type.
            Transitions.Add(New Transition(element, Steps, Function(o) element.Member.Get, finish) With {
                            .Hook = hook
                            })
        End Sub

        ''' <summary>
        ''' Adds a new element to this <see cref="Animator"/>. Use this method if you're animating
        ''' some value is known and both its start and finish values are known.
        ''' </summary>
        ''' <param name="element">The target animation element</param>
        ''' <param name="start">The start value for this transition. Be should
        ''' be of the type that is expected by the <paramref name="element"/> member</param>
        ''' <param name="finish">The finish value for this transition. Be should
        ''' be of the type that is expected by the <paramref name="element"/> member</param>
        '''  <param name="hook">The optional hook to be invoked after each iteration of the animation
        ''' on this particular element. If you're doing GUI work, you should have a hook to CaptureExt
        ''' the most recent values</param>
        Public Sub AddTransition(ByVal element As AnimatedElement, ByVal start As Object, ByVal finish As Object, Optional ByVal hook As Action(Of Transition, Integer) = Nothing)
            ' Both ends are fixed here, so the element's current value is never read for this
            ' transition.
            Transitions.Add(New Transition(element, Steps, start, finish) With {
                            .Hook = hook
                            })
        End Sub

        ''' <summary>
        ''' Animates the values in the available transitions by invoking the appropriate
        ''' setter methods on the <see cref="AnimatedElement"/>s.
        ''' </summary>
        Protected Overridable Sub Animate()
            ' Interval is copied once, so changing it during a run has no effect. The tick count
            ' is recomputed from Duration and Interval rather than taken from Steps, while each
            ' transition yields the Steps it was created with. The count is rounded up as in the
            ' constructor, so 400 ms runs ticks 0 to 24, and 31.25 runs ticks 0 to 31.
            Dim interval As Integer = Me.Interval
            Dim steps As Double = Me.Duration.TotalMilliseconds / (interval + 3)
            Dim watch As New Stopwatch
            Dim incrementalSleep = 0
            ' Reading Values evaluates each transition's lazy start and finish here, on the worker
            ' thread. Values stays cached in the Transition, so a second Start reuses the same
            ' ends and only restarts the sequence. ToDictionary throws if one Transition instance
            ' was added twice.
            Dim transitioners = Me.Transitions.ToDictionary(Function(t) t, Function(t) t.Values.GetEnumerator)
            ' start the animation loop:
            For tick As Integer = 0 To CInt(Math.Ceiling(steps)) - 1
                watch.Reset()
                watch.Start()
                ' for each cycle of the loop, for each transition in the array
                ' move its corresponding enumerator to the next value and fecth its current value
                For Each t In transitioners
                    ' Every transition advances exactly one value per tick, whether or not the
                    ' value changes.
                    t.Value.MoveNext()
                    Dim theTransition = t.Key
                    ' Without an Invoker, Set and the hook run directly on the worker thread.
                    If Invoker Is Nothing Then
                        theTransition.Element.Member.Set(t.Value.Current)
                        If theTransition.Hook IsNot Nothing Then theTransition.Hook.Invoke(theTransition, tick)
                    Else
                        ' The For variable is shared across iterations, and the queued delegate
                        ' may run after tick has moved on, so the hook receives this copy.
                        Dim currentTick As Integer = tick
                        Dim currentValue = t.Value.Current
                        Try
                            ' BeginInvoke queues the update on the Invoker's UI thread and returns
                            ' at once; the worker does not wait for it. Current is read when the
                            ' delegate is queued, not when it runs.
                            Me.Invoker.BeginInvoke(Sub()
                                                       ' When PreventCapture is on, which is the default,
                                                       ' mouse capture is released on the UI thread before
                                                       ' every set.
                                                       If Me.PreventCapture Then Me.Invoker.Capture = False
                                                       theTransition.Element.Member.Set(currentValue)
                                                       If theTransition.Hook IsNot Nothing Then theTransition.Hook.Invoke(theTransition, currentTick)
                                                   End Sub)
                        Catch ex As Exception
                            ' If queuing throws, for instance when the control has no window
                            ' handle yet, the loop ends at once and Animated is not raised.
                            Exit Sub
                        End Try
                    End If
                Next t
                watch.Stop()
                Dim sleepTime As Integer
                ' Pacing example with interval 13. A tick taking 20 ms gives -7, which is recorded
                ' as 7 ms of overrun with no sleep. A later tick taking 4 ms gives 9. Because
                ' overrun is pending, the thread sleeps 13 - 9 = 4 ms and the overrun drops to 3.
                sleepTime = interval - watch.ElapsedMilliseconds
                If sleepTime < 0 Then
                    sleepTime = Math.Abs(sleepTime)
                    incrementalSleep += sleepTime
                Else
                    If incrementalSleep > 0 Then
                        Dim totSleep As Integer = interval - sleepTime
                        If totSleep > 0 Then
                            Thread.Sleep(totSleep)
                            incrementalSleep -= totSleep
                        Else
                            incrementalSleep -= interval
                        End If

                    Else
                        Thread.Sleep(interval)
                    End If

                    ' The overrun total never stays below zero.
                    If incrementalSleep < 0 Then incrementalSleep = 0
                End If
            Next tick

            ' Cleared before raising Animated, so IsRunning is already False inside handlers. A
            ' handler that calls Start therefore does not abort the very thread it runs on.
            Me.worker = Nothing
            RaiseEvent Animated(Me, EventArgs.Empty)
        End Sub
    
    End Class
End Namespace
