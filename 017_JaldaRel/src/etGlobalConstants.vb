''' <summary>
''' Window helper the config form calls when it is activated: brings the window to the front
''' (managed, as there is no user32 here).
''' </summary>
Module etGlobalConstants

    Public Function SetForegroundWindow(ByVal hwnd As Integer) As Boolean
        Dim lo_control As Control = Control.FromHandle(New IntPtr(hwnd))
        If lo_control Is Nothing Then Return False
        lo_control.BringToFront()
        Return True
    End Function

End Module
