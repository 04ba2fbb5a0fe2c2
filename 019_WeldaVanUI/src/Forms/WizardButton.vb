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

    ''' <summary>A wizard page that fills the whole wizard (welcome and finish pages), with its title.</summary>
    Public Class ExteriorWizardPage
        Inherits WizardPage

        Protected WithEvents Label1 As System.Windows.Forms.Label

        Public Sub New()
            Label1 = New System.Windows.Forms.Label With {.Name = "Label1", .Font = New Font(Font.FontFamily, 12, FontStyle.Bold)}
            Controls.Add(Label1)
        End Sub
    End Class

    ''' <summary>A wizard page shown inside the wizard's frame, under its header (title and subtitle).</summary>
    Public Class InteriorWizardPage
        Inherits WizardPage

        Protected WithEvents m_headerPanel As Panel
        Protected WithEvents m_titleLabel As System.Windows.Forms.Label
        Protected WithEvents m_subtitleLabel As System.Windows.Forms.Label

        Public Sub New()
            m_headerPanel = New Panel With {.Name = "m_headerPanel", .Dock = DockStyle.Top, .Height = 58, .BackColor = Color.White}
            m_titleLabel = New System.Windows.Forms.Label With {.Name = "m_titleLabel", .Location = New Point(20, 10), .Font = New Font(Font, FontStyle.Bold)}
            m_subtitleLabel = New System.Windows.Forms.Label With {.Name = "m_subtitleLabel", .Location = New Point(40, 26)}
            m_headerPanel.Controls.Add(m_titleLabel)
            m_headerPanel.Controls.Add(m_subtitleLabel)
            Controls.Add(m_headerPanel)
        End Sub
    End Class
End Namespace
