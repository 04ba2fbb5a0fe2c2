' Event data carrying one detail window, which is set by the constructor and cannot be replaced
' from outside afterwards.
Namespace CrmCore.Cef.Browser
Public Class WebWindowEventArgs
    Inherits EventArgs

    Private _window As WebDetailWindow
    Public Property Window As WebDetailWindow
        Get
            Return _window
        End Get
        Private Set(value As WebDetailWindow)
            _window = value
        End Set
    End Property

    Public Sub New(window As WebDetailWindow)
        Me.Window = window
    End Sub
End Class
End Namespace
