' Describes one validation error by title, short description and severity, together with the
' solutions that could resolve it; severity defaults to CriticalError.
Namespace Validation
Public Class ValidationErrorItem

    Public Sub New()

    End Sub

    Public Sub New(as_title As String, as_shortDescription As String)
        Me.New()

        _errorTitle = as_title
        _shortDescription = as_shortDescription
    End Sub

    Public Sub New(as_title As String, as_shortDescription As String, ao_solutions As List(Of SolutionItem))
        Me.New(as_title, as_shortDescription)

        ' The given list replaces the empty default as it is, so passing Nothing leaves
        ' AvailableSolutions as Nothing.
        _solutions = ao_solutions
    End Sub

    Public Property ErrorTitle As String
    Public Property ShortDescription As String

    Private _solutions As New List(Of SolutionItem)
    Public Property AvailableSolutions As List(Of SolutionItem)
        Get
            Return _solutions
        End Get
        Set(value As List(Of SolutionItem))
            _solutions = value
        End Set
    End Property
    Public Property Severity As ErrorSeverity = ErrorSeverity.CriticalError
End Class
End Namespace
