' A WinForms user control that draws one step of a breadcrumb trail, showing an icon and title
' taken from an Ancestor, with the object id appended when it is the final step. Hovering the
' control or its arrow picture box recolours whichever one raised the event from the current
' theme, and leaving restores it. Clicking the control passes the ancestor's type and id to
' WindowAction.LoadRecordInWeldaVanCRM, while clicking the arrow hands this item to the owning
' BreadcrumbHost's ShowBrowserReports. Event handler exceptions go to ExceptionManager instead of
' propagating.
Option Strict On
Option Explicit On

Imports WeldaVan.BusinessObjects.Core.UserProfile

Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.UserProfile
Imports WeldaVan.UI

Namespace CrmCore.UI.Detail

    Friend Class BreadcrumbItem
        Inherits System.Windows.Forms.UserControl

        Property Ancestor As Ancestor
        Property IsLast As Boolean
        Private _owner As BreadcrumbHost
        Property Index As Integer

        Public Sub New()
            InitializeComponent()
        End Sub

        Public Sub New(owner As BreadcrumbHost, data As Ancestor, lastItem As Boolean)
            ' Runs InitializeComponent first so pbIcon and lblText exist before they are filled in
            ' below.
            Me.New()
            _owner = owner
            Me.Ancestor = data
            Me.ForeColor = CrmHostForm.Instance.CurrentTheme().ForegroundColour
            ' Wrapping the resource image in a new Bitmap gives this control its own image, which
            ' BreadcrumbItem_Disposed later disposes.
            pbIcon.Image = New System.Drawing.Bitmap(WeldaVan.UI.Resources.ResourceManager.GetImage(data.Image, WeldaVan.UI.Resources.ResourceManager.ImageSize.Size16x16))
            lblText.Text = data.Title
            Me.Dock = DockStyle.Left
            If lastItem Then
                Me.IsLast = True
                ' For example, title "Acme" with ObjectId "42" becomes "Acme (42)".
                lblText.Text += " (" + data.ObjectId + ")"
            End If
        End Sub

        Private Sub BreadcrumbItem_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter, pbArrow.MouseEnter
            Try
                ' The sender is either this control or pbArrow, so only the hovered one is
                ' recoloured.
                With DirectCast(sender, Control)
                    .BackColor = CrmHostForm.Instance.CurrentTheme().ItemHighlightBackgroundColour
                    .ForeColor = CrmHostForm.Instance.CurrentTheme().HighlightForegroundColour
                End With
            Catch ex As Exception
                Dim handlerResult = ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub BreadcrumbItem_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave, pbArrow.MouseLeave
            Try
                With DirectCast(sender, Control)
                    .BackColor = System.Drawing.Color.Transparent
                    .ForeColor = CrmHostForm.Instance.CurrentTheme().ForegroundColour
                End With
            Catch ex As Exception
                Dim handlerResult = ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Protected Overrides Sub OnClick(e As System.EventArgs)
            Try
                MyBase.OnClick(e)
                WindowAction.LoadRecordInWeldaVanCRM(Me.Ancestor.ObjectType, Me.Ancestor.ObjectId, Nothing)
            Catch ex As Exception
                Dim handlerResult = ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub BreadcrumbItem_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
            If pbIcon.Image IsNot Nothing Then
                pbIcon.Image.Dispose()
                pbIcon.Image = Nothing
            End If
        End Sub

        Private Sub pbArrow_Click(sender As Object, e As EventArgs) Handles pbArrow.Click
            Try
                ' Needs the owner set by the three-argument constructor, since the parameterless
                ' one leaves _owner unset.
                Me._owner.ShowBrowserReports(Me)
            Catch ex As Exception
                Dim handlerResult = ExceptionManager.HandleError(ex)
            End Try
        End Sub

    End Class

End Namespace
