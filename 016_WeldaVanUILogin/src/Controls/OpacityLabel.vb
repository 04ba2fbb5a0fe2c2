' A label that paints its own text with an adjustable alpha and, by default, lets mouse input pass
' through to whatever lies beneath it. OnPaint draws the text with TextRenderer, using the Opacity
' byte as the alpha of ForeColor and turning TextAlign into text-format flags. WndProc answers hit
' tests as transparent while ClickThrough is set. In the designer both fall back to ordinary Label
' behaviour.
Imports System.Windows.Forms
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Security.Permissions

Namespace Controls
Class OpacityLabel
  Inherits Label

#Region " Fields "
  Private _opacity As Byte = 255
#End Region

#Region " Properties "
  Public Overrides Property Text() As String
    Get
      Return MyBase.Text
    End Get

    Set(ByVal value As String)
      MyBase.Text = value
    End Set
  End Property
  <DefaultValue(255)> _
  Public Property Opacity() As Byte
    Get
      Return _opacity
    End Get
    Set(ByVal value As Byte)
      _opacity = value
      ' Refresh repaints at once so the new alpha shows immediately; 0 gives invisible text, 255
      ' fully opaque text.
      Refresh()
    End Set
  End Property

  <DefaultValue(True)> _
  Public Property ClickThrough() As Boolean
#End Region

#Region " Ctor "
  Public Sub New()
    MyBase.New()
    ' UserPaint hands all drawing to OnPaint below; turning Selectable off keeps the label from
    ' taking focus.
    SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
    SetStyle(ControlStyles.Selectable, False)
    ClickThrough = True
  End Sub
#End Region

#Region " Methods "
  ''' <summary>
  ''' The text box is the client area less padding: for example, a width of 100 with padding 5 on
  ''' each side gives a box 90 pixels wide starting at x 5. Word-wrapping is always on.
  ''' </summary>
  Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    ' If on designer, disable alpha
    If DesignMode Then
      MyBase.OnPaint(e)
      Return
    End If

    ' Draw text

    TextRenderer.DrawText(e.Graphics, Text, Font, New Rectangle(Padding.Left, Padding.Top, Width - Padding.Horizontal, Height - Padding.Vertical), Color.FromArgb(Opacity, ForeColor), Color.Transparent, _
        TextFormatFlags.WordBreak Or GetTextAlignment(TextAlign) Or If(AutoEllipsis, TextFormatFlags.EndEllipsis, 0))
  End Sub

  Protected Overrides Sub WndProc(ByRef m As Message)
    Const WmNchittest As Integer = 132
    Const HtTransparent As Integer = -1

    ' Tells Window Manager that this control should 
    ' stay transparent when mouse hover.
    If Not DesignMode AndAlso ClickThrough AndAlso m.Msg = WmNchittest Then
      ' Replying HTTRANSPARENT to WM_NCHITTEST makes Windows send the mouse message to the window
      ' underneath instead.
      m.Result = CType(HtTransparent, System.IntPtr)
    Else
      MyBase.WndProc(m)
    End If
  End Sub

  Private Shared Function GetTextAlignment(ByVal alignment As ContentAlignment) As TextFormatFlags
    Select Case alignment
      Case ContentAlignment.BottomCenter
        Return TextFormatFlags.HorizontalCenter Or TextFormatFlags.Bottom
      Case ContentAlignment.BottomLeft
        Return TextFormatFlags.Left Or TextFormatFlags.Bottom
      Case ContentAlignment.BottomRight
        Return TextFormatFlags.Right Or TextFormatFlags.Bottom
      Case ContentAlignment.MiddleCenter
        Return TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter
      Case ContentAlignment.MiddleLeft
        Return TextFormatFlags.Left Or TextFormatFlags.VerticalCenter
      Case ContentAlignment.MiddleRight
        Return TextFormatFlags.Right Or TextFormatFlags.VerticalCenter
      Case ContentAlignment.TopCenter
        Return TextFormatFlags.HorizontalCenter Or TextFormatFlags.Top
      Case ContentAlignment.TopLeft
        Return TextFormatFlags.Left Or TextFormatFlags.Top
      Case ContentAlignment.TopRight
        Return TextFormatFlags.Right Or TextFormatFlags.Top
      Case Else
        ' Each defined ContentAlignment value has a case above, so only an out-of-range cast value
        ' reaches this line.
        Throw New NotSupportedException()
    End Select
  End Function
#End Region
End Class
End Namespace
