' Adds or removes a window's bevel by setting or clearing bit 512 in the window long at index -20,
' then calling SetWindowPos.
Imports WeldaVan.CrmCore
Imports WeldaVan.UI.Native

Namespace CrmCore.Native
    Friend Class MDIHelper

        Private Sub New()
        End Sub

        'Shows bevel around child window
        Public Shared Function SetBevel(ByVal hWnd As IntPtr, ByVal show As Boolean) As Boolean
            Dim windowLong As Integer = NativeMethods.GetWindowLong(hWnd, -20)
            If show Then
                windowLong = windowLong Or 512
            Else
                windowLong = windowLong And Not 512
            End If
            NativeMethods.SetWindowLong(hWnd, -20, windowLong)
            ' Zero position and size with flags 567UI; the function returns True whatever either
            ' native call returns.
            NativeMethods.SetWindowPos(hWnd, IntPtr.Zero, 0, 0, 0, 0, 567UI)
            Return True
        End Function
    End Class
End Namespace
