' Sets up a branded colour theme by filling inherited colour fields in Initialise and by
' overriding read-only properties that return fixed System.Drawing.Color values and a font name.
' The fields hold packed integer colours, or separate 0–255 channels where noted, while the
' properties hold Color objects parsed from HTML strings, so the two sets use different encodings.
' Initialise assigns some fields from others set earlier in the same method, so their order
' matters, and it sets the form icon last.
Namespace Themes
Public Class BrandedTheme
    Inherits WeldaVan.UI.Themes.Theme

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub Initialise()
        ' Packed values here use Win32 COLORREF order, 0x00BBGGRR, the same as ToWin32 and RGB
        ' produce, so the low byte is red and the high byte blue; for example &H0000FF would be
        ' pure red.
        ii_TitleText = &H8B4215
        ii_StatusBarText = &H2A2623
        ' Follows the user's Windows colour scheme, but only as it stands when this runs. A later
        ' scheme change is not picked up.
        ii_WindowBackgroud = System.Drawing.ColorTranslator.ToWin32(System.Drawing.SystemColors.Control)
        ' Copies the system colour captured on the line above, so the sheet and window backgrounds
        ' are equal; this line must stay after that assignment.
        ii_SheetBackground = ii_WindowBackgroud
        ii_WindowSubAreaBackgroud = &HF2F1F0
        ii_BorderInner = RGB(255, 255, 255)
        ii_BorderOuter = &H74706F
        ii_GradientDark = &HE6DFDA
        ii_GradientLight = &HF8F7F6
        ' Header gradient and mouse-over colours are given as separate 0–255 channels, not packed
        ' values.
        ii_ColumnHeaderGradientRed = 212
        ii_ColumnHeaderGradientGreen = 215
        ii_ColumnHeaderGradientBlue = 219
        ii_ColumnHighlight = &HF5D9A7
        ii_ColumnHeaderSortArrow = &H8F6D6E
        ii_ColumnHeaderMouseOverRed = 164
        ii_ColumnHeaderMouseOverGreen = 217
        ii_ColumnHeaderMouseOverBlue = 245
        ii_NotifyTextHighlight = &H7AE1FE
        ' Both tab background values reuse fields assigned earlier in this method, so they must
        ' stay below those assignments or they would read whatever the fields held before.
        ii_TabBackgroundGradientLight = ii_WindowSubAreaBackgroud
        ii_TabBackgroundGradientDark = ii_WindowBackgroud
        ii_TabMouseOverGradientLight = &HFFF7E3
        ii_TabMouseOverGradientDark = &HFBE7B7
        ' The bar-selected colours repeat the tab mouse-over light and the column highlight as
        ' literals, so changing one does not change the other.
        ii_BarSelectedGradientLight = &HFFF7E3
        ii_BarSelectedGradientDark = &HF5D9A7

        SetFormIcon(WeldaVanIcon.CRM)
    End Sub

    Public Overrides ReadOnly Property SubtitleForegroundColour() As System.Drawing.Color
        Get
            ' FromHtml parses the string on every get and returns a new Color each time; these
            ' strings are in #RRGGBB order, the reverse byte order of the packed fields in
            ' Initialise.
            Return ColorTranslator.FromHtml("#5A5A5A")
        End Get
    End Property

    Public Overrides ReadOnly Property TitleForegroundColour() As System.Drawing.Color
        Get
            ' Title and context background share #045980, and subtitle and hover text share
            ' #5A5A5A. Keep them in step when rebranding.
            Return ColorTranslator.FromHtml("#045980")
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryForegroundColour() As System.Drawing.Color
        Get
            Return System.Drawing.Color.White
        End Get
    End Property

    Public Overrides ReadOnly Property ForegroundColour() As System.Drawing.Color
        Get
            Return System.Drawing.Color.Black
        End Get
    End Property

    Public Overrides ReadOnly Property BackgroundColour() As System.Drawing.Color
        Get
            Return System.Drawing.Color.White
        End Get
    End Property

    Public Overrides ReadOnly Property ContextBackgroundColour() As System.Drawing.Color
        Get
            Return ColorTranslator.FromHtml("#045980")
        End Get
    End Property

    Public Overrides ReadOnly Property HighlightBackgroundColour() As System.Drawing.Color
        Get
            Return ColorTranslator.FromHtml("#83B4D2")
        End Get
    End Property

    Public Overrides ReadOnly Property HighlightForegroundColour() As System.Drawing.Color
        Get
            Return System.Drawing.Color.White
        End Get
    End Property

    Public Overrides ReadOnly Property ItemHighlightBackgroundColour() As System.Drawing.Color
        Get
            Return ColorTranslator.FromHtml("#CDE6F7")
        End Get
    End Property

    Public Overrides ReadOnly Property PrimaryBackgroundColour() As System.Drawing.Color
        Get
            Return ColorTranslator.FromHtml("#044563")
        End Get
    End Property

    Public Overrides ReadOnly Property HighlightHoverForegroundColour() As System.Drawing.Color
        Get
            Return ColorTranslator.FromHtml("#5A5A5A")
        End Get
    End Property

    Public Overrides ReadOnly Property BorderColour() As System.Drawing.Color
        Get
            ' FromHtml reads hex digits without regard to case, so this lower-case string parses
            ' the same as its upper-case form.
            Return ColorTranslator.FromHtml("#d9d9d9")
        End Get
    End Property

    Public Overrides ReadOnly Property FontFamily() As String
        Get
            Return "Segoe UI"
        End Get
    End Property

    Public Overrides ReadOnly Property ContextualTabHighlightColour() As System.Drawing.Color
        Get
            Return ColorTranslator.FromHtml("#a5e28e")
        End Get
    End Property
End Class
End Namespace
