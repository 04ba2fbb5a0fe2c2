''' <summary>
''' The evaluated state of a detail's ribbon button.
''' </summary>
Public Class RibbonButtonState
    Public Property Enabled As Boolean
    Public Property Visible As Boolean

    Public Sub New(enabled As Boolean, visible As Boolean)
        Me.Enabled = enabled
        Me.Visible = visible
    End Sub
End Class
