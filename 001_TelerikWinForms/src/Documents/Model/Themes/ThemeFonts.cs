/*
 * Holds a theme's name and its minor and major font families and resolves a theme font reference
 * to one of them. IsDefault checks for the name "Office" with Calibri and Cambria, and the
 * ShouldSerialize implementation uses it so that the default set is not written out.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.RichTextEditor.UI;
using System;

namespace Telerik.WinForms.Documents.Model.Themes
{
    [XamlSerializable]
    public class ThemeFonts : ISupportShouldSerialize
    {
        [XamlSerializable("Office")]
        public string Name { get; set; }

        [XamlSerializable("Calibri")]
        public FontFamily Minor { get; set; }

        [XamlSerializable("Cambria")]
        public FontFamily Major { get; set; }

        /// <summary>
        /// Reads Minor.Source and Major.Source, so both families must be non-null whenever this is
        /// evaluated, including when ShouldSerialize calls it.
        /// </summary>
        public bool IsDefault
        {
            get
            {
                return this
.Name == "Office" && this
.Minor.Source == "Calibri" && this
.Major.Source == "Cambria";
            }
        }

        /// <summary>
        /// Only minor and major resolve and return true. Any other value yields a new Verdana
        /// family and false, so callers should check the return value before using the font.
        /// </summary>
        public bool GetFont(ThemeFontsEnum themeFont, out FontFamily fontFamily)
        {
            switch (themeFont)
            {
                case ThemeFontsEnum.minor:
                    fontFamily = this
.Minor;
                    return true;
                case ThemeFontsEnum.major:
                    fontFamily = this
.Major;
                    return true;
                default:
                    fontFamily = new FontFamily("Verdana");
                    return false;
            }
        }

        /// <summary>
        /// Enum.IsDefined accepts only a name spelled exactly like an enum member, so the
        /// case-insensitive Parse runs only for exact names. An unknown or differently cased name
        /// returns null.
        /// </summary>
        public static ThemeFontsEnum? GetThemeFontsEnum(string themeFontName)
        {
            ThemeFontsEnum? result = null;

            if (Enum.IsDefined(typeof(ThemeFontsEnum), themeFontName))
            {
                result = (ThemeFontsEnum)Enum.Parse(typeof(ThemeFontsEnum), themeFontName, true);
            }

            return result;
        }

        bool
 ISupportShouldSerialize.ShouldSerialize()
        {
            return !this
.IsDefault;
        }
    }
}
