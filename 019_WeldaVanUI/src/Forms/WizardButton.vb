Namespace Forms
    ''' <summary>
    ''' The buttons SetWizardButtons enables (flags). Cancel alone enables neither Back nor Next;
    ''' Close shows Finish in Next's place.
    ''' </summary>
    <Flags>
    Public Enum WizardButton
        Cancel = 0
        BackButton = 1
        NextButton = 2
        FinishButton = 4
        DisabledFinishButton = 8
        [Next] = NextButton
        Back = BackButton
        BackAndNext = BackButton Or NextButton
        Close = FinishButton
    End Enum

    ''' <summary>A wizard page that fills the whole wizard (welcome and finish pages).</summary>
    Public Class ExteriorWizardPage
        Inherits WizardPage
    End Class

    ''' <summary>A wizard page shown inside the wizard's frame, under its header.</summary>
    Public Class InteriorWizardPage
        Inherits WizardPage
    End Class
End Namespace
