' Declares what a record detail exposes to the host's ribbon: its names and object id, events
' around modifying and id changes, button actions and styling, and its ancestor keys both directly
' and as a task.
Namespace CRM.Detail
    ''' <summary>
    ''' A record detail as the host's ribbon sees it.
    ''' </summary>
    Public Interface IDetail
        ReadOnly Property DataSourceName As String
        ReadOnly Property DetailName As String
        ReadOnly Property ObjectId As String
        Event BeginModify As EventHandler
        Event EndModify As EventHandler
        Event ObjectIdChanged As EventHandler
        Sub PerformAction(buttonName As String)
        Function SetButtonStyle(control As Object) As Task
        Function GetAncestorKeys() As Dictionary(Of String, String)
        Function GetAncestorKeysAsync() As Task(Of Dictionary(Of String, String))
    End Interface

    Public Enum DetailEditMode
        [ReadOnly] = 0
        Edit = 1
    End Enum
End Namespace
