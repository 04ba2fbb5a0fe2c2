' Base for a named validation check: Run clears the error list through Reset and then calls the
' subclass's Start, which records any problems in ErrorList. ErrorList is Nothing until Run or
' Reset has been called once.
Namespace Validation
Public MustInherit Class ValidationItem
    Inherits BaseObject
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
    Public Sub Run()
        Reset()

        Start()
    End Sub
    Protected MustOverride Sub Start()

    Public MustOverride ReadOnly Property Name As String

    ''' <summary>
    ''' An override that skips MyBase.Reset leaves the previous errors in place.
    ''' </summary>
    Public Overridable Sub Reset()
        _errorList = New List(Of ValidationErrorItem)
    End Sub

    Private _errorList As List(Of ValidationErrorItem)
    Public ReadOnly Property ErrorList As List(Of ValidationErrorItem)
        Get
            Return _errorList
        End Get
    End Property

    Private _solutions As List(Of SolutionItem)


    Protected Overrides Function GetNewInternalObject() As Object
        'does not need an internal object (never saved to database)
        Return Nothing
    End Function
End Class
End Namespace
