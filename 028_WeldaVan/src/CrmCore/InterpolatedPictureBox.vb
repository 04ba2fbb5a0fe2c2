Imports System.Drawing.Drawing2D

Namespace CrmCore

  ''' <summary>
  ''' A picture box that scales its image with the given interpolation, pixel offset and smoothing modes.
  ''' </summary>
  Public Class InterpolatedPictureBox
    Inherits System.Windows.Forms.PictureBox

    Public Property InterpolationMode As InterpolationMode = InterpolationMode.HighQualityBicubic
    Public Property PixelOffsetMode As PixelOffsetMode = PixelOffsetMode.Default
    Public Property SmoothingMode As SmoothingMode = SmoothingMode.Default

    Protected Overrides Sub OnPaint(pe As PaintEventArgs)
      pe.Graphics.InterpolationMode = InterpolationMode
      pe.Graphics.PixelOffsetMode = PixelOffsetMode
      pe.Graphics.SmoothingMode = SmoothingMode
      MyBase.OnPaint(pe)
    End Sub
  End Class

End Namespace
