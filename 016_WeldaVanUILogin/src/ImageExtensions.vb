Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices

''' <summary>
''' Image helpers of the splash screen.
''' </summary>
Friend Module ImageExtensions

    ''' <summary>
    ''' A copy of the image with the given amounts (-255 to 255) added to its red, green and blue
    ''' channels; alpha is kept. The splash uses it for the hover state of its window buttons.
    ''' </summary>
    <Extension>
    Public Function Tint(image As Image, red As Double, green As Double, blue As Double) As Image
        Dim result As New Bitmap(image.Width, image.Height)
        Dim matrix As New ColorMatrix(New Single()() {
            New Single() {1, 0, 0, 0, 0},
            New Single() {0, 1, 0, 0, 0},
            New Single() {0, 0, 1, 0, 0},
            New Single() {0, 0, 0, 1, 0},
            New Single() {CSng(red / 255), CSng(green / 255), CSng(blue / 255), 0, 1}})
        Using attributes As New ImageAttributes, g = Graphics.FromImage(result)
            attributes.SetColorMatrix(matrix)
            g.DrawImage(image, New Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
        End Using
        Return result
    End Function
End Module
