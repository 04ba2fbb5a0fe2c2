/*
 * Holds a named theme palette of twelve colors and resolves a theme color key to one of them. The
 * XamlSerializable attributes carry the default Office hex values. IsDefault rebuilds each default
 * color with Theme.GetColorFromHex and compares all twelve plus the name. The ShouldSerialize
 * implementation uses IsDefault so that the palette is written only when something differs.
 * GetColor accepts the palette slots, including the dark and light keys that
 * ThemeColorMapping.GetMappedColor returns for the text and background keys.
 */
using Telerik
.WinForms.RichTextEditor;
using Telerik
.WinControls.RichTextEditor.UI;
using System;

namespace Telerik
.WinForms.Documents.Model.Themes
{
    [XamlSerializable]
    public class ThemeColors : ISupportShouldSerialize
    {
        [XamlSerializable("Office")]
        public string Name { get; set; }

        [XamlSerializable("4F81BD")]
        public Color Accent1 { get; set; }

        [XamlSerializable("C0504D")]
        public Color Accent2 { get; set; }

        [XamlSerializable("9BBB59")]
        public Color Accent3 { get; set; }

        [XamlSerializable("8064A2")]
        public Color Accent4 { get; set; }

        [XamlSerializable("4BACC6")]
        public Color Accent5 { get; set; }

        [XamlSerializable("F79646")]
        public Color Accent6 { get; set; }

        [XamlSerializable("000000")]
        public Color Dark1 { get; set; }

        [XamlSerializable("1F497D")]
        public Color Dark2 { get; set; }

        [XamlSerializable("800080")]
        public Color FollowedHyperlink { get; set; }

        [XamlSerializable("0000FF")]
        public Color Hyperlink { get; set; }

        [XamlSerializable("FFFFFF")]
        public Color Light1 { get; set; }

        [XamlSerializable("EEECE1")]
        public Color Light2 { get; set; }

        public bool IsDefault
        {
            get
            {
                // The hex strings here repeat those given to the XamlSerializable attributes
                // above, so the two lists should be changed together.
                return this
.Name == "Office" &&
                    this
.Dark1 == Theme.GetColorFromHex("000000") &&
                    this
.Dark2 == Theme.GetColorFromHex("1F497D") &&
                    this
.Light1 == Theme.GetColorFromHex("FFFFFF") &&
                    this
.Light2 == Theme.GetColorFromHex("EEECE1") &&
                    this
.Accent1 == Theme.GetColorFromHex("4F81BD") &&
                    this
.Accent2 == Theme.GetColorFromHex("C0504D") &&
                    this
.Accent3 == Theme.GetColorFromHex("9BBB59") &&
                    this
.Accent4 == Theme.GetColorFromHex("8064A2") &&
                    this
.Accent5 == Theme.GetColorFromHex("4BACC6") &&
                    this
.Accent6 == Theme.GetColorFromHex("F79646") &&
                    this
.Hyperlink == Theme.GetColorFromHex("0000FF") &&
                    this
.FollowedHyperlink == Theme.GetColorFromHex("800080");
            }
        }

        /// <summary>
        /// Only the twelve palette slots resolve and return true. The text and background keys,
        /// none, or any other value yield Colors.Black and false. Text and background keys resolve
        /// here only after being turned into a dark or light slot, which GetMappedColor does with a
        /// default mapping.
        /// </summary>
        public bool GetColor(ThemeColorsEnum themeColorsEnum, out Color color)
        {
            switch (themeColorsEnum)
            {
                case ThemeColorsEnum.accent1:
                    color = this
.Accent1;
                    return true;
                case ThemeColorsEnum.accent2:
                    color = this
.Accent2;
                    return true;
                case ThemeColorsEnum.accent3:
                    color = this
.Accent3;
                    return true;
                case ThemeColorsEnum.accent4:
                    color = this
.Accent4;
                    return true;
                case ThemeColorsEnum.accent5:
                    color = this
.Accent5;
                    return true;
                case ThemeColorsEnum.accent6:
                    color = this
.Accent6;
                    return true;
                case ThemeColorsEnum.dark1:
                    color = this
.Dark1;
                    return true;
                case ThemeColorsEnum.dark2:
                    color = this
.Dark2;
                    return true;
                case ThemeColorsEnum.followedHyperlink:
                    color = this
.FollowedHyperlink;
                    return true;
                case ThemeColorsEnum.hyperlink:
                    color = this
.Hyperlink;
                    return true;
                case ThemeColorsEnum.light1:
                    color = this
.Light1;
                    return true;
                case ThemeColorsEnum.light2:
                    color = this
.Light2;
                    return true;
                default:
                    color = Colors.Black;
                    return false;
            }
        }

        /// <summary>
        /// Enum.IsDefined accepts only a name spelled exactly like an enum member, so the
        /// case-insensitive Parse runs only for such names. Any other name returns null.
        /// </summary>
        public static ThemeColorsEnum? GetThemeColorsEnum(string themeColorName)
        {
            ThemeColorsEnum? result = null;

            if (Enum.IsDefined(typeof(ThemeColorsEnum), themeColorName))
            {
                result = (ThemeColorsEnum)Enum.Parse(typeof(ThemeColorsEnum), themeColorName, true);
            }

            return result;
        }

        bool
 ISupportShouldSerialize.ShouldSerialize()
        {
            // Returning false when IsDefault holds means the default Office palette is left out of
            // serialization.
            return !this
.IsDefault;
        }
    }
}
