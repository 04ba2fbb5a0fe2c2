' Describes one possible fix for a validation error: a title and short description for display,
' plus an Action that ApplySolution runs. AutoApplyPriority starts at -1, which the field's own
' note marks as disabling automatic application, and both constructors pass through the first one,
' so every instance gets that default.
Namespace Validation
Public Class SolutionItem
    Inherits BaseObject

    Public Sub New(appObject As App)
        MyBase.New(appObject)
        _autoApplyPriority = -1
    End Sub

    Public Sub New(appObject As App, as_title As String, as_shortDescription As String, ao_solutionAction As Action)
        ' Chaining to the one-argument constructor keeps the -1 priority default.
        Me.New(appObject)

        _title = as_title
        _shortDescription = as_shortDescription
        _solutionAction = ao_solutionAction
    End Sub

    Private _title As String
    Private _shortDescription As String
    Private _solutionAction As Action

    Public Property Title As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
    Public Property ShortDescription() As String
        Get
            Return _shortDescription
        End Get
        Set(ByVal value As String)
            _shortDescription = value
        End Set
    End Property

    Public Property SolutionAction As Action
        Get
            Return _solutionAction
        End Get
        Set(ByVal value As Action)
            _solutionAction = value
        End Set
    End Property

    Private _autoApplyPriority As Integer ' -1 = disable automatic solution
    Public Property AutoApplyPriority As Integer
        Get
            Return _autoApplyPriority
        End Get
        Set(ByVal value As Integer)
            _autoApplyPriority = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the stored Action; with no action set, as after the one-argument constructor, the call
    ''' throws a NullReferenceException. Subclasses may override it to apply a fix another way.
    ''' </summary>
    Public Overridable Sub ApplySolution()
        _solutionAction.Invoke()
    End Sub


    Protected Overrides Function GetNewInternalObject() As Object
        'does not need an internal object (never saved to database)
        Return Nothing
    End Function
End Class
End Namespace
