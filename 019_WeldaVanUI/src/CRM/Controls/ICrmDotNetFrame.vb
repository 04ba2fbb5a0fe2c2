Namespace CRM.Controls
    ''' <summary>
    ''' A .NET control hosted in a CRM window: the host hands it the window handle and forwards
    ''' the window's commands and events to it.
    ''' </summary>
    Public Interface ICrmDotNetFrame
        Sub Initialise(ByVal ai_handle As Integer)
        Sub RedrawControl()
        Sub SendMessage(ByVal messageId As Integer, Optional ByVal wparam As Integer = 0)
        Sub Export(ByVal fileName As String, ByVal fileType As Sybase.DataWindow.FileSaveAsType, ByVal showDialog As Boolean)
        Sub Print()
        Sub SendTo(ByVal title As String, ByVal fileType As Sybase.DataWindow.FileSaveAsType, ByVal application As Enumerations.SendToApplication)
        Sub Reload()
        Function AllowClose() As Boolean
        Sub TriggerShown()
        Sub TriggerClose()
        Sub TriggerActivate()
        Sub TriggerDeactivate()
        Function GetHandle() As Integer
    End Interface
End Namespace
