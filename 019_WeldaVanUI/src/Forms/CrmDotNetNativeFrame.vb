Imports WeldaVan.UI.Native
Imports System.Windows.Forms

Namespace Forms
    ''' <summary>
    ''' Native frame for a form or control to control based on the parent
    ''' </summary>
    Public Class CrmDotNetNativeFrame
        Inherits NativeWindow

        ''' <summary>
        ''' Event raised when the contents is resized.
        ''' </summary>
        Public Event Resized As ContentsResizedEventHandler


        ''' <summary>
        ''' Returns a rectangle representing the bounds of content area.
        ''' </summary><value>The bounds.</value>
        Public Function GetBounds() As System.Drawing.Rectangle
            Dim clientArea As New NativeMethods.RECT

            ' GetClientRect reports client coordinates, so the origin is always 0,0 and only the
            ' width and height vary.
            NativeMethods.GetClientRect(Me.Handle, clientArea)

            Return clientArea.ToRectangle
        End Function

        ''' <summary>
        ''' Overridden. Raises the <see cref="Resized"/> event in WM_SIZE.
        ''' </summary><param name="m">The Windows System.Windows.Forms.Message to process. 
        ''' </param>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' Base processing runs first, so the window has already applied its new size when
            ' GetBounds reads the client area below.
            MyBase.WndProc(m)

            Select Case m.Msg
                Case 5 ' WM_SIZE
                    RaiseEvent Resized(Me, New ContentsResizedEventArgs(Me.GetBounds))
            End Select
        End Sub

    End Class
End Namespace
