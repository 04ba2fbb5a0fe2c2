/*
 * Named theme color slots, written in lowercase, with none as the zero value ahead of the accents,
 * dark, light, hyperlink, background and text colors.
 */
namespace Telerik.WinForms.Documents.Model.Themes
{
    public enum ThemeColorsEnum
    {
        none,
        accent1,
        accent2,
        accent3,
        accent4,
        accent5,
        accent6,
        dark1,
        dark2,
        followedHyperlink,
        hyperlink,
        light1,
        light2,
        background1,
        background2,
        text1,
        text2,
    }
}
