' Subclasses an existing top-level window by its handle so the host can strip its menu and frame,
' resize it and follow its lifetime. WndProc lets the window handle each message first. On
' destruction it detaches and raises WindowClosed, and on enable changes it copies the enabled
' state onto the host form.
Imports System.Windows.Forms
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.UI.Native
Namespace CrmCore.Native
	Friend Class CrmNativeWindow
		Inherits NativeWindow
		Public Event WindowClosed As EventHandler

		Private Const WM_ENABLE As Integer = &HA
		Private Const SW_MAXIMIZE As Integer = 3

		Private _text As String
		Public ReadOnly Property Text() As String
			Get
				Return _text
			End Get
		End Property

		Public Sub New(ByVal handle As IntPtr)
			' Attaching the handle sends the window's messages through WndProc until ReleaseHandle
			' is called.
			AssignHandle(handle)
		End Sub

		Public Sub RemoveMenu()
			' The menu handle is read before the window is detached from it, so it can still be
			' destroyed afterwards.
			Dim hMenu As IntPtr = NativeMethods.GetMenu([Handle])
			NativeMethods.SetMenu([Handle], IntPtr.Zero)
			NativeMethods.DestroyMenu(hMenu)
		End Sub

		Public Sub RemoveWindowFrame()
			Dim style As Long = NativeMethods.GetWindowLong([Handle], NativeMethods.WindowLongFlags.GWL_STYLE)
			style = style And Not (NativeMethods.WS_MINIMIZEBOX + NativeMethods.WS_MAXIMIZEBOX + NativeMethods.WS_CAPTION + NativeMethods.WS_SYSMENU)
			NativeMethods.SetWindowLong([Handle], NativeMethods.WindowLongFlags.GWL_STYLE, New IntPtr(style))
			NativeMethods.ShowWindow([Handle], SW_MAXIMIZE)

		End Sub

		Public Sub DoResize(ByVal ai_width As Integer, ByVal ai_height As Integer)
			NativeMethods.SetWindowPos(Handle, IntPtr.Zero, 0, 0, ai_width, ai_height, NativeMethods.SetWindowPosFlags.SWP_SHOWWINDOW + NativeMethods.SetWindowPosFlags.SWP_FRAMECHANGED + NativeMethods.SetWindowPosFlags.SWP_NOACTIVATE)
		End Sub

		Protected Overrides Sub WndProc(ByRef m As Message)
			MyBase.WndProc(m)

			Select Case m.Msg
				Case NativeMethods.WM_DESTROY
					'Capture Closed Event
					ReleaseHandle()
					RaiseEvent WindowClosed(Me, EventArgs.Empty)

				Case WM_ENABLE
					NativeMethods.ReleaseCapture()
					' A non-zero wParam means the window was enabled, so the host form is enabled
					' or disabled to match.
					NativeMethods.EnableWindow(CrmHostForm.Instance.Handle, m.WParam <> System.IntPtr.Zero)

			End Select
		End Sub
	End Class
End Namespace
