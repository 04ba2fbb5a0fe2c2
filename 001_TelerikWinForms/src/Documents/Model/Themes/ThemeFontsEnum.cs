/*
 * Theme font slot: none, the minor font or the major font.
 */
namespace Telerik.WinForms.Documents.Model.Themes
{
    public enum ThemeFontsEnum
    {
        none,
        minor,
        major,
    }
}
