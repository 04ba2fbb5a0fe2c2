using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>The theme colour a property names; None when it names no theme colour.</summary>
    public static class ThemeColorType
    {
        public const ThemeColorsEnum None = ThemeColorsEnum.none;
    }

    /// <summary>The theme font a span names; Undefined when it names none.</summary>
    public static class ThemeFontFamily
    {
        public const ThemeFontsEnum Undefined = ThemeFontsEnum.none;
    }

    /// <summary>What a change of a style property affects; None when it affects nothing beyond its value.</summary>
    public static class AffectsOptions
    {
        public const StylePropertyOptions None = StylePropertyOptions.None;
    }
}
