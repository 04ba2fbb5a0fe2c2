''' <summary>
''' User control that docks to fill its parent once it is built.
''' </summary>
Public Class OrderConfirmationVisualControl
  Public Sub New()
    InitializeComponent()
    Me.Dock = Windows.Forms.DockStyle.Fill
  End Sub
End Class
