' Holds a window handle and message parameters so that a Windows message can be posted later
' through user32's PostMessageA.
Namespace DataWindow
  Public Class WinMessageResponse
    Private Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As IntPtr,
                                                                                ByVal wMsg As Integer,
                                                                                ByVal wParam As UInt32,
                                                                                ByVal lParam As IntPtr) As IntPtr

    Public Property Handle As IntPtr

    Public Property WMsg As Integer

    Public Property WParam As UInt32

    Public Property LParam As IntPtr


    Public Sub New(ao_handle As IntPtr, ai_wMsg As Integer, ai_wParam As UInteger, ao_lparam As IntPtr)
      Me.Handle = ao_handle
      Me.WMsg = ai_wMsg
      Me.WParam = ai_wParam
      Me.LParam = ao_lparam
    End Sub

    Public Sub Notify()
      ' PostMessage queues the message and returns without waiting for the window to handle it.
      ' Its return value is discarded, so a failed post goes unreported.
      PostMessage(Me.Handle, Me.WMsg, Me.WParam, Me.LParam)
    End Sub
  End Class
End Namespace
