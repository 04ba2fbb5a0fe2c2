''' <summary>
''' Lets code report a status message without knowing which object displays it.
''' </summary>
Public Interface IStatusText
    Sub SetStatusText(ByVal message As String)
End Interface
