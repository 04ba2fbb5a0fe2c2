''' <summary>
''' Carries the identifier of a CRM event raised by the spy handler.
''' </summary>
Public Class CrmEventEventArgs

    Public Property EventID As String

End Class
