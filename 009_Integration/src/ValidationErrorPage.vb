' Walks the user through the wizard's collected validation errors one at a time. For each error it
' shows a title, a description and up to five solutions as radio options. Each Next applies the
' checked solution to the current error and then redraws this same page for the following error.
' After the last error it lets the base wizard move on. The page keeps only an index and reads the
' error list from the hosting ValidationWizard.
Imports WeldaVan.UI.Forms

Public Class ValidationErrorPage

    ''' <summary>
    ''' Position in WizardForm.Errors of the error on screen; reset on every activation and advanced
    ''' by each Next.
    ''' </summary>
    Private _errorIndex As Integer
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


    End Sub

    ''' <summary>
    ''' Every activation restarts at the first error, so leaving the page and coming back walks the
    ''' whole list again. Errors must hold at least one item here, or reading Errors(0) throws.
    ''' </summary>
    Protected Overrides Function OnSetActive() As Boolean

        WizardForm.SetWizardButtons(WizardButton.Next)

        _errorIndex = 0

        LoadNextError()

        Return MyBase.OnSetActive()
    End Function

    ''' <summary>
    ''' Fills the page from the error at _errorIndex. A solution beyond the fifth is never offered,
    ''' and an unused slot is hidden but keeps its old text.
    ''' </summary>
    Private Sub LoadNextError()
        Dim errorItem As WeldaVan.Integration.Validation.ValidationErrorItem = WizardForm.Errors(_errorIndex)

        Me.lblErrorTitle.Text = errorItem.ErrorTitle
        Me.lblErrorDescription.Text = errorItem.ShortDescription

        ' The + binds tighter than &, so index 0 of 3 errors reads "Validation Error 1 of 3".
        Me.m_titleLabel.Text = "Validation Error " & _errorIndex + 1 & " of " & WizardForm.Errors.Count

        ' With two solutions, only flags 1 and 2 are True, so slots 3 to 5 get hidden.
        Dim solution1Exists As Boolean = (errorItem.AvailableSolutions.Count >= 1)
        Dim solution2Exists As Boolean = (errorItem.AvailableSolutions.Count >= 2)
        Dim solution3Exists As Boolean = (errorItem.AvailableSolutions.Count >= 3)
        Dim solution4Exists As Boolean = (errorItem.AvailableSolutions.Count >= 4)
        Dim solution5Exists As Boolean = (errorItem.AvailableSolutions.Count >= 5)

        If solution1Exists Then
            Me.optSolution1.Text = errorItem.AvailableSolutions(0).Title
            Me.lblSolutionDesc1.Text = errorItem.AvailableSolutions(0).ShortDescription
        End If
        Me.optSolution1.Visible = solution1Exists
        Me.lblSolutionDesc1.Visible = solution1Exists

        If solution2Exists Then
            Me.optSolution2.Text = errorItem.AvailableSolutions(1).Title
            Me.lblSolutionDesc2.Text = errorItem.AvailableSolutions(1).ShortDescription
        End If
        Me.optSolution2.Visible = solution2Exists
        Me.lblSolutionDesc2.Visible = solution2Exists

        If solution3Exists Then
            Me.optSolution3.Text = errorItem.AvailableSolutions(2).Title
            Me.lblSolutionDesc3.Text = errorItem.AvailableSolutions(2).ShortDescription
        End If
        Me.optSolution3.Visible = solution3Exists
        Me.lblSolutionDesc3.Visible = solution3Exists

        If solution4Exists Then
            Me.optSolution4.Text = errorItem.AvailableSolutions(3).Title
            Me.lblSolutionDesc4.Text = errorItem.AvailableSolutions(3).ShortDescription
        End If
        Me.optSolution4.Visible = solution4Exists
        Me.lblSolutionDesc4.Visible = solution4Exists

        If solution5Exists Then
            Me.optSolution5.Text = errorItem.AvailableSolutions(4).Title
            Me.lblSolutionDesc5.Text = errorItem.AvailableSolutions(4).ShortDescription
        End If
        Me.optSolution5.Visible = solution5Exists
        Me.lblSolutionDesc5.Visible = solution5Exists

        ' The selection is reset for each error, so a choice never carries over to the next one.
        optSolution1.Checked = True
    End Sub

    ''' <summary>
    ''' Returns "-1" while errors remain, which keeps this page showing with the next error loaded.
    ''' </summary>
    Protected Overrides Function OnWizardNext() As String

        ' If no option is checked, this stays 0 and the first solution is applied.
        Dim selectedIndex As Integer

        If optSolution1.Checked Then
            selectedIndex = 0
        ElseIf optSolution2.Checked Then
            selectedIndex = 1
        ElseIf optSolution3.Checked Then
            selectedIndex = 2
        ElseIf optSolution4.Checked Then
            selectedIndex = 3
        ElseIf optSolution5.Checked Then
            selectedIndex = 4
        End If

        WizardForm.Errors(_errorIndex).AvailableSolutions(selectedIndex).ApplySolution()

        _errorIndex += 1

        ' With 3 errors, Next on the third makes the index 3, which fails this test and leaves the
        ' page.
        If _errorIndex < WizardForm.Errors.Count Then
            LoadNextError()
            Return "-1" ' Tell the calling page to go nowhere
        Else
            Return MyBase.OnWizardNext()
        End If

    End Function

    Protected Overrides Function OnWizardBack() As String

        Return MyBase.OnWizardBack()

    End Function




    ''' <summary>
    ''' Gives the base wizard a ValidationWizard type so that Errors can be reached; DirectCast
    ''' throws if the page is hosted by another wizard type.
    ''' </summary>
    Public Shadows ReadOnly Property WizardForm() As ValidationWizard

        Get
            Return DirectCast(MyBase.WizardForm, ValidationWizard)
        End Get

    End Property

End Class
