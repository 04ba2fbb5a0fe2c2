' Runs the base data window setup through the parent service, then turns full-row selection off
' for that control.
Namespace DataWindow.Styles
Public Class DwDetailStyleService
    Inherits DwStyleService

    Sub New()
    End Sub

    Public Overrides Sub SetDataWindow(dw As DataWindowControl, dwName As String, context As String)
        MyBase.SetDataWindow(dw, dwName, context)
        dw.AllowFullRowSelect = False
    End Sub


End Class
End Namespace
