' Opening wizard page that keeps Back and Next enabled and hands the auto-apply checkbox state to
' its ValidationWizard.
Imports WeldaVan.UI.Forms
Public Class WelcomePage
    Inherits ExteriorWizardPage

    Public ReadOnly Property WizardForm() As ValidationWizard
        Get
            Return CType(MyBase.WizardForm, ValidationWizard)
        End Get
    End Property


    Protected Overrides Function OnWizardNext() As String
        WizardForm.SetWizardButtons(WizardButton.BackAndNext)
        ' The flag is stored on the wizard each time Next is pressed, so unchecking the box after
        ' going back also takes effect.
        WizardForm.AutoApplyDefaultSolution = chkAutoApply.Checked
        Return MyBase.OnWizardNext()
    End Function

    Private Sub WelcomePage_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        WizardForm.SetWizardButtons(WizardButton.BackAndNext)
    End Sub
End Class
