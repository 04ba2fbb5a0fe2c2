Imports Telerik.WinControls.UI

Namespace Themes
    Partial Public Class RibbonThemer
        ''' <summary>
        ''' The ribbon bar itself: the tab row in the theme's primary colour (the tab captions are
        ''' white), its text colour and font; the caption in the title colour.
        ''' </summary>
        Private Sub StyleRibbon(ribbonBar As RadRibbonBar)
            ribbonBar.BackColor = _currentTheme.PrimaryBackgroundColour
            ribbonBar.ForeColor = _currentTheme.ForegroundColour
            ribbonBar.Font = _currentTheme.GetFont(ribbonBar.Font.Size, FontStyle.Regular)
            ribbonBar.RibbonBarElement.RibbonCaption.ForeColor = _currentTheme.TitleForegroundColour
        End Sub
    End Class

    Friend Module DictionaryExtensions
        ''' <summary>Sets the value of a key, adding the key when it is missing.</summary>
        <Runtime.CompilerServices.Extension>
        Friend Sub AddOrUpdate(Of TKey, TValue)(dictionary As Dictionary(Of TKey, TValue), key As TKey, value As TValue)
            dictionary(key) = value
        End Sub
    End Module
End Namespace
