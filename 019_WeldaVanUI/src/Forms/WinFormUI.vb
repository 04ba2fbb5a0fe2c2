Imports System.Windows.Forms
Imports System.ComponentModel

Namespace Forms

    ''' <summary>
    ''' This subclass adds no members and behaves as the framework CheckBox.
    ''' </summary>
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Public Class CheckBox
        Inherits System.Windows.Forms.CheckBox

    End Class

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Public Class GroupBox
        Inherits System.Windows.Forms.GroupBox

    End Class

    ''' <summary>
    ''' An implementation of the Standard LinkLabel control with additional functionality to emulate
    ''' PowerBuilders CommanndButton control.  The LinkLabel is an ideal control in that it
    ''' easily supports the display of all kinds of text.
    ''' </summary>
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Public Class LinkLabel
        Inherits System.Windows.Forms.LinkLabel


#Region "Clicked Management"
        ''' <summary>
        ''' ClickedBefore is raised before Click and can cancel it. ClickedAfter follows Click.
        ''' </summary>
        Public Event ClickedBefore As CancelEventHandler
        Public Event ClickedAfter As EventHandler

        ''' <summary>
        ''' A handler can set Cancel in ClickedBefore to stop the click. Then neither the base Click
        ''' event nor ClickedAfter is raised.
        ''' </summary>
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Dim lcea_args As New CancelEventArgs

            OnClickBefore(lcea_args)
            If lcea_args.Cancel Then Exit Sub

            MyBase.OnClick(e)
            OnClickAfter(EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnClickBefore(ByVal e As CancelEventArgs)
            RaiseEvent ClickedBefore(Me, e)
        End Sub

        Protected Overridable Sub OnClickAfter(ByVal e As EventArgs)
            RaiseEvent ClickedAfter(Me, e)
        End Sub
#End Region

    End Class

End Namespace
