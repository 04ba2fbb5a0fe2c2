''' <summary>
''' Exposes one shared StartUpParameters property holding a StartupParameters object of startup
''' options; it stays Nothing until some code assigns it.
''' </summary>
Module StartModule

    Public Property StartUpParameters As StartupParameters

End Module


Public Class StartupParameters
    Public Property ScheduleId As Integer
    Public Property ProfileName As String
    Public Property ShowUI As Boolean
    Public Property ShowSystemTray As Boolean
    Public Property AutoStartSchedule As Boolean
    Public Property RunOnce As Boolean
End Class
