Namespace DataWindow.Styles
    ''' <summary>
    ''' The stored layout of one grid column: position, width, visibility, title, default and
    ''' whether it is required. Position -1 means no position was stored.
    ''' </summary>
    Public Class GridLayoutControl
        Public Property Name As String
        Public Property Position As Integer = -1
        Public Property Width As Integer
        Public Property OriginalXLocation As Integer
        Public Property CanBeVisible As Boolean = True
        Public Property DefaultValue As String
        Public Property Title As String
        Public Property Required As Boolean
    End Class
End Namespace
