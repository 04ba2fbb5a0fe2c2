' Base for detail tabs whose content is text: each subclass supplies it through GetTextContent,
' and each tab creates a text page control.
Namespace CRM.Detail
    Public MustInherit Class TextDetailTabItem
        Inherits BaseDetailTabItem

        Public MustOverride Function GetTextContent() As String

        Public Sub New(text As String, pbName As String)
            MyBase.New(text, pbName)
        End Sub

        Public Overrides Function GetNewVisualControl() As DetailTabPageControl
            Return New DetailTabPageTextControl
        End Function
    End Class
End Namespace
