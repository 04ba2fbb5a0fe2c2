' Hosts the validation wizard pages and holds the state they share: the named tests, the flat
' error list, a default-solution flag and a final error count. RefreshErrorList rebuilds Errors
' from ValidationItems. ValidationItems must be set before that call, and Errors is Nothing until
' it runs.
Imports WeldaVan.Integration.Validation

Public Class ValidationWizard

    ''' <summary>
    ''' Replaced by a new list on each refresh, so a reference taken earlier keeps the old contents.
    ''' </summary>
    Private _errors As List(Of ValidationErrorItem)

    Private _validationTests As ValidationItemsCollection
    Private _autoApplyDefaultSolution As Boolean

    Private _finalErrorCount As Integer

    Public Sub New()
        InitializeComponent()
        ' The pages in the order Next walks them; RunTestsPage goes straight to FinishPage when no error is left.
        Me.Controls.AddRange(New Control() {New WelcomePage(), New RunTestsPage(), New ValidationErrorPage(), New FinishPage()})
    End Sub

    Public ReadOnly Property Errors() As List(Of ValidationErrorItem)
        Get
            Return _errors
        End Get
    End Property

    Public Property ValidationItems() As ValidationItemsCollection
        Get
            Return _validationTests
        End Get
        Set(ByVal value As ValidationItemsCollection)
            _validationTests = value
        End Set
    End Property

    Public Property AutoApplyDefaultSolution() As Boolean
        Get
            Return _autoApplyDefaultSolution
        End Get
        Set(ByVal value As Boolean)
            _autoApplyDefaultSolution = value
        End Set
    End Property

    Public Property FinalErrorCount() As Integer
        Get
            Return _finalErrorCount
        End Get
        Set(ByVal value As Integer)
            _finalErrorCount = value
        End Set
    End Property

    ''' <summary>
    ''' Appends the errors in test order, keeping each test's own order. An error shared by two
    ''' tests appears twice.
    ''' </summary>
    Public Sub RefreshErrorList()
        _errors = New List(Of ValidationErrorItem)

        For Each validationTest As KeyValuePair(Of String, ValidationItem) In ValidationItems
            For Each errorItem As ValidationErrorItem In validationTest.Value.ErrorList
                _errors.Add(errorItem)
            Next
        Next
    End Sub



End Class

''' <summary>
''' An ordered list of pairs rather than a dictionary, so the insertion order is kept and a name may
''' repeat.
''' </summary>
Public Class ValidationItemsCollection
    Inherits List(Of KeyValuePair(Of String, ValidationItem))

    Public Sub New()

    End Sub

    Public Sub AddItem(ByVal name As String, ByVal validationItem As ValidationItem)
        MyBase.Add(New KeyValuePair(Of String, ValidationItem)(name, validationItem))
    End Sub

End Class
