Namespace Validation
''' <summary>
''' Plain user control; all setup happens in InitializeComponent.
''' </summary>
Public Class ValidationItemControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
