' Designer support that removes the top and bottom sizing handles, so the control can only be
' stretched horizontally; its height follows font and padding.
Imports System.Windows.Forms.Design

Namespace CRM.Search.Controls
Public Class SearchDropDownDesigner
    Inherits ControlDesigner

    Public Overrides ReadOnly Property SelectionRules As System.Windows.Forms.Design.SelectionRules
        Get
            Dim s As SelectionRules = MyBase.SelectionRules
            ' To disable resizing
            s = s And Not SelectionRules.TopSizeable
            s = s And Not SelectionRules.BottomSizeable
            Return s
        End Get
    End Property

End Class
End Namespace
