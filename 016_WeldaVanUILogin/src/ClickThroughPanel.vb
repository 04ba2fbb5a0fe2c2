' At run time, while ClickThrough is on, window message 132 is answered with -1 instead of
' reaching the base Panel; the designer always gets normal handling.
Imports System.Windows.Forms
Imports System.ComponentModel

Friend Class ClickThroughPanel
    Inherits Panel

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If Not DesignMode AndAlso ClickThrough AndAlso m.Msg = 132 Then
            m.Result = CType(-1, IntPtr)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Public Sub New()
        ClickThrough = True
    End Sub

    <DefaultValue(True)>
    Public Property ClickThrough As Boolean
End Class
