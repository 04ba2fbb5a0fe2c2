' Panel whose window procedure, outside the designer, replaces the result of message &H84 with -1
' after the base panel has processed it.
Imports System.Drawing
Imports System.Windows.Forms

Namespace CrmCore.UI
  Friend Class TransparentPanel
    Inherits Panel
#Region "Constructor"
    Public Sub New()
      MyBase.New()

    End Sub
#End Region

    Protected Overrides Sub WndProc(ByRef m As Message)
      MyBase.WndProc(m)
      If Me.DesignMode OrElse m.Msg <> &H84 Then
        Return
      Else
        m.Result = CType(-1, IntPtr)
      End If
    End Sub
  End Class
End Namespace
