/*
 * Fills a caller-supplied Theme from the theme part of a DOCX package: the theme name, the twelve
 * color scheme slots, and the major and minor Latin font families. Import checks the root a:theme
 * element and hands each a:themeElements child to ReadThemeElements, which sends a:clrScheme and
 * a:fontScheme to their own readers. Every reader follows one pattern on the shared Reader cursor:
 * check the start element, return at once if it is empty, then call Read until its own end
 * element. It stops with the cursor on that end element, so the caller's loop resumes from there.
 * Elements that no branch matches are passed over by these loops, and any value the part does not
 * supply keeps what the Theme already held.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    using Telerik.WinForms.RichTextEditor.ColorEditor.ColorSchemas;

    /// <summary>
    /// Represents an importer for the DOCX theme file.
    /// </summary>
    internal class ThemeImporter : DocxPartImporterBase
    {
        /// <summary>
        /// The Theme handed to the constructor; the importer only assigns into it and never creates
        /// one of its own.
        /// </summary>
        readonly Theme theme;

        #region Properties

        /// <summary>
        /// Gets the path of the part that is imported by this instance in relation to the WordProcessingML Package root.
        /// </summary>
        /// <value>the path of the part that is imported by this instance in relation to the WordProcessingML Package root.</value>
        public override string PartPath
        {
            get
            {
                // Fixed path with backslash separators, relative to the package root, so only the
                // part named theme1 is ever read.
                return "word\\theme\\theme1.xml";
            }
        }

        /// <summary>
        /// Gets the theme that is imported by this ThemeImporter.
        /// </summary>
        /// <value>the theme that is imported by this ThemeImporter.</value>
        public Theme Theme
        {
            get
            {
                return this.theme;
            }
        }

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ThemeImporter"/> class.
        /// </summary>
        /// <param name="reader">the reader used for obtaining the theme content.</param>
        /// <param name="theme">the theme that is imported by the ThemeImporter.</param>
        public ThemeImporter(DocxImporter reader, Theme theme)
            : base(reader)
        {
            // Import and its helpers write directly into this instance, through either this field
            // or the Theme property.
            this.theme = theme;
        }

        /// <summary>
        /// Gets the theme part content by importing it in a <see cref="Theme"/>.
        /// </summary>
        public override void Import()
        {
            // Skips the XML declaration, then the following Read moves the cursor to the first
            // node, which must be the a:theme root.
            this.Reader.ReadXmlDeclaration();
            this.Reader.Read();

            this.Reader.EnsureStartElementWithName("a:theme");

            // The theme name is optional; when the attribute is missing, theme.Name keeps its
            // earlier value.
            if (this.Reader.HasAttribute("name"))
            {
                this.theme.Name = this.Reader.GetStringAttribute("name");
            }
            // A self-closing <a:theme/> produces no separate end element, so the loop below would
            // never meet its stop condition and would read past the root.
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            // Runs until the root's end element; if the input ends first, Read returns false and
            // the method exits without error.
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("a:theme"))
                {
                    return;
                }
                // Each a:themeElements found is read, so a later one overwrites any values set by
                // an earlier one.
                if (this.Reader.IsElementWithName("a:themeElements"))
                {
                    this.ReadThemeElements();
                }
            }
        }

        /// <summary>
        /// Expects the cursor on a:themeElements and stops on its end element, which returns
        /// control to the loop in Import.
        /// </summary>
        private void ReadThemeElements()
        {
            this.Reader.EnsureStartElementWithName("a:themeElements");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("a:themeElements"))
                {
                    return;
                }
                // These are two separate if statements rather than else-if; after ReadColorsScheme
                // the cursor is on the a:clrScheme end element, which cannot match the
                // a:fontScheme test.
                if (this.Reader.IsElementWithName("a:clrScheme"))
                {
                    this.ReadColorsScheme();
                }
                if (this.Reader.IsElementWithName("a:fontScheme"))
                {
                    this.ReadFontsScheme();
                }
            }
        }

        /// <summary>
        /// Sets the font scheme name, then fills the major and minor font families from their child
        /// elements.
        /// </summary>
        private void ReadFontsScheme()
        {
            this.Reader.EnsureStartElementWithName("a:fontScheme");
            // Unlike the theme name, this attribute is read without a HasAttribute check.
            string name = this.Reader.GetStringAttribute("name");
            this.Theme.ThemeFonts.Name = name;
            // An empty a:fontScheme sets only the name and leaves both font families unchanged.
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("a:fontScheme"))
                {
                    return;
                }
                if (this.Reader.IsElementWithName("a:majorFont"))
                {
                    this.ReadMajorFont();
                }
                else if (this.Reader.IsElementWithName("a:minorFont"))
                {
                    this.ReadMinorFont();
                }
            }
        }

        /// <summary>
        /// Only the a:latin typeface is used; any other children of a:majorFont are skipped by the
        /// loop until its end element.
        /// </summary>
        private void ReadMajorFont()
        {
            this.Reader.EnsureStartElementWithName("a:majorFont");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("a:majorFont"))
                {
                    return;
                }
                if (this.Reader.IsElementWithName("a:latin"))
                {
                    this.Reader.EnsureStartElementWithName("a:latin");
                    // An a:latin element without a typeface leaves ThemeFonts.Major unchanged, and
                    // when several a:latin elements appear, the last one with a typeface wins.
                    if (this.Reader.HasAttribute("typeface"))
                    {
                        string name = this.Reader.GetStringAttribute("typeface");
                        Theme.ThemeFonts.Major = new FontFamily(name);
                    }
                }
            }
        }

        /// <summary>
        /// Same as ReadMajorFont but for a:minorFont, writing ThemeFonts.Minor; only the a:latin
        /// typeface is taken.
        /// </summary>
        private void ReadMinorFont()
        {
            this.Reader.EnsureStartElementWithName("a:minorFont");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("a:minorFont"))
                {
                    return;
                }
                if (this.Reader.IsElementWithName("a:latin"))
                {
                    this.Reader.EnsureStartElementWithName("a:latin");
                    // A missing typeface leaves ThemeFonts.Minor as it was.
                    if (this.Reader.HasAttribute("typeface"))
                    {
                        string name = this.Reader.GetStringAttribute("typeface");
                        Theme.ThemeFonts.Minor = new FontFamily(name);
                    }
                }
            }
        }

        /// <summary>
        /// Maps each of the twelve slot elements (lt1, lt2, dk1, dk2, accent1 to accent6, hlink,
        /// folHlink) to the matching ThemeColors property. Each branch finds its slot by name, so
        /// the order of the elements in the part does not matter.
        /// </summary>
        private void ReadColorsScheme()
        {
            this.Reader.EnsureStartElementWithName("a:clrScheme");
            // The scheme name is read without a HasAttribute check and assigned before the
            // empty-element test, so even <a:clrScheme/> sets the name.
            string name = this.Reader.GetStringAttribute("name");
            this.Theme.ThemeColors.Name = name;
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("a:clrScheme"))
                {
                    return;
                }
                if (this.Reader.IsElementWithName("a:lt1"))
                {
                    Color? color = this.ReadThemeColor("a:lt1");
                    // A slot whose color cannot be read returns null and keeps its previous
                    // ThemeColors value instead of being cleared.
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Light1 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:lt2"))
                {
                    Color? color = this.ReadThemeColor("a:lt2");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Light2 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:dk1"))
                {
                    Color? color = this.ReadThemeColor("a:dk1");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Dark1 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:dk2"))
                {
                    Color? color = this.ReadThemeColor("a:dk2");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Dark2 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:accent1"))
                {
                    Color? color = this.ReadThemeColor("a:accent1");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Accent1 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:accent2"))
                {
                    Color? color = this.ReadThemeColor("a:accent2");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Accent2 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:accent3"))
                {
                    Color? color = this.ReadThemeColor("a:accent3");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Accent3 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:accent4"))
                {
                    Color? color = this.ReadThemeColor("a:accent4");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Accent4 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:accent5"))
                {
                    Color? color = this.ReadThemeColor("a:accent5");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Accent5 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:accent6"))
                {
                    Color? color = this.ReadThemeColor("a:accent6");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Accent6 = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:hlink"))
                {
                    Color? color = this.ReadThemeColor("a:hlink");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.Hyperlink = color.Value;
                    }
                }
                else if (this.Reader.IsElementWithName("a:folHlink"))
                {
                    Color? color = this.ReadThemeColor("a:folHlink");
                    if (color.HasValue)
                    {
                        this.Theme.ThemeColors.FollowedHyperlink = color.Value;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the color from the slot's child elements, or null when the slot is empty or has
        /// no a:srgbClr, a:scrgbClr, a:sysClr or a:hslClr child. If several such children appear,
        /// each overwrites result and the last one wins. For example, &lt;a:dk1&gt;&lt;a:sysClr
        /// val="windowText" lastClr="000000"/&gt;&lt;/a:dk1&gt; goes to ReadSystemColor and yields
        /// SystemColors.WindowTextColor.
        /// </summary>
        private Color? ReadThemeColor(string elementName)
        {
            Color? result = null;
            this.Reader.EnsureStartElementWithName(elementName);
            if (this.Reader.IsEmptyElement())
            {
                return result;
            }
            while (this.Reader.Read())
            {
                // Breaking here leaves the cursor on the slot's end element, which the loop in
                // ReadColorsScheme relies on.
                if (this.Reader.IsEndElementWithName(elementName))
                {
                    break;
                }
                if (this.Reader.IsElementWithName("a:srgbClr"))
                {
                    result = this.ReadSRGBColor();
                }
                else if (this.Reader.IsElementWithName("a:scrgbClr"))
                {
                    result = this.ReadSCRGBColor();
                }
                else if (this.Reader.IsElementWithName("a:sysClr"))
                {
                    result = this.ReadSystemColor();
                }
                else if (this.Reader.IsElementWithName("a:hslClr"))
                {
                    result = this.ReadHSLColor();
                }
            }

            return result;
        }

        /// <summary>
        /// Reads only the val attribute and does not move the cursor, so any child elements of
        /// a:srgbClr are passed over by the loop in ReadThemeColor. Returns null when val is
        /// missing.
        /// </summary>
        private Color? ReadSRGBColor()
        {
            Color? result = null;
            this.Reader.EnsureStartElementWithName("a:srgbClr");
            if (this.Reader.HasAttribute("val"))
            {
                string color = this.Reader.GetStringAttribute("val");
                // The hex string in val is turned into a Color by the same helper that the system
                // color and HSL readers use.
                result = OpenXmlHelper.ConvertStringToColor(color);
            }

            return result;
        }

        /// <summary>
        /// Requires all three of r, g and b; if any one is missing, the result is null rather than
        /// a color with a default channel.
        /// </summary>
        private Color? ReadSCRGBColor()
        {
            this.Reader.EnsureStartElementWithName("a:scrgbClr");
            if (this.Reader.HasAttribute("r") && this.Reader.HasAttribute("g") && this.Reader.HasAttribute("b"))
            {
                float r = this.Reader.GetFloatAttribute("r");
                float g = this.Reader.GetFloatAttribute("g");
                float b = this.Reader.GetFloatAttribute("b");

                // The float channels go to the helper's scRGB-to-ARGB conversion, and its result
                // becomes the slot color.
                return OpenXmlHelper.ConvertColorFromScRgbToArgb(r, g, b);
            }

            return null;
        }

        /// <summary>
        /// Maps a named system color to the matching SystemColors value. The lastClr attribute is
        /// used only when val is missing or names a color outside this list. For example,
        /// val="windowText" gives WindowTextColor and ignores lastClr, while an unlisted val with
        /// lastClr="F0F0F0" gives the color parsed from "F0F0F0".
        /// </summary>
        private Color? ReadSystemColor()
        {
            Color? result = null;
            this.Reader.EnsureStartElementWithName("a:sysClr");

            if (this.Reader.HasAttribute("val"))
            {
                string colorName = this.Reader.GetStringAttribute("val");
                switch (colorName)
                {
                    case "activeBorder":
                        result = SystemColors.ActiveBorderColor;
                        break;
                    case "activeCaption":
                        result = SystemColors.ActiveCaptionColor;
                        break;
                    case "appWorkspace":
                        result = SystemColors.AppWorkspaceColor;
                        break;
                    // "captionText" maps to the active caption text color, since there is no
                    // separate inactive case for this name.
                    case "captionText":
                        result = SystemColors.ActiveCaptionTextColor;
                        break;
                    case "grayText":
                        result = SystemColors.GrayTextColor;
                        break;
                    case "highlight":
                        result = SystemColors.HighlightColor;
                        break;
                    case "highlightText":
                        result = SystemColors.HighlightTextColor;
                        break;
                    // "background" maps to the desktop color.
                    case "background":
                        result = SystemColors.DesktopColor;
                        break;
                    case "inactiveBorder":
                        result = SystemColors.InactiveBorderColor;
                        break;
                    case "inactiveCaption":
                        result = SystemColors.InactiveCaptionColor;
                        break;
                    case "inactiveCaptionText":
                        result = SystemColors.InactiveCaptionTextColor;
                        break;
                    case "infoText":
                        result = SystemColors.InfoTextColor;
                        break;
                    case "menu":
                        result = SystemColors.MenuColor;
                        break;
                    case "menuText":
                        result = SystemColors.MenuTextColor;
                        break;
                    case "scrollBar":
                        result = SystemColors.ScrollBarColor;
                        break;
                    case "window":
                        result = SystemColors.WindowColor;
                        break;
                    case "windowFrame":
                        result = SystemColors.WindowFrameColor;
                        break;
                    case "windowText":
                        result = SystemColors.WindowTextColor;
                        break;
                }
            }

            // This fallback runs only when no case above matched; if neither val matched nor
            // lastClr exists, the method returns null.
            if (!result.HasValue && this.Reader.HasAttribute("lastClr"))
            {
                string color = this.Reader.GetStringAttribute("lastClr");
                return OpenXmlHelper.ConvertStringToColor(color);
            }

            return result;
        }

        /// <summary>
        /// Requires hue, sat and lum, and returns null if any one is missing.
        /// </summary>
        private Color? ReadHSLColor()
        {
            this.Reader.EnsureStartElementWithName("a:hslClr");
            if (this.Reader.HasAttribute("hue") && this.Reader.HasAttribute("sat") && this.Reader.HasAttribute("lum"))
            {
                double hue = this.Reader.GetDoubleAttribute("hue");
                double sat = this.Reader.GetDoubleAttribute("sat");
                double lum = this.Reader.GetDoubleAttribute("lum");

                // The constructor takes its arguments in the order hue, lum, sat, which differs
                // from the order in which the attributes are read.
                HlsaColor hlsaColor = new HlsaColor(hue, lum, sat);
                Telerik.WinForms.RichTextEditor.ColorEditor.ColorConverter converter = new Telerik.WinForms.RichTextEditor.ColorEditor.ColorConverter();
                // The color is converted to a hex value through the color editor's converter and
                // then parsed by the same helper used for a:srgbClr, so both encodings follow the
                // same string-to-Color path.
                HexColor hexColor = converter.HlsaToHex(hlsaColor);
                return OpenXmlHelper.ConvertStringToColor(hexColor.Value);
            }

            return null;
        }
    }
}
