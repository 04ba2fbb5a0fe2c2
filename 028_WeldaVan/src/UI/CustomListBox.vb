' Each row is drawn here rather than by the list box. OnDrawItem fills the row with the selection,
' hover or back colour, then draws an image centred vertically, then the row's text, cut with an
' ellipsis when too long. OnMouseMove and OnMouseLeave keep the hover index and repaint the whole
' list only when it changes, so the next OnDrawItem picks it up. AddItem wraps a text, an action
' and an image in a ListItem, whose ToString supplies the drawn text.
Namespace UI

  ''' <summary>
  ''' The backstage menu's list: an owner-drawn list box whose rows show an image (the item's own,
  ''' else the ImageList entry of the row's index) and a text, with hover and selection colours.
  ''' Items are texts or ListItems that carry an action code.
  ''' </summary>
  Public Class CustomListBox
    Inherits System.Windows.Forms.ListBox

    Public Class ListItem
      Public Property Text As String
      Public Property Action As String
      Public Property Image As Image

      Public Overrides Function ToString() As String
        Return Text
      End Function
    End Class

    ''' <summary>
    ''' -1 means no row is under the mouse; no row has that index, so no row gets the hover colour.
    ''' </summary>
    Private _hoverIndex As Integer = -1

    Public Property HighlightBackColor As Color = SystemColors.Highlight
    Public Property HoverBackColor As Color = SystemColors.ControlLight
    Public Property ImageList As ImageList
    Public Property ImageSpacingLeft As Integer
    Public Property ImageSpacingRight As Integer
    Public Property SpacingTop As Integer
    Public Property SpacingBottom As Integer

    Public Sub New()
      Me.DrawMode = DrawMode.OwnerDrawFixed
    End Sub

    Public Function AddItem(text As String, action As String, image As Image) As ListItem
      Dim item As New ListItem With {.Text = text, .Action = action, .Image = image}
      Me.Items.Add(item)
      Return item
    End Function

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      ' Below the last row IndexFromPoint returns ListBox.NoMatches (-1), which clears the hover.
      Dim index = Me.IndexFromPoint(e.Location)
      If index <> _hoverIndex Then
        _hoverIndex = index
        Me.Invalidate()
      End If
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
      MyBase.OnMouseLeave(e)
      _hoverIndex = -1
      Me.Invalidate()
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
      ' A paint for an index outside the items, such as -1 on an empty list, draws nothing.
      If e.Index < 0 OrElse e.Index >= Me.Items.Count Then Return
      Dim back As Color = Me.BackColor
      ' Selection is checked before hover, so a selected row under the mouse keeps the highlight
      ' colour.
      If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
        back = HighlightBackColor
      ElseIf e.Index = _hoverIndex Then
        back = HoverBackColor
      End If
      Using brush As New SolidBrush(back)
        e.Graphics.FillRectangle(brush, e.Bounds)
      End Using

      Dim item = Me.Items(e.Index)
      Dim image As Image = Nothing
      If TypeOf item Is ListItem Then image = DirectCast(item, ListItem).Image
      ' The ImageList fallback goes by row position, so row 2 takes image 2; rows past the
      ' ImageList's count draw no image.
      If image Is Nothing AndAlso ImageList IsNot Nothing AndAlso e.Index < ImageList.Images.Count Then image = ImageList.Images(e.Index)

      Dim x As Integer = e.Bounds.Left + ImageSpacingLeft
      If image IsNot Nothing Then
        ' Centres the image in the row: with a row height of 24 and an image height of 16, the
        ' image top is the row top plus 4.
        e.Graphics.DrawImage(image, x, e.Bounds.Top + (e.Bounds.Height - image.Height) \ 2, image.Width, image.Height)
        x += image.Width + ImageSpacingRight
      End If
      ' The text starts after the image and its right spacing, or at the left spacing when there
      ' is no image, and runs to the row's right edge.
      Dim textBounds As New Rectangle(x, e.Bounds.Top, e.Bounds.Right - x, e.Bounds.Height)
      TextRenderer.DrawText(e.Graphics, item.ToString(), Me.Font, textBounds, Me.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
    End Sub
  End Class

End Namespace
