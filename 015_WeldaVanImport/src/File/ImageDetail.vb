' Scales bitmaps to fit a maximum width and height while keeping their aspect ratio, enlarging
' small ones when asked, or shrinks them by a fraction. The class is compiled only when the
' IMAGING symbol is True. An instance holds a source image, the bounds, the enlarge flag, an
' output path and an image format. The parameterless GetResizedImage feeds the stored image,
' bounds and flag into the bounded overload.
#If IMAGING = True Then
Imports System.Drawing.Drawing2D

Namespace File
Public Class ImageDetail
    Private io_image As Drawing.Bitmap
    Private ii_maxWidth As Integer
    Private ii_maxHeight As Integer
    Private ib_autoEnlarge As Boolean
    Private is_outputFilePath As String
    Private io_imageFormat As Drawing.Imaging.ImageFormat

    Public Sub New(ByVal image As Drawing.Bitmap, ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal autoEnlarge As Boolean, ByVal newDir As String)
        ' Constructors without a format default to JPEG, and all of them chain to the full
        ' constructor.
        Me.New(image, maxWidth, maxHeight, autoEnlarge, newDir, Drawing.Imaging.ImageFormat.Jpeg)
    End Sub

    Public Sub New(ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal autoEnlarge As Boolean, ByVal newDir As String)
        Me.New(Nothing, maxWidth, maxHeight, autoEnlarge, newDir, Drawing.Imaging.ImageFormat.Jpeg)
    End Sub

    Public Sub New(ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal autoEnlarge As Boolean, ByVal newDir As String, ao_imageFormat As Drawing.Imaging.ImageFormat)
        Me.New(Nothing, maxWidth, maxHeight, autoEnlarge, newDir, ao_imageFormat)
    End Sub

    Public Sub New(ByVal image As Drawing.Bitmap, ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal autoEnlarge As Boolean, ByVal newDir As String, ao_imageFormat As Drawing.Imaging.ImageFormat)
        Me.io_image = image
        Me.ii_maxWidth = maxWidth
        Me.ii_maxHeight = maxHeight
        Me.ib_autoEnlarge = autoEnlarge
        Me.is_outputFilePath = newDir
        Me.io_imageFormat =ao_imageFormat 
    End Sub

    Public Property Image As Drawing.Bitmap
        Get
            Return Me.io_image
        End Get
        Set(ByVal value As Drawing.Bitmap)
            Me.io_image = value
        End Set
    End Property

    Public Property MaxWidth As Integer
        Get
            Return Me.ii_maxWidth
        End Get
        Set(ByVal value As Integer)
            Me.ii_maxWidth = value
        End Set
    End Property

    Public Property MaxHeight As Integer
        Get
            Return Me.ii_maxHeight
        End Get
        Set(ByVal value As Integer)
            Me.ii_maxHeight = value
        End Set
    End Property

    Public Property AutoEnlarge As Boolean
        Get
            Return Me.ib_autoEnlarge
        End Get
        Set(ByVal value As Boolean)
            Me.ib_autoEnlarge = value
        End Set
    End Property

    Public Property OutputFilePath As String
        Get
            Return Me.is_outputFilePath
        End Get
        Set(ByVal value As String)
            Me.is_outputFilePath = value
        End Set
    End Property

    Public Property ImageFormat As Drawing.Imaging.ImageFormat
        Get
            Return Me.io_imageFormat
        End Get
        Set(value As Drawing.Imaging.ImageFormat)
            Me.io_imageFormat = value
        End Set
    End Property

    Public Overridable Function GetResizedImage() As Drawing.Bitmap
        Return Me.GetResizedImage(Me.Image, Me.MaxWidth, Me.MaxHeight, Me.AutoEnlarge)
    End Function

    Public Overridable Function GetResizedImage(ao_bitmap As Drawing.Bitmap, ai_maxWidth As Integer, ai_maxHeight As Integer, ab_autoEnlarge As Boolean) As Drawing.Bitmap
        Dim li_heightRatio As Integer
        Dim li_widthRatio As Integer

        ' Without auto-enlarge, an image already inside both bounds comes back as the same Bitmap
        ' object, not a copy. Every other image is redrawn, so with auto-enlarge even a small
        ' image is scaled up until it touches a bound.
        If ab_autoEnlarge = False AndAlso ao_bitmap.Width <= ai_maxWidth AndAlso ao_bitmap.Height <= ai_maxHeight Then
            Return ao_bitmap
        Else
            'The image needs to be resized so that it fits within the parameters given.
            'We must figure out what the actual resize should be as one size should
            'probably be smaller than the parameter specified to retain the aspect ratio.
            Dim d_ratio As Double
            ' Fits the width first and switches to the height when that overflows. For example,
            ' 800x600 into 400x400 gives ratio 0.5 and 400x300. 600x800 gives a height of 533 at
            ' width fit, which is over 400, so ratio 0.5 and 300x400 are used instead. CInt rounds
            ' each scaled side to the nearest integer.
            d_ratio = ai_maxWidth / ao_bitmap.Width
            li_heightRatio = CInt(ao_bitmap.Height * d_ratio)

            If li_heightRatio > ai_maxHeight Then
                d_ratio = ai_maxHeight/ao_bitmap.Height
                li_widthRatio = CInt(ao_bitmap.Width * d_ratio)
                li_heightRatio = ai_maxHeight
            Else
                li_widthRatio = ai_maxWidth
            End If

            ' Each call returns a new Bitmap that the caller must dispose; the source bitmap is
            ' left as it was.
            Dim lo_newBitmap As New Drawing.Bitmap(li_widthRatio, li_heightRatio)

            Using lo_graphics As Drawing.Graphics = Drawing.Graphics.FromImage(lo_newBitmap)
                ' The high-quality smoothing, compositing and bilinear interpolation settings
                ' apply only to this bounded resize; the percentage overload draws with default
                ' Graphics settings.
                lo_graphics.SmoothingMode = SmoothingMode.AntiAlias
                lo_graphics.CompositingQuality = CompositingQuality.HighQuality
                lo_graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
                lo_graphics.InterpolationMode = InterpolationMode.HighQualityBilinear
                lo_graphics.DrawImage(ao_bitmap, 0, 0, li_widthRatio, li_heightRatio)
            End Using

            Return lo_newBitmap
        End If
    End Function

    Public Overridable Function GetResizedImage(ao_bitmap As Drawing.Bitmap, ad_percentResize As Double) As Drawing.Bitmap
        Dim lo_bitmap As Drawing.Image
        Dim li_widthNew As Integer
        Dim li_heightNew As Integer

        lo_bitmap = ao_bitmap

        ' The fraction is the amount removed, so 0.25 turns 800x600 into 600x450, and a negative
        ' value such as -0.5 enlarges it to 1200x900.
        li_widthNew = CInt(lo_bitmap.Width - (lo_bitmap.Width * ad_percentResize))
        li_heightNew = CInt(lo_bitmap.Height - (lo_bitmap.Height * ad_percentResize))

        Dim lo_newBitmap As New Drawing.Bitmap(li_widthNew, li_heightNew)

        Using lo_graphics As Drawing.Graphics = Drawing.Graphics.FromImage(lo_newBitmap)
            lo_graphics.DrawImage(ao_bitmap, 0, 0, li_widthNew, li_heightNew)
        End Using

        Return lo_newBitmap
    End Function
End Class
End Namespace
#End If
