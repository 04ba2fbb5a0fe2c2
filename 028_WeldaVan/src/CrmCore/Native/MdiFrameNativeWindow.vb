Imports System.Windows.Forms
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.Core
Imports WeldaVan.UI.Native
Namespace CrmCore.Native
	''' <summary>
	''' Creates a native window wrapper for the Mdi Frame window and handles the receipt of
	''' the WM_MDICREATE and WM_MDIDESTROY messages
	''' </summary>
	Friend Class MdiFrameNativeWindow
		Inherits NativeWindow

		''' <summary>
		''' Fired when an Mdi child window is created
		''' </summary>
		''' <param name="hWnd">The hWnd of the Mdi child window</param>
		Public Event WindowCreated(ByVal hWnd As IntPtr)

		''' <summary>
		''' Fired when an Mdi child window is destroyed
		''' </summary>
		''' <param name="hWnd">The hWnd of the destroyed Mdi window</param>
		Public Event WindowDestroyed(ByVal hWnd As IntPtr)

		''' <summary>
		''' Fired when the SHIFT+F6 key combination is pressed by the user
		''' </summary>
		''' <param name="hWnd">The hWnd of the currently active Mdi child window</param>
		''' <param name="direction">The direction of the request. Positive for next, negative for
		''' previous.</param>
		''' <param name="handled">Set to true if you have handled this event and don't want the
		''' action to continue</param>
		Public Event NextRequested(ByVal hWnd As IntPtr, ByVal direction As Integer, ByRef handled As Boolean)

		''' <summary>
		''' Creates and instance of the MdiFrameNativeWindow class.
		''' </summary>
		Public Sub New(ByVal hWnd As IntPtr)
			AssignHandle(hWnd)
		End Sub

		''' <summary>
		''' Handles the WM_MDICREATE and WM_MDIDESTROY messages sent to the Mdi Frame
		''' by firing the relevant events.
		''' </summary>
		Protected Overrides Sub WndProc(ByRef m As Message)

			' This is checked before base processing so a handler can swallow the request. WParam
			' is the active child and LParam the direction.
			If m.Msg = NativeMethods.WM_MDINEXT Then
				Dim handled As Boolean = False
				RaiseEvent NextRequested(m.WParam, CInt(m.LParam), handled)
				If handled Then Exit Sub
			End If

			MyBase.WndProc(m)

			Select Case m.Msg
				Case NativeMethods.WM_MDICREATE
					' The new child's handle is in m.Result only after base processing, which is
					' why these events follow MyBase.WndProc.
					RaiseEvent WindowCreated(m.Result)

				Case NativeMethods.WM_MDIDESTROY
					' WParam names the destroyed window. It has already gone through base
					' processing, so treat the handle as an identifier only.
					RaiseEvent WindowDestroyed(m.WParam)

			End Select
		End Sub
	End Class
End Namespace
