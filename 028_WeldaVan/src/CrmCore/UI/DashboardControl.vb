' Hosts a Chromium browser inside a COM-visible CRM frame, plus two small WinForms helpers.
' DashboardControl creates its browser lazily on the first SetUrl call, keeps the last URL, and
' navigates that same browser on later calls and on Reload; its other overrides defer to
' CrmDotNetFrame. ImageLabel widens its auto-size width to fit an image beside the text.
' InterpolatedPictureBox paints with chosen quality modes and lets mouse input pass through it at
' runtime.
Imports CefSharp
Imports CefSharp.WinForms
Imports WeldaVan.Cef
Imports WeldaVan.CrmCore
Imports WeldaVan.UI.ControlTools
Imports WeldaVan.UI.CRM.Controls
Imports WeldaVan.UI.ErrorHandler
Imports Sybase.DataWindow

Namespace CrmCore.UI
<ComClass(DashboardControl.ClassId, DashboardControl.InterfaceId, DashboardControl.EventsId)>
Public Class DashboardControl
    Inherits CrmDotNetFrame

    ''' <summary>
    ''' Last address handed to SetUrl_Internal; Reload navigates to it again, so it needs SetUrl to
    ''' have run first, which also creates the browser.
    ''' </summary>
    Private _url As String

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "a4e1b863-0438-46ee-9c99-43f782501984"
    Public Const InterfaceId As String = "48ef7f78-6e71-4fe3-b561-b98695e10224"
    Public Const EventsId As String = "c0de2501-ca56-49b3-8e70-6a304d769aa9"
#End Region

    Public Sub New()
        Try
            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Routes any exception from loading to ExceptionManager instead of letting it reach the
    ''' caller.
    ''' </summary>
    Public Sub SetUrl(ByVal url As String)
        Try
            SetUrl_Internal(url)

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Sub SetUrl_Internal(url As String)
        Me._url = url

        ' The browser is built only once, with the URL as its start address; later calls reuse it
        ' through Load, so repeated calls never add a second control.
        If wbMain Is Nothing Then

            wbMain = New ChromiumWebBrowser(Me._url) With {
                .Dock = DockStyle.Fill
            }

            wbMain.RequestHandler = New RequestHandler()

            Me.Controls.Add(wbMain)
        Else
            wbMain.Load(Me._url)
        End If
    End Sub

    Public Overrides Sub Reload()
        wbMain.Load(Me._url)
    End Sub

    ''' <summary>
    ''' This and the overrides below only pass through to CrmDotNetFrame unchanged.
    ''' </summary>
    Public Overrides Sub Initialise(ai_handle As Integer)
        MyBase.Initialise(ai_handle)
    End Sub

    Public Overrides Sub RedrawControl()
        MyBase.RedrawControl()
    End Sub
    Public Overrides Sub TriggerShown()
        MyBase.TriggerShown()
    End Sub

    Public Overrides Sub SendMessage(messageId As Integer, Optional wparam As Integer = 0)
        MyBase.SendMessage(messageId, wparam)
    End Sub

    Public Overrides Sub Print()
        MyBase.Print()
    End Sub

    Public Overrides Sub [Export](fileName As String, fileType As FileSaveAsType, showDialog As Boolean)
        MyBase.[Export](fileName, fileType, showDialog)
    End Sub

    Public Overrides Sub SendTo(title As String, fileType As FileSaveAsType, application As Enumerations.SendToApplication)
        MyBase.SendTo(title, fileType, application)
    End Sub
End Class

Friend Class ImageLabel
    Inherits Label

    Public Sub New()
        ' Image on the right and text on the left, matching the extra width that GetPreferredSize
        ' adds after the text.
        ImageAlign = ContentAlignment.MiddleRight
        TextAlign = ContentAlignment.MiddleLeft
    End Sub

    Private _imageSpacing As Integer

    Public Property ImageSpacing() As Integer
        Get
            Return _imageSpacing
        End Get
        Set(value As Integer)
            _imageSpacing = value
            ' Switching AutoSize off and on makes the label measure itself again through
            ' GetPreferredSize, so the new spacing shows at once; with AutoSize off the size is
            ' left alone.
            If AutoSize Then
                AutoSize = False
                AutoSize = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base Image so that replacing the picture triggers the same re-measure.
    ''' </summary>
    Public Overloads Property Image() As Image
        Get
            Return MyBase.Image
        End Get
        Set(value As Image)
            MyBase.Image = value
            If AutoSize Then
                AutoSize = False
                AutoSize = True
            End If
        End Set
    End Property

    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        Dim preferred As Size = MyBase.GetPreferredSize(proposedSize)
        If Image IsNot Nothing Then
            ' Example: text measuring 80x20, a 16-pixel-wide image and spacing 4 give 100x20; the
            ' height stays the one the base computed.
            preferred = New Size(preferred.Width + ImageSpacing + Image.Width, preferred.Height)
        End If
        Return preferred
    End Function
End Class

Friend Class InterpolatedPictureBox
    Inherits PictureBox

    Public Property InterpolationMode As Drawing2D.InterpolationMode
    Public Property PixelOffsetMode As Drawing2D.PixelOffsetMode
    Public Property SmoothingMode As Drawing2D.SmoothingMode

    Public Sub New()
        InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
        SmoothingMode = Drawing2D.SmoothingMode.HighQuality
    End Sub

    ''' <summary>
    ''' The Graphics is shared with later painting, so its modes are saved, swapped in only for the
    ''' base draw, then put back.
    ''' </summary>
    Protected Overrides Sub OnPaint(pe As PaintEventArgs)
        Dim oldInterpolationMode = pe.Graphics.InterpolationMode
        Dim oldPixelOffsetMode = pe.Graphics.PixelOffsetMode
        Dim oldSmoothingMode = pe.Graphics.SmoothingMode
        pe.Graphics.InterpolationMode = Me.InterpolationMode
        pe.Graphics.PixelOffsetMode = Me.PixelOffsetMode
        pe.Graphics.SmoothingMode = Me.SmoothingMode

        MyBase.OnPaint(pe)

        pe.Graphics.InterpolationMode = oldInterpolationMode
        pe.Graphics.PixelOffsetMode = oldPixelOffsetMode
        pe.Graphics.SmoothingMode = oldSmoothingMode
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        ' &H84 is WM_NCHITTEST; answering -1 (HTTRANSPARENT) sends clicks to the window
        ' underneath, while the designer can still select the control.
        If Not Me.DesignMode AndAlso m.Msg = &H84 Then
            m.Result = CType(-1, IntPtr)
        End If
    End Sub
End Class
End Namespace
