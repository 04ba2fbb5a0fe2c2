Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Label
	Inherits System.Windows.Forms.Label

End Class
End Namespace
