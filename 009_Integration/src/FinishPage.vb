' Disables Cancel and shows only Close when this wizard page becomes active.
Imports WeldaVan.UI.Forms

Public Class FinishPage

    Protected Overrides Function OnSetActive() As Boolean
        WizardForm.SetCancelEnabled(False)
        WizardForm.SetWizardButtons(WizardButton.Close)

        Return MyBase.OnSetActive()
    End Function

End Class
