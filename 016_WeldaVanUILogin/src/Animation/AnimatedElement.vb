' Pairs a member accessor with a tweener and a default value. The tweener is picked from the
' default value's runtime type unless the caller passes one in.
Namespace Animation
    Class AnimatedElement

#Region "Properties"
        Public Property Member As MemberAccess
            Private Set(value As MemberAccess)
                _member = value
            End Set
            Get
                Return _member
            End Get
        End Property

        Public Property Tweening As Tweener
            Private Set(value As Tweener)
                _tweening = value
            End Set
            Get
                Return _tweening
            End Get
        End Property

        Public Property DefaultValue As Object
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Takes the member's current value as the default, so the member must be readable at
        ''' construction.
        ''' </summary>
        Public Sub New(member As MemberAccess)
            Me.New(member, member.Get())
        End Sub

        Public Sub New(member As MemberAccess, defaultValue As Object)
            Me.Member = member
            Me.DefaultValue = defaultValue

            ' Color gets ColorTweener and Font gets FontTweener; every other type gets
            ' NumericTweener, even a non-numeric one. A Nothing default fails here because GetType
            ' is called on it.
            Select Case defaultValue.GetType
                Case GetType(System.Drawing.Color)
                    Me.Tweening = New ColorTweener
                Case GetType(System.Drawing.Font)
                    Me.Tweening = New FontTweener
                Case Else
                    Me.Tweening = New NumericTweener
            End Select
        End Sub

        Public Sub New(animator As Tweener, member As MemberAccess)
            Me.New(animator, member, member.Get())
        End Sub
        ''' <summary>
        ''' The given tweener is used as is, with no check against the default value's type.
        ''' </summary>
        Public Sub New(animator As Tweener, member As MemberAccess, defaultValue As Object)
            Me.Tweening = animator
            Me.Member = member
            Me.DefaultValue = defaultValue
        End Sub

#End Region

        Private _member As MemberAccess
        Private _tweening As Tweener
    End Class
End Namespace
