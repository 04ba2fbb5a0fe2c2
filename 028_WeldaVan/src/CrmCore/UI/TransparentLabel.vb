' Label whose run-time mouse hit-tests fall through to windows underneath it.
Namespace CrmCore.UI
Friend Class TransparentLabel
    Inherits Label

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Base handling runs first, so its hit-test result can be overwritten.
        MyBase.WndProc(m)

        ' WM_NCHITTEST answered with HTTRANSPARENT
        If Not Me.DesignMode AndAlso m.Msg = 132 Then
            m.Result = New IntPtr(-1)
        End If
    End Sub
End Class
End Namespace
