Namespace CrmCore.UI
  Partial Class CustomTreeView

    Private Sub InitializeComponent()
      Me.SuspendLayout()

      Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

      Me.ResumeLayout(False)
    End Sub
  End Class
End Namespace
