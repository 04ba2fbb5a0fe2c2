''' <summary>
''' Marks whether an event pause comes before or after plug-ins.
''' </summary>
Public Enum PauseEventType As Integer
    Before = 1
    After = 2
End Enum
