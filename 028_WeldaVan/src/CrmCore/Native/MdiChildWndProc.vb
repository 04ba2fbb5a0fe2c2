' Subclasses an MDI child window and turns activation, caption and icon messages into events after
' default processing has run.
Imports System.Windows.Forms
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.UI.Native
Imports System.Runtime.InteropServices
Namespace CrmCore.Native
	Friend Class MDIChildWndProc
		Inherits NativeWindow

		Public Event WindowActivated(ByVal hWnd As IntPtr)
		Public Event CaptionChanged(ByVal hWnd As IntPtr, ByVal caption As String)
		Public Event IconChanged(ByVal hWnd As IntPtr, ByVal icon As Bitmap)

		Public Sub New(ByVal hWnd As IntPtr)
			AssignHandle(hWnd)
		End Sub

		Protected Overrides Sub WndProc(ByRef m As Message)
			MyBase.WndProc(m)

			Select Case m.Msg
				Case NativeMethods.WM_MDIACTIVATE
					RaiseEvent WindowActivated(m.LParam)


				Case NativeMethods.WM_SETTEXT
					' lParam points to the new caption text, which is copied into a managed
					' string.
					RaiseEvent CaptionChanged(m.HWnd, Runtime.InteropServices.Marshal.PtrToStringAuto(m.LParam))

				Case NativeMethods.WM_SETICON
					' A zero lParam means no icon, so no event is raised; otherwise a separate
					' bitmap copy is passed on and the Icon wrapper is disposed.
					If m.LParam <> IntPtr.Zero Then
						Dim icon As Icon = Icon.FromHandle(m.LParam)
						RaiseEvent IconChanged(m.HWnd, icon.ToBitmap)
						icon.Dispose()
					End If
			End Select
		End Sub
	End Class
End Namespace
