' Declares the product icons, the abstract Theme base and a factory that returns a theme. A
' theme's colour properties start as Windows system colours and its font family as the system
' default; a subclass overrides the colours it changes and fills the protected integer fields in
' Initialise. The form icon is state kept on each theme instance: SetFormIcon picks a resource
' icon that GetFormIcon later hands out. GetFont combines the theme's FontFamily with the size and
' style the caller asks for.
Namespace Themes
    ''' <summary>The product icons a form can carry.</summary>
    Public Enum WeldaVanIcon
        CRM = 0
        CMS = 1
        Mobile = 2
        Tools = 3
        Integration = 4
    End Enum

    ''' <summary>
    ''' The colours, font and form icon of the UI. A theme sets its values in Initialise and
    ''' overrides the colours it changes.
    ''' </summary>
    Public MustInherit Class Theme
        ''' <summary>
        ''' Shared colours, the same for every theme and not overridable, unlike the instance colour
        ''' properties below.
        ''' </summary>
        Public Shared ReadOnly Property DevColour As Color = Color.FromArgb(255, 224, 192)
        Public Shared ReadOnly Property QAColour As Color = Color.FromArgb(224, 255, 224)

        ''' <summary>
        ''' Integer colour values left to subclasses to fill in Initialise.
        ''' </summary>
        Protected ii_TitleText As Integer
        Protected ii_StatusBarText As Integer
        Protected ii_WindowBackgroud As Integer
        Protected ii_SheetBackground As Integer
        Protected ii_WindowSubAreaBackgroud As Integer
        Protected ii_BorderInner As Integer
        Protected ii_BorderOuter As Integer
        Protected ii_GradientDark As Integer
        Protected ii_GradientLight As Integer
        Protected ii_ColumnHeaderGradientRed As Integer
        Protected ii_ColumnHeaderGradientGreen As Integer
        Protected ii_ColumnHeaderGradientBlue As Integer
        Protected ii_ColumnHighlight As Integer
        Protected ii_ColumnHeaderSortArrow As Integer
        Protected ii_ColumnHeaderMouseOverRed As Integer
        Protected ii_ColumnHeaderMouseOverGreen As Integer
        Protected ii_ColumnHeaderMouseOverBlue As Integer
        Protected ii_NotifyTextHighlight As Integer
        Protected ii_TabBackgroundGradientLight As Integer
        Protected ii_TabBackgroundGradientDark As Integer
        Protected ii_TabMouseOverGradientLight As Integer
        Protected ii_TabMouseOverGradientDark As Integer
        Protected ii_BarSelectedGradientLight As Integer
        Protected ii_BarSelectedGradientDark As Integer

        ''' <summary>
        ''' Stays Nothing until SetFormIcon has been called on this instance.
        ''' </summary>
        Private _formIcon As Icon

        Public MustOverride Sub Initialise()

        ''' <summary>
        ''' Each default is read from SystemColors when the theme is constructed, so a subclass that
        ''' overrides nothing looks like standard Windows controls.
        ''' </summary>
        Public Overridable ReadOnly Property BackgroundColour As Color = SystemColors.Control
        Public Overridable ReadOnly Property ForegroundColour As Color = SystemColors.ControlText
        Public Overridable ReadOnly Property PrimaryBackgroundColour As Color = SystemColors.Highlight
        Public Overridable ReadOnly Property PrimaryForegroundColour As Color = SystemColors.HighlightText
        Public Overridable ReadOnly Property HighlightBackgroundColour As Color = SystemColors.Highlight
        Public Overridable ReadOnly Property HighlightForegroundColour As Color = SystemColors.HighlightText
        Public Overridable ReadOnly Property HighlightHoverForegroundColour As Color = SystemColors.HotTrack
        Public Overridable ReadOnly Property ItemHighlightBackgroundColour As Color = SystemColors.ControlLight
        Public Overridable ReadOnly Property BorderColour As Color = SystemColors.ControlDark
        Public Overridable ReadOnly Property ContextBackgroundColour As Color = SystemColors.ActiveCaption
        Public Overridable ReadOnly Property ContextualTabHighlightColour As Color = SystemColors.ActiveCaption
        Public Overridable ReadOnly Property TitleForegroundColour As Color = SystemColors.ControlText
        Public Overridable ReadOnly Property SubtitleForegroundColour As Color = SystemColors.GrayText
        ''' <summary>
        ''' Defaults to the family name of the system default font.
        ''' </summary>
        Public Overridable ReadOnly Property FontFamily As String = SystemFonts.DefaultFont.FontFamily.Name

        ''' <summary>The theme's font family at the given size and style.</summary>
        Public Function GetFont(size As Single, style As FontStyle) As Font
            ' Each call creates a new Font, which the caller owns and must dispose.
            Return New Font(FontFamily, size, style)
        End Function

        Public Sub SetFormIcon(icon As WeldaVanIcon)
            ' Tools and Integration share the Tools icon. CRM, and any value outside the enum such
            ' as CType(7, WeldaVanIcon), falls to Case Else and gets the CRM icon.
            Select Case icon
                Case WeldaVanIcon.CMS
                    _formIcon = My.Resources.WeldaVan_CMS
                Case WeldaVanIcon.Mobile
                    _formIcon = My.Resources.WeldaVan_Mobile
                Case WeldaVanIcon.Tools, WeldaVanIcon.Integration
                    _formIcon = My.Resources.WeldaVan_Tools
                Case Else
                    _formIcon = My.Resources.WeldaVan_CRM
            End Select
        End Sub

        ''' <summary>
        ''' Returns Nothing when SetFormIcon was never called.
        ''' </summary>
        Public Function GetFormIcon() As Icon
            Return _formIcon
        End Function
    End Class

    Public Class ThemeFactory
        Public Enum ThemeEnum
            Branded = 0
        End Enum

        ''' <summary>
        ''' The argument is not consulted, and every call builds a new BrandedTheme instance.
        ''' </summary>
        Public Shared Function GetTheme(theme As ThemeEnum) As Theme
            Return New BrandedTheme()
        End Function
    End Class
End Namespace
