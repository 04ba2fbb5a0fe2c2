Imports System.Drawing
Imports Microsoft.VisualBasic
Public Class ConvertImage
    Inherits AxHost
    Public Sub New()
        MyBase.New("59EE46BA-677D-4d20-BF10-8D8067CB8B32")
    End Sub

    ''' <summary>
    ''' GetIPictureFromPicture is protected on AxHost, so the class inherits AxHost to reach it.
    ''' </summary>
    Public Shared Function Convert(ByVal Image As Image) As stdole.IPictureDisp
        Return CType(AxHost.GetIPictureFromPicture(Image), stdole.IPictureDisp)

    End Function 'Convert
End Class
