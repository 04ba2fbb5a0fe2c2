' Watches the application's mouse-down messages and hides the popup when a click lands outside
' both the popup and its owner control; once the popup is disposed, the filter removes itself from
' the application.
Namespace CRM.Search.Controls
    ''' <summary>
    ''' Closes a drop-down popup when the user clicks anywhere outside it and outside the control
    ''' that opened it.
    ''' </summary>
    Friend Class PopupWindowMessageFilter
        Implements IMessageFilter

        Private Const WM_LBUTTONDOWN As Integer = &H201
        Private Const WM_RBUTTONDOWN As Integer = &H204
        Private Const WM_NCLBUTTONDOWN As Integer = &HA1

        Private ReadOnly _popup As Form
        Private ReadOnly _owner As Control

        Public Sub New(popup As Form, owner As Control)
            _popup = popup
            _owner = owner
        End Sub

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If m.Msg = WM_LBUTTONDOWN OrElse m.Msg = WM_RBUTTONDOWN OrElse m.Msg = WM_NCLBUTTONDOWN Then
                If _popup.IsDisposed Then
                    Application.RemoveMessageFilter(Me)
                ElseIf _popup.Visible Then
                    ' Cursor.Position is in screen coordinates, so the owner's client rectangle is
                    ' converted with RectangleToScreen, while the popup form's Bounds can be
                    ' compared as they are.
                    Dim point = Cursor.Position
                    Dim inOwner = _owner IsNot Nothing AndAlso Not _owner.IsDisposed AndAlso _owner.RectangleToScreen(_owner.ClientRectangle).Contains(point)
                    If Not _popup.Bounds.Contains(point) AndAlso Not inOwner Then _popup.Hide()
                End If
            End If
            ' False lets every message go on to its target, so the click that closes the popup
            ' still reaches whatever was clicked.
            Return False
        End Function
    End Class
End Namespace
