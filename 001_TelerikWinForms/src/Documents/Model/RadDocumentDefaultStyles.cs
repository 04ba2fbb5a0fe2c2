/*
 * Supplies the fixed names of the built-in styles as static readonly strings and builds the names
 * of numbered variants on demand. Heading and TOC names join a literal prefix and the index. Each
 * table accent name joins a base-name field, the text "-Accent" and the index. None of the
 * builders checks its index, so any int, including zero or a negative number, yields a name. The
 * builders only concatenate strings and never check that a style with the resulting name exists.
 */
namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The names of the built-in styles.
    /// </summary>
    public static class RadDocumentDefaultStyles
    {
        /// <summary>
        /// Each field holds the exact name string. Changing a value changes the name any caller
        /// gets from it, and the accent builders below read their base names from these fields at
        /// call time.
        /// </summary>
        public static readonly string NormalStyleName = "Normal";
        public static readonly string NormalWebStyleName = "NormalWeb";
        public static readonly string HyperlinkStyleName = "Hyperlink";
        public static readonly string CaptionStyleName = "Caption";
        /// <summary>
        /// The value spells "of" in lower case, so any case-sensitive comparison against this name
        /// must use this exact text.
        /// </summary>
        public static readonly string TofStyleName = "TableofFigures";
        public static readonly string DefaultNormalTableStyleName = "TableNormal";
        public static readonly string DefaultTableGridStyleName = "TableGrid";
        /// <summary>
        /// No accent builder in this class uses TableGridLight, TableGrid or TableNormal, so only
        /// these plain names are defined for them.
        /// </summary>
        public static readonly string TableGridLightStyleName = "TableGridLight";
        public static readonly string FootnoteTextStyleName = "FootnoteText";
        public static readonly string FootnoteReferenceStyleName = "FootnoteReference";
        public static readonly string EndnoteTextStyleName = "EndnoteText";
        public static readonly string EndnoteReferenceStyleName = "EndnoteReference";
        public static readonly string CodeBlockStyleName = "CodeBlock";
        public static readonly string CodeBlockLineStyleName = "CodeBlockLine";
        public static readonly string CodeBlockLineAltStyleName = "CodeBlockLineAlt";
        /// <summary>
        /// The stored name and the display text below use the same words, but only the display text
        /// separates them with spaces.
        /// </summary>
        public static readonly string DefaultDocumentStyleName = "DocumentDefaultStyle";
        public static readonly string DefaultDocumentStyleDisplayName = "Document Default Style";
        /// <summary>
        /// The five PlainTable names have no accent builder in this class, so only their plain
        /// names are available here.
        /// </summary>
        public static readonly string PlainTable1StyleName = "PlainTable1";
        public static readonly string PlainTable2StyleName = "PlainTable2";
        public static readonly string PlainTable3StyleName = "PlainTable3";
        public static readonly string PlainTable4StyleName = "PlainTable4";
        public static readonly string PlainTable5StyleName = "PlainTable5";
        /// <summary>
        /// From this field to the end of the list, each name has a matching builder below that
        /// appends "-Accent" and an index to it.
        /// </summary>
        public static readonly string LightShadingStyleName = "LightShading";
        public static readonly string LightListStyleName = "LightList";
        public static readonly string LightGridStyleName = "LightGrid";
        public static readonly string MediumShading1StyleName = "MediumShading1";
        public static readonly string MediumShading2StyleName = "MediumShading2";
        public static readonly string MediumList1StyleName = "MediumList1";
        public static readonly string MediumList2StyleName = "MediumList2";
        public static readonly string MediumGrid1StyleName = "MediumGrid1";
        public static readonly string MediumGrid2StyleName = "MediumGrid2";
        public static readonly string MediumGrid3StyleName = "MediumGrid3";
        public static readonly string DarkListStyleName = "DarkList";
        public static readonly string ColorfulShadingStyleName = "ColorfulShading";
        public static readonly string ColorfulListStyleName = "ColorfulList";
        public static readonly string ColorfulGridStyleName = "ColorfulGrid";
        /// <summary>
        /// GridTable and ListTable names carry their variant word, such as Light, Dark or Colorful,
        /// inside the base name. The accent builders therefore keep that word before the suffix, so
        /// GridTable5Dark with index 1 becomes "GridTable5Dark-Accent1".
        /// </summary>
        public static readonly string GridTable1LightStyleName = "GridTable1Light";
        public static readonly string GridTable2StyleName = "GridTable2";
        public static readonly string GridTable3StyleName = "GridTable3";
        public static readonly string GridTable4StyleName = "GridTable4";
        public static readonly string GridTable5DarkStyleName = "GridTable5Dark";
        public static readonly string GridTable6ColorfulStyleName = "GridTable6Colorful";
        public static readonly string GridTable7ColorfulStyleName = "GridTable7Colorful";
        public static readonly string ListTable1LightStyleName = "ListTable1Light";
        public static readonly string ListTable2StyleName = "ListTable2";
        public static readonly string ListTable3StyleName = "ListTable3";
        public static readonly string ListTable4StyleName = "ListTable4";
        public static readonly string ListTable5DarkStyleName = "ListTable5Dark";
        public static readonly string ListTable6ColorfulStyleName = "ListTable6Colorful";
        public static readonly string ListTable7ColorfulStyleName = "ListTable7Colorful";

        /// <summary>
        /// The index is appended as decimal text with no separator and no range check: 1 gives
        /// "Heading1", 0 gives "Heading0" and -1 gives "Heading-1".
        /// </summary>
        public static string GetHeadingStyleNameByIndex(int index)
        {
            return "Heading" + index;
        }

        /// <summary>
        /// Built the same way as heading names, with the prefix in capitals: index 3 gives "TOC3".
        /// </summary>
        public static string GetTocStyleNameByIndex(int index)
        {
            return "TOC" + index;
        }

        /// <summary>
        /// The base name is read from the field above rather than written as a literal, so accent
        /// names follow any change to it: index 2 gives "LightShading-Accent2".
        /// </summary>
        public static string GetLightShadingAccentStyleNameByIndex(int index)
        {
            return LightShadingStyleName + "-Accent" + index;
        }

        public static string GetLightListAccentStyleNameByIndex(int index)
        {
            return LightListStyleName + "-Accent" + index;
        }

        public static string GetLightGridAccentStyleNameByIndex(int index)
        {
            return LightGridStyleName + "-Accent" + index;
        }

        public static string GetMediumShading1AccentStyleNameByIndex(int index)
        {
            return MediumShading1StyleName + "-Accent" + index;
        }

        public static string GetMediumShading2AccentStyleNameByIndex(int index)
        {
            return MediumShading2StyleName + "-Accent" + index;
        }

        public static string GetMediumList1AccentStyleNameByIndex(int index)
        {
            return MediumList1StyleName + "-Accent" + index;
        }

        public static string GetMediumList2AccentStyleNameByIndex(int index)
        {
            return MediumList2StyleName + "-Accent" + index;
        }

        public static string GetMediumGrid1AccentStyleNameByIndex(int index)
        {
            return MediumGrid1StyleName + "-Accent" + index;
        }

        public static string GetMediumGrid2AccentStyleNameByIndex(int index)
        {
            return MediumGrid2StyleName + "-Accent" + index;
        }

        /// <summary>
        /// The digit in the base name and the index are separate values: index 4 gives
        /// "MediumGrid3-Accent4".
        /// </summary>
        public static string GetMediumGrid3AccentStyleNameByIndex(int index)
        {
            return MediumGrid3StyleName + "-Accent" + index;
        }

        public static string GetDarkListAccentStyleNameByIndex(int index)
        {
            return DarkListStyleName + "-Accent" + index;
        }

        public static string GetColorfulShadingAccentStyleNameByIndex(int index)
        {
            return ColorfulShadingStyleName + "-Accent" + index;
        }

        public static string GetColorfulListAccentStyleNameByIndex(int index)
        {
            return ColorfulListStyleName + "-Accent" + index;
        }

        public static string GetColorfulGridAccentStyleNameByIndex(int index)
        {
            return ColorfulGridStyleName + "-Accent" + index;
        }

        /// <summary>
        /// Index 6 gives "GridTable1Light-Accent6". The suffix goes after the variant word, not
        /// between the table number and that word.
        /// </summary>
        public static string GetGridTable1LightAccentStyleNameByIndex(int index)
        {
            return GridTable1LightStyleName + "-Accent" + index;
        }

        public static string GetGridTable2AccentStyleNameByIndex(int index)
        {
            return GridTable2StyleName + "-Accent" + index;
        }

        public static string GetGridTable3AccentStyleNameByIndex(int index)
        {
            return GridTable3StyleName + "-Accent" + index;
        }

        public static string GetGridTable4AccentStyleNameByIndex(int index)
        {
            return GridTable4StyleName + "-Accent" + index;
        }

        public static string GetGridTable5DarkAccentStyleNameByIndex(int index)
        {
            return GridTable5DarkStyleName + "-Accent" + index;
        }

        public static string GetGridTable6ColorfulAccentStyleNameByIndex(int index)
        {
            return GridTable6ColorfulStyleName + "-Accent" + index;
        }

        public static string GetGridTable7ColorfulAccentStyleNameByIndex(int index)
        {
            return GridTable7ColorfulStyleName + "-Accent" + index;
        }

        public static string GetListTable1LightAccentStyleNameByIndex(int index)
        {
            return ListTable1LightStyleName + "-Accent" + index;
        }

        public static string GetListTable2AccentStyleNameByIndex(int index)
        {
            return ListTable2StyleName + "-Accent" + index;
        }

        public static string GetListTable3AccentStyleNameByIndex(int index)
        {
            return ListTable3StyleName + "-Accent" + index;
        }

        public static string GetListTable4AccentStyleNameByIndex(int index)
        {
            return ListTable4StyleName + "-Accent" + index;
        }

        public static string GetListTable5DarkAccentStyleNameByIndex(int index)
        {
            return ListTable5DarkStyleName + "-Accent" + index;
        }

        public static string GetListTable6ColorfulAccentStyleNameByIndex(int index)
        {
            return ListTable6ColorfulStyleName + "-Accent" + index;
        }

        /// <summary>
        /// As with every accent builder, a negative index is not rejected: -1 gives
        /// "ListTable7Colorful-Accent-1".
        /// </summary>
        public static string GetListTable7ColorfulAccentStyleNameByIndex(int index)
        {
            return ListTable7ColorfulStyleName + "-Accent" + index;
        }
    }
}
