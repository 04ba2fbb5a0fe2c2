Namespace Forms
    ''' <summary>
    ''' A control that takes part in the CRM's extensibility events: it adds its details to the
    ''' event message, handles the manager's feedback, and can be hidden by customisation.
    ''' </summary>
    Public Interface IControl
        Event ClickedBefore As System.ComponentModel.CancelEventHandler
        Event ClickedAfter As EventHandler
        Property FullName As String
        Property CompatibilityName As String
        Sub PopulateEventDetails()
        Sub HandleGeneralEventFeedback()
        Function GetCustomisationVisible() As Boolean
        Sub SetCustomisationVisible(ByVal value As Boolean)
    End Interface
End Namespace
