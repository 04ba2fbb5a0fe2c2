/*
 * Holds a document theme made of a color set, a font set and a mapping between theme color slots.
 * Construction creates all three parts and fills in a default palette of twelve colors and a
 * Calibri/Cambria font pair, both named "Office". Color lookups first pass the requested slot
 * through the mapping and then read the result from the color set. Font lookups go straight to the
 * font set.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model.Themes
{
    public class Theme : ISupportShouldSerialize
    {
        #region Fields
        string name;
        ThemeColors themeColors;
        ThemeFonts themeFonts;
        ThemeColorMapping themeColorMapping;
        #endregion

        #region Properties

        [XamlSerializable("Office Theme")]
        public string Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
            }
        }

        [XamlCompositePropertySerializable]
        public ThemeFonts ThemeFonts
        {
            get
            {
                return this.themeFonts;
            }
            set
            {
                this.themeFonts = value;
            }
        }

        [XamlCompositePropertySerializable]
        public ThemeColors ThemeColors
        {
            get
            {
                return this.themeColors;
            }
            set
            {
                this.themeColors = value;
            }
        }

        [XamlCompositePropertySerializable]
        public ThemeColorMapping ThemeColorMapping
        {
            get
            {
                return this.themeColorMapping;
            }
            set
            {
                this.themeColorMapping = value;
            }
        }

        #endregion

        #region Ctor

        public Theme()
        {
            // The three parts must exist before SetDefaultThemeValues runs, because it writes into
            // them through the properties.
            this.themeColors = new ThemeColors();
            this.themeFonts = new ThemeFonts();
            this.themeColorMapping = new ThemeColorMapping();
            this.SetDefaultThemeValues();
        }

        /// <summary>
        /// Chains to the default constructor, so defaults are in place before the name is set; the
        /// parameterless constructor leaves Name null.
        /// </summary>
        public Theme(string name)
            : this()
        {
            this.Name = name;
        }

        #endregion

        #region Public Methods

        public bool GetFont(ThemeFontsEnum themeFont, out FontFamily fontFamily)
        {
            return this.themeFonts.GetFont(themeFont, out fontFamily);
        }

        public bool GetColor(ThemeColorsEnum themeColorsEnum, out Color color)
        {
            // The slot is translated first, so a remapped slot yields the color of its target. The
            // returned flag comes from the color set's lookup.
            ThemeColorsEnum mappedColor = this.ThemeColorMapping.GetMappedColor(themeColorsEnum);
            bool success =themeColors.GetColor(mappedColor, out color);
            return success;
        }

        void SetDefaultThemeValues()
        {
            this.ThemeColors.Name = "Office";
            this.ThemeColors.Dark1 = GetColorFromHex("000000");
            this.ThemeColors.Dark2 = GetColorFromHex("1F497D");
            this.ThemeColors.Light1 = GetColorFromHex("FFFFFF");
            this.ThemeColors.Light2 = GetColorFromHex("EEECE1");
            this.ThemeColors.Accent1 = GetColorFromHex("4F81BD");
            this.ThemeColors.Accent2 = GetColorFromHex("C0504D");
            this.ThemeColors.Accent3 = GetColorFromHex("9BBB59");
            this.ThemeColors.Accent4 = GetColorFromHex("8064A2");
            this.ThemeColors.Accent5 = GetColorFromHex("4BACC6");
            this.ThemeColors.Accent6 = GetColorFromHex("F79646");
            this.ThemeColors.Hyperlink = GetColorFromHex("0000FF");
            this.ThemeColors.FollowedHyperlink = GetColorFromHex("800080");

            this.ThemeFonts.Name = "Office";
            this.ThemeFonts.Minor = new FontFamily("Calibri");
            this.ThemeFonts.Major = new FontFamily("Cambria");
        }

        /// <summary>
        /// Parses the text with the color editor's HexColor and converter, which give the red,
        /// green and blue channels.
        /// </summary>
        public static Color GetColorFromHex(string hexValue)
        {
            Telerik.WinForms.RichTextEditor.ColorEditor.ColorSchemas.HexColor hex = new WinForms.RichTextEditor.ColorEditor.ColorSchemas.HexColor(hexValue);
            Telerik.WinForms.RichTextEditor.ColorEditor.ColorConverter converter = new WinForms.RichTextEditor.ColorEditor.ColorConverter();
            Telerik.WinForms.RichTextEditor.ColorEditor.ColorSchemas.RgbaColor rgb = converter.HexToRgba(hex);

            // Alpha is fixed at 255, so the result is always opaque: "000000" gives opaque black.
            Color newColor = Color.FromArgb(255, Convert.ToByte(rgb.Red), Convert.ToByte(rgb.Green), Convert.ToByte(rgb.Blue));

            return newColor;
        }

        #endregion

        #region ISupportShouldSerialize

        bool ISupportShouldSerialize.ShouldSerialize()
        {
            // Serialization is skipped only when both colors and fonts report default values; the
            // name and the color mapping play no part.
            if (this.ThemeColors.IsDefault && this.ThemeFonts.IsDefault)
            {
                return false;
            }

            return true;
        }

        #endregion
    }
    
}
