/*
 * Builds every style from a handful of private factories, each fixing one kind of style:
 * paragraph, character, heading, table-of-contents level, note text, note reference, code line,
 * plain grid table and accented table family. The internal builder methods below them only choose
 * arguments and delegate: a name, a point size, a level, a family string or an accent index. As a
 * result, the look of a whole group of styles is set in one place. Each call creates a new
 * StyleDefinition. Styles refer to each other only by name, through BasedOnName and NextStyleName,
 * mostly to Normal, Normal Table and Code Block, so the RadDocumentDefaultStyles constants decide
 * which style a builder inherits from.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Builds the built-in styles: Normal, headings, table of contents levels, captions, notes, code blocks, the
    /// hyperlink character style and the table styles. A table style family draws its borders (and, for the darker
    /// families, its shading) in the family's accent colour; "Accent0" is the neutral dark grey variant.
    /// </summary>
    internal static class BuiltInStylesGenerator
    {
        /// <summary>
        /// Palette read through Accent. Index 0 is the dark grey used by every unsuffixed table
        /// style and by PlainTable2 to PlainTable5. Indices 1 to 6 back the -Accent1 to -Accent6
        /// variants, and entry 1 also colours headings 2 to 9 and the caption. Every entry has
        /// alpha 255. The array holds exactly seven colours, and every accent argument passed in
        /// this class lies between 0 and 6. The field is readonly but the array elements are not,
        /// so writing into it would recolour every style built afterwards.
        /// </summary>
        private static readonly Color[] AccentColors =
        {
            Color.FromArgb(255, 64, 64, 64),
            Color.FromArgb(255, 79, 129, 189),
            Color.FromArgb(255, 192, 80, 77),
            Color.FromArgb(255, 155, 187, 89),
            Color.FromArgb(255, 128, 100, 162),
            Color.FromArgb(255, 75, 172, 198),
            Color.FromArgb(255, 247, 150, 70),
        };

        /// <summary>
        /// Plain array lookup with no clamping or fallback. An index below 0 or above 6 throws
        /// IndexOutOfRangeException instead of returning a default colour.
        /// </summary>
        private static Color Accent(int index)
        {
            return AccentColors[index];
        }

        /// <summary>
        /// Base factory for every paragraph style in this class. A null basedOn leaves BasedOnName
        /// as the StyleDefinition constructor set it. Only NormalStyle passes null, so Normal is
        /// the root of the paragraph chain, and every other caller passes a name, usually Normal or
        /// Code Block. NextStyleName is set to Normal on every paragraph style built here,
        /// including Normal itself, so no style in this class names any other successor.
        /// </summary>
        private static StyleDefinition Paragraph(string name, string displayName, string basedOn)
        {
            StyleDefinition style = new StyleDefinition(name, StyleType.Paragraph);
            style.DisplayName = displayName;
            if (basedOn != null)
            {
                style.BasedOnName = basedOn;
            }

            style.NextStyleName = RadDocumentDefaultStyles.NormalStyleName;
            return style;
        }

        /// <summary>
        /// Character styles get only a name, a display name and the Character type. Unlike
        /// Paragraph, this factory sets neither a base style nor a next style, so Hyperlink and
        /// both note reference styles have no BasedOnName set here.
        /// </summary>
        private static StyleDefinition Character(string name, string displayName)
        {
            StyleDefinition style = new StyleDefinition(name, StyleType.Character);
            style.DisplayName = displayName;
            return style;
        }

        /// <summary>
        /// Shared shape of the nine heading styles, all based on Normal and named through
        /// GetHeadingStyleNameByIndex with the same level, while the display name is "heading "
        /// plus the level, for example "heading 4". pointSize is given in points and converted with
        /// Unit.PointToDip before it is stored, as are both spacings. Space after is zero and
        /// KeepLines is on for every level. Only the size, the bold flag, the colour and the space
        /// before vary.
        /// </summary>
        private static StyleDefinition Heading(int level, double pointSize, bool bold)
        {
            StyleDefinition style = Paragraph(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(level), "heading " + level, RadDocumentDefaultStyles.NormalStyleName);
            style.SpanProperties.FontSize = Unit.PointToDip(pointSize);
            style.SpanProperties.FontWeight = bold ? FontWeights.Bold : FontWeights.Normal;
            // Only level 1 takes the separate blue (54,95,145). Every other level value falls to
            // the false arm and gets Accent(1), so levels 2 to 9 share one colour.
            style.SpanProperties.ForeColor = level == 1 ? Color.FromArgb(255, 54, 95, 145) : Accent(1);
            // Level 1 gets 24 pt before it and every other level gets 10 pt; the point value is
            // picked first and converted afterwards.
            style.ParagraphProperties.SpacingBefore = Unit.PointToDip(level == 1 ? 24 : 10);
            style.ParagraphProperties.SpacingAfter = 0;
            style.ParagraphProperties.KeepLines = true;
            // The outline level copies the level argument one to one, so Heading 3 carries outline
            // level 3.
            style.ParagraphProperties.OutlineLevel = level;
            return style;
        }

        /// <summary>
        /// Table-of-contents level style based on Normal, named through GetTocStyleNameByIndex with
        /// the display name "toc " plus the level. The level sets the left indent and nothing else
        /// differs between levels: each one also gets 5 pt of space after.
        /// </summary>
        private static StyleDefinition Toc(int level)
        {
            StyleDefinition style = Paragraph(RadDocumentDefaultStyles.GetTocStyleNameByIndex(level), "toc " + level, RadDocumentDefaultStyles.NormalStyleName);
            // The indent grows by 11 pt per level starting from zero, with (level - 1) worked out
            // as an integer before conversion. Worked values: toc 1 gets 0 pt, toc 2 gets 11 pt,
            // toc 5 gets 44 pt and toc 9 gets 8 × 11 = 88 pt. A level below 1 would give a
            // negative indent, but the builders pass only 1 to 9.
            style.ParagraphProperties.LeftIndent = Unit.PointToDip(11 * (level - 1));
            style.ParagraphProperties.SpacingAfter = Unit.PointToDip(5);
            return style;
        }

        /// <summary>
        /// Body text for footnotes and endnotes: based on Normal, 10 pt, no space after and single
        /// line spacing. Both note kinds go through this one factory and differ only in name and
        /// display name, so a change here changes footnotes and endnotes together.
        /// </summary>
        private static StyleDefinition NoteText(string name, string displayName)
        {
            StyleDefinition style = Paragraph(name, displayName, RadDocumentDefaultStyles.NormalStyleName);
            style.SpanProperties.FontSize = Unit.PointToDip(10);
            style.ParagraphProperties.SpacingAfter = 0;
            style.ParagraphProperties.LineSpacing = 1;
            return style;
        }

        /// <summary>
        /// Reference marks for footnotes and endnotes: a character style whose only setting is a
        /// superscript baseline. Like NoteText, it serves both note kinds, with only the names
        /// telling them apart.
        /// </summary>
        private static StyleDefinition NoteReference(string name, string displayName)
        {
            StyleDefinition style = Character(name, displayName);
            style.SpanProperties.BaselineAlignment = BaselineAlignment.Superscript;
            return style;
        }

        /// <summary>
        /// Code block styles: Consolas at 10 pt, no space after and single line spacing. The
        /// alternate flag adds a light grey (242,242,242) paragraph background, and only Code Block
        /// Line Alt passes true. The three code styles form a chain: Code Block is based on Normal,
        /// and both line styles are based on Code Block. Each one still sets the font, size and
        /// spacing itself rather than relying on Code Block for them.
        /// </summary>
        private static StyleDefinition Code(string name, string displayName, string basedOn, bool alternate)
        {
            StyleDefinition style = Paragraph(name, displayName, basedOn);
            // A new FontFamily is created on every call, so the three code styles never share one
            // instance.
            style.SpanProperties.FontFamily = new FontFamily("Consolas");
            style.SpanProperties.FontSize = Unit.PointToDip(10);
            style.ParagraphProperties.SpacingAfter = 0;
            style.ParagraphProperties.LineSpacing = 1;
            // When alternate is false, no background is assigned at all; the property is left as
            // the constructor set it rather than cleared.
            if (alternate)
            {
                style.ParagraphProperties.Background = Color.FromArgb(255, 242, 242, 242);
            }

            return style;
        }

        /// <summary>
        /// Plain grid table style based on Normal Table, with one uniform border of width 1 and
        /// single line in the given colour. Unlike TableFamily, it sets no background and no cell
        /// padding of its own. It is used for Table Grid in black and for Table Grid Light in grey
        /// (191,191,191).
        /// </summary>
        private static StyleDefinition Grid(string name, string displayName, Color color)
        {
            StyleDefinition style = new StyleDefinition(name, StyleType.Table);
            style.DisplayName = displayName;
            style.BasedOnName = RadDocumentDefaultStyles.DefaultNormalTableStyleName;
            // The single-argument TableBorders form is the same one TableFamily uses for its Grid
            // branch and for PlainTable1.
            style.TableProperties.Borders = new TableBorders(new Border(1, BorderStyle.Single, color));
            return style;
        }

        /// <summary>
        /// A table style of a family: grids have every line, lists only the outer and row lines, shadings only the
        /// top and bottom lines; the dark and colourful families shade the whole table lightly in the accent colour.
        /// </summary>
        private static StyleDefinition TableFamily(string name, string family, int accent)
        {
            // The accent is looked up first, so an index outside 0 to 6 throws before any
            // StyleDefinition is created.
            Color color = Accent(accent);
            StyleDefinition style = new StyleDefinition(name, StyleType.Table);
            // The display name is the style name with every hyphen turned into a space. A name
            // ending in "-Accent3" shows as ending in " Accent3", and any hyphen inside the base
            // name taken from RadDocumentDefaultStyles is replaced as well.
            style.DisplayName = name.Replace("-", " ");
            style.BasedOnName = RadDocumentDefaultStyles.DefaultNormalTableStyleName;
            // line and none are built once and passed to several border slots in the calls below.
            Border line = new Border(1, BorderStyle.Single, color);
            // The none border still carries the accent colour but has width 0 and style None.
            Border none = new Border(0, BorderStyle.None, color);
            // The border shape is chosen from the family string, not from the style name, and the
            // first test that matches wins. Grid is tested before List, so a family containing
            // both would get every line. Traced over the builders, ColorfulGrid, GridTable1Light
            // to GridTable7Colorful, LightGrid and MediumGrid1 to 3 take this branch.
            // ColorfulList, DarkList, LightList, ListTable1Light to ListTable7Colorful and
            // MediumList1 and 2 take the List branch.
            if (family.Contains("Grid"))
            {
                style.TableProperties.Borders = new TableBorders(line);
            }
            else if (family.Contains("List"))
            {
                // Six border slots are filled: the first five get the accent line and the sixth
                // gets none.
                style.TableProperties.Borders = new TableBorders(line, line, line, line, line, none);
            }
            else if (family.StartsWith("PlainTable"))
            {
                // PlainTable1 ignores the accent and gets a uniform grey (191,191,191) border, the
                // same grey as Table Grid Light. PlainTable2 to 5 get the same none/line pattern
                // as the final branch, drawn in Accent(0) because their builders pass 0.
                style.TableProperties.Borders = family == "PlainTable1" ? new TableBorders(new Border(1, BorderStyle.Single, Color.FromArgb(255, 191, 191, 191))) : new TableBorders(none, line, none, line, none, none);
            }
            else
            {
                // ColorfulShading, LightShading and MediumShading1 and 2 land here. So does any
                // family string that matches none of the earlier tests, which means an
                // unrecognised family still gets this border pattern instead of being left without
                // borders.
                style.TableProperties.Borders = new TableBorders(none, line, none, line, none, none);
            }

            // A background is added when the family contains Dark or Colorful or starts with
            // Medium; the tests are independent of the border branch above. Traced over the
            // builders, this shades ColorfulGrid, ColorfulList, ColorfulShading, DarkList,
            // GridTable5Dark, GridTable6Colorful, GridTable7Colorful, ListTable5Dark,
            // ListTable6Colorful and ListTable7Colorful, plus every MediumGrid, MediumList and
            // MediumShading family. GridTable1Light to GridTable4, ListTable1Light to ListTable4,
            // LightGrid, LightList, LightShading and PlainTable1 to 5 get no background from this
            // method.
            if (family.Contains("Dark") || family.Contains("Colorful") || family.StartsWith("Medium") || family.StartsWith("DarkList"))
            {
                // The accent is rebuilt with alpha forced to 255 and then blended with white
                // through BlendWith at weight 0.8, which decides the exact mix. Each accent
                // variant gets its own tint, and the unsuffixed variants get a tint of the dark
                // grey.
                style.TableProperties.Background = Color.FromArgb(255, color.R, color.G, color.B).BlendWith(Colors.White, 0.8f);
            }

            // Every family style gets the same cell padding as Normal Table, whichever branch it
            // took. Grid does not set this value.
            style.TableProperties.CellPadding = DocumentDefaultSettings.NORMAL_CELL_PADDING;
            return style;
        }

        /// <summary>
        /// Caption paragraph style based on Normal: bold, 9 pt, Accent(1) colour and 10 pt after.
        /// Each builder from here down has the same shape, taking a StyleType and returning a newly
        /// built StyleDefinition, which is either made directly or obtained from one of the
        /// factories above.
        /// </summary>
        internal static StyleDefinition CaptionStyle(StyleType type)
        {
            StyleDefinition style = Paragraph(RadDocumentDefaultStyles.CaptionStyleName, "Caption", RadDocumentDefaultStyles.NormalStyleName);
            style.SpanProperties.FontWeight = FontWeights.Bold;
            style.SpanProperties.FontSize = Unit.PointToDip(9);
            style.SpanProperties.ForeColor = Accent(1);
            style.ParagraphProperties.SpacingAfter = Unit.PointToDip(10);
            return style;
        }

        /// <summary>
        /// The only Code call that passes alternate as true, so this is the one code style with the
        /// grey background. It is based on Code Block.
        /// </summary>
        internal static StyleDefinition CodeBlockLineAltStyle(StyleType type)
        {
            return Code(RadDocumentDefaultStyles.CodeBlockLineAltStyleName, "Code Block Line Alt", RadDocumentDefaultStyles.CodeBlockStyleName, true);
        }

        /// <summary>
        /// Plain code line based on Code Block, with the same font and spacing as the alternate
        /// line but no background.
        /// </summary>
        internal static StyleDefinition CodeBlockLineStyle(StyleType type)
        {
            return Code(RadDocumentDefaultStyles.CodeBlockLineStyleName, "Code Block Line", RadDocumentDefaultStyles.CodeBlockStyleName, false);
        }

        /// <summary>
        /// Parent of both code line styles, itself based on Normal, with no background.
        /// </summary>
        internal static StyleDefinition CodeBlockStyle(StyleType type)
        {
            return Code(RadDocumentDefaultStyles.CodeBlockStyleName, "Code Block", RadDocumentDefaultStyles.NormalStyleName, false);
        }

        /// <summary>
        /// ColorfulGrid with accents 1 to 6. Each builder appends "-AccentN" to the base name and
        /// passes the same N as the palette index, so the name suffix and the colour match. The
        /// family takes the Grid branch in TableFamily and, because it contains Colorful, a tinted
        /// background.
        /// </summary>
        internal static StyleDefinition ColorfulGridAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulGridStyleName + "-Accent1", "ColorfulGrid", 1);
        }

        internal static StyleDefinition ColorfulGridAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulGridStyleName + "-Accent2", "ColorfulGrid", 2);
        }

        internal static StyleDefinition ColorfulGridAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulGridStyleName + "-Accent3", "ColorfulGrid", 3);
        }

        internal static StyleDefinition ColorfulGridAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulGridStyleName + "-Accent4", "ColorfulGrid", 4);
        }

        internal static StyleDefinition ColorfulGridAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulGridStyleName + "-Accent5", "ColorfulGrid", 5);
        }

        internal static StyleDefinition ColorfulGridAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulGridStyleName + "-Accent6", "ColorfulGrid", 6);
        }

        /// <summary>
        /// Unsuffixed ColorfulGrid uses palette index 0, the dark grey, with the same border and
        /// shading rules as its accented variants.
        /// </summary>
        internal static StyleDefinition ColorfulGridStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulGridStyleName, "ColorfulGrid", 0);
        }

        /// <summary>
        /// ColorfulList takes the List branch, so the first five slots get a line and the sixth
        /// gets none. It is shaded because the family contains Colorful.
        /// </summary>
        internal static StyleDefinition ColorfulListAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulListStyleName + "-Accent1", "ColorfulList", 1);
        }

        internal static StyleDefinition ColorfulListAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulListStyleName + "-Accent2", "ColorfulList", 2);
        }

        internal static StyleDefinition ColorfulListAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulListStyleName + "-Accent3", "ColorfulList", 3);
        }

        internal static StyleDefinition ColorfulListAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulListStyleName + "-Accent4", "ColorfulList", 4);
        }

        internal static StyleDefinition ColorfulListAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulListStyleName + "-Accent5", "ColorfulList", 5);
        }

        internal static StyleDefinition ColorfulListAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulListStyleName + "-Accent6", "ColorfulList", 6);
        }

        /// <summary>
        /// Unsuffixed ColorfulList: List borders and a tint, both in the dark grey at index 0.
        /// </summary>
        internal static StyleDefinition ColorfulListStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulListStyleName, "ColorfulList", 0);
        }

        /// <summary>
        /// ColorfulShading matches none of Grid, List or PlainTable, so it falls through to the
        /// final border pattern. It is still shaded, because the family contains Colorful.
        /// </summary>
        internal static StyleDefinition ColorfulShadingAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulShadingStyleName + "-Accent1", "ColorfulShading", 1);
        }

        internal static StyleDefinition ColorfulShadingAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulShadingStyleName + "-Accent2", "ColorfulShading", 2);
        }

        internal static StyleDefinition ColorfulShadingAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulShadingStyleName + "-Accent3", "ColorfulShading", 3);
        }

        internal static StyleDefinition ColorfulShadingAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulShadingStyleName + "-Accent4", "ColorfulShading", 4);
        }

        internal static StyleDefinition ColorfulShadingAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulShadingStyleName + "-Accent5", "ColorfulShading", 5);
        }

        internal static StyleDefinition ColorfulShadingAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulShadingStyleName + "-Accent6", "ColorfulShading", 6);
        }

        /// <summary>
        /// Unsuffixed ColorfulShading: final border pattern and a tint, both in the dark grey at
        /// index 0.
        /// </summary>
        internal static StyleDefinition ColorfulShadingStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ColorfulShadingStyleName, "ColorfulShading", 0);
        }

        /// <summary>
        /// DarkList takes the List branch and is shaded, because the family contains Dark. For the
        /// same accent, its output differs from ColorfulList only in name and display name.
        /// </summary>
        internal static StyleDefinition DarkListAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.DarkListStyleName + "-Accent1", "DarkList", 1);
        }

        internal static StyleDefinition DarkListAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.DarkListStyleName + "-Accent2", "DarkList", 2);
        }

        internal static StyleDefinition DarkListAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.DarkListStyleName + "-Accent3", "DarkList", 3);
        }

        internal static StyleDefinition DarkListAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.DarkListStyleName + "-Accent4", "DarkList", 4);
        }

        internal static StyleDefinition DarkListAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.DarkListStyleName + "-Accent5", "DarkList", 5);
        }

        internal static StyleDefinition DarkListAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.DarkListStyleName + "-Accent6", "DarkList", 6);
        }

        /// <summary>
        /// Unsuffixed DarkList in the dark grey at index 0.
        /// </summary>
        internal static StyleDefinition DarkListStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.DarkListStyleName, "DarkList", 0);
        }

        /// <summary>
        /// The endnote and footnote styles are built by the same two factories and differ only in
        /// the name constant and the display name passed in.
        /// </summary>
        internal static StyleDefinition EndnoteReferenceStyle(StyleType type)
        {
            return NoteReference(RadDocumentDefaultStyles.EndnoteReferenceStyleName, "Endnote Reference");
        }

        /// <summary>
        /// Endnote body text: 10 pt, single spacing, based on Normal.
        /// </summary>
        internal static StyleDefinition EndnoteTextStyle(StyleType type)
        {
            return NoteText(RadDocumentDefaultStyles.EndnoteTextStyleName, "Endnote Text");
        }

        /// <summary>
        /// Footnote reference: a superscript character style with no other setting.
        /// </summary>
        internal static StyleDefinition FootnoteReferenceStyle(StyleType type)
        {
            return NoteReference(RadDocumentDefaultStyles.FootnoteReferenceStyleName, "Footnote Reference");
        }

        /// <summary>
        /// Footnote body text, identical in formatting to Endnote Text.
        /// </summary>
        internal static StyleDefinition FootnoteTextStyle(StyleType type)
        {
            return NoteText(RadDocumentDefaultStyles.FootnoteTextStyleName, "Footnote Text");
        }

        /// <summary>
        /// Table-of-contents levels 1 to 9. Each builder is a direct call to Toc, and the level
        /// sets both the indent and the "toc N" display name. toc 1 starts flush at 0 pt.
        /// </summary>
        internal static StyleDefinition GetToc1Style(StyleType type)
        {
            return Toc(1);
        }

        internal static StyleDefinition GetToc2Style(StyleType type)
        {
            return Toc(2);
        }

        internal static StyleDefinition GetToc3Style(StyleType type)
        {
            return Toc(3);
        }

        internal static StyleDefinition GetToc4Style(StyleType type)
        {
            return Toc(4);
        }

        /// <summary>
        /// toc 5 sits 4 × 11 = 44 pt in.
        /// </summary>
        internal static StyleDefinition GetToc5Style(StyleType type)
        {
            return Toc(5);
        }

        internal static StyleDefinition GetToc6Style(StyleType type)
        {
            return Toc(6);
        }

        internal static StyleDefinition GetToc7Style(StyleType type)
        {
            return Toc(7);
        }

        internal static StyleDefinition GetToc8Style(StyleType type)
        {
            return Toc(8);
        }

        /// <summary>
        /// toc 9 is the deepest level, at 8 × 11 = 88 pt.
        /// </summary>
        internal static StyleDefinition GetToc9Style(StyleType type)
        {
            return Toc(9);
        }

        /// <summary>
        /// GridTable1Light takes the Grid branch. It contains neither Dark nor Colorful and does
        /// not start with Medium, so it gets no background.
        /// </summary>
        internal static StyleDefinition GridTable1LightAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable1LightStyleName + "-Accent1", "GridTable1Light", 1);
        }

        internal static StyleDefinition GridTable1LightAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable1LightStyleName + "-Accent2", "GridTable1Light", 2);
        }

        internal static StyleDefinition GridTable1LightAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable1LightStyleName + "-Accent3", "GridTable1Light", 3);
        }

        internal static StyleDefinition GridTable1LightAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable1LightStyleName + "-Accent4", "GridTable1Light", 4);
        }

        internal static StyleDefinition GridTable1LightAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable1LightStyleName + "-Accent5", "GridTable1Light", 5);
        }

        internal static StyleDefinition GridTable1LightAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable1LightStyleName + "-Accent6", "GridTable1Light", 6);
        }

        /// <summary>
        /// Unsuffixed GridTable1Light: uniform dark grey border and no background.
        /// </summary>
        internal static StyleDefinition GridTable1LightStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable1LightStyleName, "GridTable1Light", 0);
        }

        /// <summary>
        /// GridTable2 follows the same path as GridTable1Light: Grid branch and no background.
        /// Nothing in TableFamily tells them apart, so for the same accent only the name differs.
        /// </summary>
        internal static StyleDefinition GridTable2Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable2StyleName + "-Accent1", "GridTable2", 1);
        }

        internal static StyleDefinition GridTable2Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable2StyleName + "-Accent2", "GridTable2", 2);
        }

        internal static StyleDefinition GridTable2Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable2StyleName + "-Accent3", "GridTable2", 3);
        }

        internal static StyleDefinition GridTable2Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable2StyleName + "-Accent4", "GridTable2", 4);
        }

        internal static StyleDefinition GridTable2Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable2StyleName + "-Accent5", "GridTable2", 5);
        }

        internal static StyleDefinition GridTable2Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable2StyleName + "-Accent6", "GridTable2", 6);
        }

        internal static StyleDefinition GridTable2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable2StyleName, "GridTable2", 0);
        }

        /// <summary>
        /// GridTable3 also matches GridTable1Light in output for the same accent, apart from its
        /// name.
        /// </summary>
        internal static StyleDefinition GridTable3Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable3StyleName + "-Accent1", "GridTable3", 1);
        }

        internal static StyleDefinition GridTable3Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable3StyleName + "-Accent2", "GridTable3", 2);
        }

        internal static StyleDefinition GridTable3Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable3StyleName + "-Accent3", "GridTable3", 3);
        }

        internal static StyleDefinition GridTable3Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable3StyleName + "-Accent4", "GridTable3", 4);
        }

        internal static StyleDefinition GridTable3Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable3StyleName + "-Accent5", "GridTable3", 5);
        }

        internal static StyleDefinition GridTable3Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable3StyleName + "-Accent6", "GridTable3", 6);
        }

        internal static StyleDefinition GridTable3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable3StyleName, "GridTable3", 0);
        }

        /// <summary>
        /// GridTable4: Grid branch and no background, the same as GridTable1 to 3.
        /// </summary>
        internal static StyleDefinition GridTable4Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable4StyleName + "-Accent1", "GridTable4", 1);
        }

        internal static StyleDefinition GridTable4Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable4StyleName + "-Accent2", "GridTable4", 2);
        }

        internal static StyleDefinition GridTable4Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable4StyleName + "-Accent3", "GridTable4", 3);
        }

        internal static StyleDefinition GridTable4Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable4StyleName + "-Accent4", "GridTable4", 4);
        }

        internal static StyleDefinition GridTable4Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable4StyleName + "-Accent5", "GridTable4", 5);
        }

        internal static StyleDefinition GridTable4Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable4StyleName + "-Accent6", "GridTable4", 6);
        }

        internal static StyleDefinition GridTable4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable4StyleName, "GridTable4", 0);
        }

        /// <summary>
        /// GridTable5Dark takes the Grid branch and, because the family contains Dark, gets the
        /// accent tint as well.
        /// </summary>
        internal static StyleDefinition GridTable5DarkAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable5DarkStyleName + "-Accent1", "GridTable5Dark", 1);
        }

        internal static StyleDefinition GridTable5DarkAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable5DarkStyleName + "-Accent2", "GridTable5Dark", 2);
        }

        internal static StyleDefinition GridTable5DarkAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable5DarkStyleName + "-Accent3", "GridTable5Dark", 3);
        }

        internal static StyleDefinition GridTable5DarkAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable5DarkStyleName + "-Accent4", "GridTable5Dark", 4);
        }

        internal static StyleDefinition GridTable5DarkAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable5DarkStyleName + "-Accent5", "GridTable5Dark", 5);
        }

        internal static StyleDefinition GridTable5DarkAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable5DarkStyleName + "-Accent6", "GridTable5Dark", 6);
        }

        internal static StyleDefinition GridTable5DarkStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable5DarkStyleName, "GridTable5Dark", 0);
        }

        /// <summary>
        /// GridTable6Colorful: Grid branch and shaded, because the family contains Colorful.
        /// </summary>
        internal static StyleDefinition GridTable6ColorfulAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable6ColorfulStyleName + "-Accent1", "GridTable6Colorful", 1);
        }

        internal static StyleDefinition GridTable6ColorfulAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable6ColorfulStyleName + "-Accent2", "GridTable6Colorful", 2);
        }

        internal static StyleDefinition GridTable6ColorfulAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable6ColorfulStyleName + "-Accent3", "GridTable6Colorful", 3);
        }

        internal static StyleDefinition GridTable6ColorfulAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable6ColorfulStyleName + "-Accent4", "GridTable6Colorful", 4);
        }

        internal static StyleDefinition GridTable6ColorfulAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable6ColorfulStyleName + "-Accent5", "GridTable6Colorful", 5);
        }

        internal static StyleDefinition GridTable6ColorfulAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable6ColorfulStyleName + "-Accent6", "GridTable6Colorful", 6);
        }

        internal static StyleDefinition GridTable6ColorfulStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable6ColorfulStyleName, "GridTable6Colorful", 0);
        }

        /// <summary>
        /// GridTable7Colorful: Grid branch and shaded. For the same accent, its borders and tint
        /// are identical to GridTable6Colorful, since both family strings pass the same tests.
        /// </summary>
        internal static StyleDefinition GridTable7ColorfulAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable7ColorfulStyleName + "-Accent1", "GridTable7Colorful", 1);
        }

        internal static StyleDefinition GridTable7ColorfulAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable7ColorfulStyleName + "-Accent2", "GridTable7Colorful", 2);
        }

        internal static StyleDefinition GridTable7ColorfulAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable7ColorfulStyleName + "-Accent3", "GridTable7Colorful", 3);
        }

        internal static StyleDefinition GridTable7ColorfulAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable7ColorfulStyleName + "-Accent4", "GridTable7Colorful", 4);
        }

        internal static StyleDefinition GridTable7ColorfulAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable7ColorfulStyleName + "-Accent5", "GridTable7Colorful", 5);
        }

        internal static StyleDefinition GridTable7ColorfulAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable7ColorfulStyleName + "-Accent6", "GridTable7Colorful", 6);
        }

        /// <summary>
        /// Unsuffixed GridTable7Colorful: uniform border and tint, both in the dark grey at index
        /// 0.
        /// </summary>
        internal static StyleDefinition GridTable7ColorfulStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.GridTable7ColorfulStyleName, "GridTable7Colorful", 0);
        }

        /// <summary>
        /// Heading 1 is 14 pt and bold. It is the only level that gets 24 pt before and the
        /// separate blue, both chosen inside Heading by testing level == 1.
        /// </summary>
        internal static StyleDefinition Heading1Style(StyleType type)
        {
            return Heading(1, 14, true);
        }

        /// <summary>
        /// Heading 2 is 13 pt and bold, in Accent(1), with 10 pt before.
        /// </summary>
        internal static StyleDefinition Heading2Style(StyleType type)
        {
            return Heading(2, 13, true);
        }

        /// <summary>
        /// From Heading 3 on, the size stays at 11 pt. Levels 3 and 4 are still bold.
        /// </summary>
        internal static StyleDefinition Heading3Style(StyleType type)
        {
            return Heading(3, 11, true);
        }

        internal static StyleDefinition Heading4Style(StyleType type)
        {
            return Heading(4, 11, true);
        }

        /// <summary>
        /// From Heading 5 on, the bold flag is false, so levels 5 to 9 are 11 pt regular in
        /// Accent(1) and differ only in level and outline level.
        /// </summary>
        internal static StyleDefinition Heading5Style(StyleType type)
        {
            return Heading(5, 11, false);
        }

        internal static StyleDefinition Heading6Style(StyleType type)
        {
            return Heading(6, 11, false);
        }

        internal static StyleDefinition Heading7Style(StyleType type)
        {
            return Heading(7, 11, false);
        }

        internal static StyleDefinition Heading8Style(StyleType type)
        {
            return Heading(8, 11, false);
        }

        /// <summary>
        /// Heading 9 is the deepest heading, with outline level 9.
        /// </summary>
        internal static StyleDefinition Heading9Style(StyleType type)
        {
            return Heading(9, 11, false);
        }

        /// <summary>
        /// Hyperlink character style: pure blue (0,0,255) text with a single-line underline, and no
        /// base or next style set.
        /// </summary>
        internal static StyleDefinition HyperlinkStyle(StyleType type)
        {
            StyleDefinition style = Character(RadDocumentDefaultStyles.HyperlinkStyleName, "Hyperlink");
            style.SpanProperties.ForeColor = Color.FromArgb(255, 0, 0, 255);
            style.SpanProperties.UnderlineDecoration = UnderlineTypes.Line;
            return style;
        }

        /// <summary>
        /// LightGrid takes the Grid branch and gets no background, because the family contains
        /// neither Dark nor Colorful and does not start with Medium.
        /// </summary>
        internal static StyleDefinition LightGridAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightGridStyleName + "-Accent1", "LightGrid", 1);
        }

        internal static StyleDefinition LightGridAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightGridStyleName + "-Accent2", "LightGrid", 2);
        }

        internal static StyleDefinition LightGridAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightGridStyleName + "-Accent3", "LightGrid", 3);
        }

        internal static StyleDefinition LightGridAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightGridStyleName + "-Accent4", "LightGrid", 4);
        }

        internal static StyleDefinition LightGridAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightGridStyleName + "-Accent5", "LightGrid", 5);
        }

        internal static StyleDefinition LightGridAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightGridStyleName + "-Accent6", "LightGrid", 6);
        }

        /// <summary>
        /// Unsuffixed LightGrid: uniform dark grey border only.
        /// </summary>
        internal static StyleDefinition LightGridStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightGridStyleName, "LightGrid", 0);
        }

        /// <summary>
        /// LightList takes the List branch and gets no background.
        /// </summary>
        internal static StyleDefinition LightListAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightListStyleName + "-Accent1", "LightList", 1);
        }

        internal static StyleDefinition LightListAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightListStyleName + "-Accent2", "LightList", 2);
        }

        internal static StyleDefinition LightListAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightListStyleName + "-Accent3", "LightList", 3);
        }

        internal static StyleDefinition LightListAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightListStyleName + "-Accent4", "LightList", 4);
        }

        internal static StyleDefinition LightListAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightListStyleName + "-Accent5", "LightList", 5);
        }

        internal static StyleDefinition LightListAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightListStyleName + "-Accent6", "LightList", 6);
        }

        /// <summary>
        /// Unsuffixed LightList: List borders in the dark grey at index 0, with no background.
        /// </summary>
        internal static StyleDefinition LightListStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightListStyleName, "LightList", 0);
        }

        /// <summary>
        /// LightShading falls through to the final border pattern and gets no background, so only
        /// that sparse line pattern shows the accent colour.
        /// </summary>
        internal static StyleDefinition LightShadingAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightShadingStyleName + "-Accent1", "LightShading", 1);
        }

        internal static StyleDefinition LightShadingAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightShadingStyleName + "-Accent2", "LightShading", 2);
        }

        internal static StyleDefinition LightShadingAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightShadingStyleName + "-Accent3", "LightShading", 3);
        }

        internal static StyleDefinition LightShadingAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightShadingStyleName + "-Accent4", "LightShading", 4);
        }

        internal static StyleDefinition LightShadingAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightShadingStyleName + "-Accent5", "LightShading", 5);
        }

        internal static StyleDefinition LightShadingAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightShadingStyleName + "-Accent6", "LightShading", 6);
        }

        /// <summary>
        /// Unsuffixed LightShading: final border pattern in the dark grey at index 0, with no
        /// background.
        /// </summary>
        internal static StyleDefinition LightShadingStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.LightShadingStyleName, "LightShading", 0);
        }

        /// <summary>
        /// ListTable1Light takes the List branch and gets no background.
        /// </summary>
        internal static StyleDefinition ListTable1LightAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable1LightStyleName + "-Accent1", "ListTable1Light", 1);
        }

        internal static StyleDefinition ListTable1LightAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable1LightStyleName + "-Accent2", "ListTable1Light", 2);
        }

        internal static StyleDefinition ListTable1LightAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable1LightStyleName + "-Accent3", "ListTable1Light", 3);
        }

        internal static StyleDefinition ListTable1LightAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable1LightStyleName + "-Accent4", "ListTable1Light", 4);
        }

        internal static StyleDefinition ListTable1LightAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable1LightStyleName + "-Accent5", "ListTable1Light", 5);
        }

        internal static StyleDefinition ListTable1LightAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable1LightStyleName + "-Accent6", "ListTable1Light", 6);
        }

        /// <summary>
        /// Unsuffixed ListTable1Light in the dark grey at index 0.
        /// </summary>
        internal static StyleDefinition ListTable1LightStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable1LightStyleName, "ListTable1Light", 0);
        }

        /// <summary>
        /// ListTable2 takes the same path as ListTable1Light: List branch and no background. For
        /// the same accent, only the name differs.
        /// </summary>
        internal static StyleDefinition ListTable2Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable2StyleName + "-Accent1", "ListTable2", 1);
        }

        internal static StyleDefinition ListTable2Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable2StyleName + "-Accent2", "ListTable2", 2);
        }

        internal static StyleDefinition ListTable2Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable2StyleName + "-Accent3", "ListTable2", 3);
        }

        internal static StyleDefinition ListTable2Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable2StyleName + "-Accent4", "ListTable2", 4);
        }

        internal static StyleDefinition ListTable2Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable2StyleName + "-Accent5", "ListTable2", 5);
        }

        internal static StyleDefinition ListTable2Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable2StyleName + "-Accent6", "ListTable2", 6);
        }

        internal static StyleDefinition ListTable2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable2StyleName, "ListTable2", 0);
        }

        /// <summary>
        /// ListTable3 is identical in output to ListTable1Light and ListTable2 for the same accent,
        /// apart from its name.
        /// </summary>
        internal static StyleDefinition ListTable3Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable3StyleName + "-Accent1", "ListTable3", 1);
        }

        internal static StyleDefinition ListTable3Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable3StyleName + "-Accent2", "ListTable3", 2);
        }

        internal static StyleDefinition ListTable3Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable3StyleName + "-Accent3", "ListTable3", 3);
        }

        internal static StyleDefinition ListTable3Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable3StyleName + "-Accent4", "ListTable3", 4);
        }

        internal static StyleDefinition ListTable3Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable3StyleName + "-Accent5", "ListTable3", 5);
        }

        internal static StyleDefinition ListTable3Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable3StyleName + "-Accent6", "ListTable3", 6);
        }

        internal static StyleDefinition ListTable3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable3StyleName, "ListTable3", 0);
        }

        /// <summary>
        /// ListTable4: List branch and no background, the same as ListTable1 to 3.
        /// </summary>
        internal static StyleDefinition ListTable4Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable4StyleName + "-Accent1", "ListTable4", 1);
        }

        internal static StyleDefinition ListTable4Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable4StyleName + "-Accent2", "ListTable4", 2);
        }

        internal static StyleDefinition ListTable4Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable4StyleName + "-Accent3", "ListTable4", 3);
        }

        internal static StyleDefinition ListTable4Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable4StyleName + "-Accent4", "ListTable4", 4);
        }

        internal static StyleDefinition ListTable4Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable4StyleName + "-Accent5", "ListTable4", 5);
        }

        internal static StyleDefinition ListTable4Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable4StyleName + "-Accent6", "ListTable4", 6);
        }

        internal static StyleDefinition ListTable4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable4StyleName, "ListTable4", 0);
        }

        /// <summary>
        /// ListTable5Dark takes the List branch and is shaded, because the family contains Dark.
        /// </summary>
        internal static StyleDefinition ListTable5DarkAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable5DarkStyleName + "-Accent1", "ListTable5Dark", 1);
        }

        internal static StyleDefinition ListTable5DarkAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable5DarkStyleName + "-Accent2", "ListTable5Dark", 2);
        }

        internal static StyleDefinition ListTable5DarkAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable5DarkStyleName + "-Accent3", "ListTable5Dark", 3);
        }

        internal static StyleDefinition ListTable5DarkAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable5DarkStyleName + "-Accent4", "ListTable5Dark", 4);
        }

        internal static StyleDefinition ListTable5DarkAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable5DarkStyleName + "-Accent5", "ListTable5Dark", 5);
        }

        internal static StyleDefinition ListTable5DarkAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable5DarkStyleName + "-Accent6", "ListTable5Dark", 6);
        }

        internal static StyleDefinition ListTable5DarkStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable5DarkStyleName, "ListTable5Dark", 0);
        }

        /// <summary>
        /// ListTable6Colorful takes the List branch and is shaded, because the family contains
        /// Colorful.
        /// </summary>
        internal static StyleDefinition ListTable6ColorfulAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable6ColorfulStyleName + "-Accent1", "ListTable6Colorful", 1);
        }

        internal static StyleDefinition ListTable6ColorfulAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable6ColorfulStyleName + "-Accent2", "ListTable6Colorful", 2);
        }

        internal static StyleDefinition ListTable6ColorfulAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable6ColorfulStyleName + "-Accent3", "ListTable6Colorful", 3);
        }

        internal static StyleDefinition ListTable6ColorfulAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable6ColorfulStyleName + "-Accent4", "ListTable6Colorful", 4);
        }

        internal static StyleDefinition ListTable6ColorfulAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable6ColorfulStyleName + "-Accent5", "ListTable6Colorful", 5);
        }

        internal static StyleDefinition ListTable6ColorfulAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable6ColorfulStyleName + "-Accent6", "ListTable6Colorful", 6);
        }

        internal static StyleDefinition ListTable6ColorfulStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable6ColorfulStyleName, "ListTable6Colorful", 0);
        }

        /// <summary>
        /// ListTable7Colorful produces the same borders and tint as ListTable6Colorful for the same
        /// accent, since both family strings pass the same tests.
        /// </summary>
        internal static StyleDefinition ListTable7ColorfulAccent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable7ColorfulStyleName + "-Accent1", "ListTable7Colorful", 1);
        }

        internal static StyleDefinition ListTable7ColorfulAccent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable7ColorfulStyleName + "-Accent2", "ListTable7Colorful", 2);
        }

        internal static StyleDefinition ListTable7ColorfulAccent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable7ColorfulStyleName + "-Accent3", "ListTable7Colorful", 3);
        }

        internal static StyleDefinition ListTable7ColorfulAccent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable7ColorfulStyleName + "-Accent4", "ListTable7Colorful", 4);
        }

        internal static StyleDefinition ListTable7ColorfulAccent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable7ColorfulStyleName + "-Accent5", "ListTable7Colorful", 5);
        }

        internal static StyleDefinition ListTable7ColorfulAccent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable7ColorfulStyleName + "-Accent6", "ListTable7Colorful", 6);
        }

        /// <summary>
        /// Unsuffixed ListTable7Colorful: List borders and a tint, both in the dark grey at index
        /// 0.
        /// </summary>
        internal static StyleDefinition ListTable7ColorfulStyle(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.ListTable7ColorfulStyleName, "ListTable7Colorful", 0);
        }

        /// <summary>
        /// MediumGrid1 takes the Grid branch. It is shaded only because the family starts with
        /// Medium, since it contains neither Dark nor Colorful.
        /// </summary>
        internal static StyleDefinition MediumGrid1Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid1StyleName + "-Accent1", "MediumGrid1", 1);
        }

        internal static StyleDefinition MediumGrid1Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid1StyleName + "-Accent2", "MediumGrid1", 2);
        }

        internal static StyleDefinition MediumGrid1Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid1StyleName + "-Accent3", "MediumGrid1", 3);
        }

        internal static StyleDefinition MediumGrid1Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid1StyleName + "-Accent4", "MediumGrid1", 4);
        }

        internal static StyleDefinition MediumGrid1Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid1StyleName + "-Accent5", "MediumGrid1", 5);
        }

        internal static StyleDefinition MediumGrid1Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid1StyleName + "-Accent6", "MediumGrid1", 6);
        }

        internal static StyleDefinition MediumGrid1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid1StyleName, "MediumGrid1", 0);
        }

        /// <summary>
        /// MediumGrid2 matches MediumGrid1 in output for the same accent, apart from its name.
        /// </summary>
        internal static StyleDefinition MediumGrid2Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid2StyleName + "-Accent1", "MediumGrid2", 1);
        }

        internal static StyleDefinition MediumGrid2Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid2StyleName + "-Accent2", "MediumGrid2", 2);
        }

        internal static StyleDefinition MediumGrid2Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid2StyleName + "-Accent3", "MediumGrid2", 3);
        }

        internal static StyleDefinition MediumGrid2Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid2StyleName + "-Accent4", "MediumGrid2", 4);
        }

        internal static StyleDefinition MediumGrid2Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid2StyleName + "-Accent5", "MediumGrid2", 5);
        }

        internal static StyleDefinition MediumGrid2Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid2StyleName + "-Accent6", "MediumGrid2", 6);
        }

        internal static StyleDefinition MediumGrid2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid2StyleName, "MediumGrid2", 0);
        }

        /// <summary>
        /// MediumGrid3 is the third Medium grid family, with the same Grid borders and tint as
        /// MediumGrid1 and 2.
        /// </summary>
        internal static StyleDefinition MediumGrid3Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid3StyleName + "-Accent1", "MediumGrid3", 1);
        }

        internal static StyleDefinition MediumGrid3Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid3StyleName + "-Accent2", "MediumGrid3", 2);
        }

        internal static StyleDefinition MediumGrid3Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid3StyleName + "-Accent3", "MediumGrid3", 3);
        }

        internal static StyleDefinition MediumGrid3Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid3StyleName + "-Accent4", "MediumGrid3", 4);
        }

        internal static StyleDefinition MediumGrid3Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid3StyleName + "-Accent5", "MediumGrid3", 5);
        }

        internal static StyleDefinition MediumGrid3Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid3StyleName + "-Accent6", "MediumGrid3", 6);
        }

        internal static StyleDefinition MediumGrid3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumGrid3StyleName, "MediumGrid3", 0);
        }

        /// <summary>
        /// MediumList1 takes the List branch and is shaded through the Medium prefix.
        /// </summary>
        internal static StyleDefinition MediumList1Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList1StyleName + "-Accent1", "MediumList1", 1);
        }

        internal static StyleDefinition MediumList1Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList1StyleName + "-Accent2", "MediumList1", 2);
        }

        internal static StyleDefinition MediumList1Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList1StyleName + "-Accent3", "MediumList1", 3);
        }

        internal static StyleDefinition MediumList1Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList1StyleName + "-Accent4", "MediumList1", 4);
        }

        internal static StyleDefinition MediumList1Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList1StyleName + "-Accent5", "MediumList1", 5);
        }

        internal static StyleDefinition MediumList1Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList1StyleName + "-Accent6", "MediumList1", 6);
        }

        internal static StyleDefinition MediumList1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList1StyleName, "MediumList1", 0);
        }

        /// <summary>
        /// MediumList2 matches MediumList1 in output for the same accent, apart from its name.
        /// </summary>
        internal static StyleDefinition MediumList2Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList2StyleName + "-Accent1", "MediumList2", 1);
        }

        internal static StyleDefinition MediumList2Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList2StyleName + "-Accent2", "MediumList2", 2);
        }

        internal static StyleDefinition MediumList2Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList2StyleName + "-Accent3", "MediumList2", 3);
        }

        internal static StyleDefinition MediumList2Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList2StyleName + "-Accent4", "MediumList2", 4);
        }

        internal static StyleDefinition MediumList2Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList2StyleName + "-Accent5", "MediumList2", 5);
        }

        internal static StyleDefinition MediumList2Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList2StyleName + "-Accent6", "MediumList2", 6);
        }

        internal static StyleDefinition MediumList2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumList2StyleName, "MediumList2", 0);
        }

        /// <summary>
        /// MediumShading1 falls through to the final border pattern and is shaded through the
        /// Medium prefix.
        /// </summary>
        internal static StyleDefinition MediumShading1Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading1StyleName + "-Accent1", "MediumShading1", 1);
        }

        internal static StyleDefinition MediumShading1Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading1StyleName + "-Accent2", "MediumShading1", 2);
        }

        internal static StyleDefinition MediumShading1Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading1StyleName + "-Accent3", "MediumShading1", 3);
        }

        internal static StyleDefinition MediumShading1Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading1StyleName + "-Accent4", "MediumShading1", 4);
        }

        internal static StyleDefinition MediumShading1Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading1StyleName + "-Accent5", "MediumShading1", 5);
        }

        internal static StyleDefinition MediumShading1Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading1StyleName + "-Accent6", "MediumShading1", 6);
        }

        internal static StyleDefinition MediumShading1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading1StyleName, "MediumShading1", 0);
        }

        /// <summary>
        /// MediumShading2 matches MediumShading1 in output for the same accent, apart from its
        /// name.
        /// </summary>
        internal static StyleDefinition MediumShading2Accent1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading2StyleName + "-Accent1", "MediumShading2", 1);
        }

        internal static StyleDefinition MediumShading2Accent2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading2StyleName + "-Accent2", "MediumShading2", 2);
        }

        internal static StyleDefinition MediumShading2Accent3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading2StyleName + "-Accent3", "MediumShading2", 3);
        }

        internal static StyleDefinition MediumShading2Accent4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading2StyleName + "-Accent4", "MediumShading2", 4);
        }

        internal static StyleDefinition MediumShading2Accent5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading2StyleName + "-Accent5", "MediumShading2", 5);
        }

        internal static StyleDefinition MediumShading2Accent6Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading2StyleName + "-Accent6", "MediumShading2", 6);
        }

        internal static StyleDefinition MediumShading2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.MediumShading2StyleName, "MediumShading2", 0);
        }

        /// <summary>
        /// Root paragraph style, built with a null base so Paragraph sets no BasedOnName, and
        /// marked IsDefault. Its NextStyleName points back to Normal itself.
        /// </summary>
        internal static StyleDefinition NormalStyle(StyleType type)
        {
            StyleDefinition style = Paragraph(RadDocumentDefaultStyles.NormalStyleName, "Normal", null);
            style.IsDefault = true;
            return style;
        }

        /// <summary>
        /// Normal (Web) is based on Normal and adds 5 pt of space before and 5 pt after.
        /// </summary>
        internal static StyleDefinition NormalWebStyle(StyleType type)
        {
            StyleDefinition style = Paragraph(RadDocumentDefaultStyles.NormalWebStyleName, "Normal (Web)", RadDocumentDefaultStyles.NormalStyleName);
            style.ParagraphProperties.SpacingBefore = Unit.PointToDip(5);
            style.ParagraphProperties.SpacingAfter = Unit.PointToDip(5);
            return style;
        }

        /// <summary>
        /// PlainTable1 gets a uniform grey (191,191,191) border whatever the accent, and no
        /// background. Only this unsuffixed variant exists.
        /// </summary>
        internal static StyleDefinition PlainTable1Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.PlainTable1StyleName, "PlainTable1", 0);
        }

        /// <summary>
        /// PlainTable2 gets the none/line border pattern in the dark grey at index 0, with no
        /// background.
        /// </summary>
        internal static StyleDefinition PlainTable2Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.PlainTable2StyleName, "PlainTable2", 0);
        }

        /// <summary>
        /// PlainTable3 is identical in output to PlainTable2 apart from its name.
        /// </summary>
        internal static StyleDefinition PlainTable3Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.PlainTable3StyleName, "PlainTable3", 0);
        }

        /// <summary>
        /// PlainTable4 is also identical to PlainTable2 apart from its name.
        /// </summary>
        internal static StyleDefinition PlainTable4Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.PlainTable4StyleName, "PlainTable4", 0);
        }

        /// <summary>
        /// PlainTable5 is the last plain family, with the same output as PlainTable2 to 4.
        /// </summary>
        internal static StyleDefinition PlainTable5Style(StyleType type)
        {
            return TableFamily(RadDocumentDefaultStyles.PlainTable5StyleName, "PlainTable5", 0);
        }

        /// <summary>
        /// Table Grid Light is built through Grid, not TableFamily, so it sets no cell padding. Its
        /// border grey matches the PlainTable1 border.
        /// </summary>
        internal static StyleDefinition TableGridLightStyle(StyleType type)
        {
            return Grid(RadDocumentDefaultStyles.TableGridLightStyleName, "Table Grid Light", Color.FromArgb(255, 191, 191, 191));
        }

        /// <summary>
        /// Table Grid: a uniform black border of width 1, based on Normal Table.
        /// </summary>
        internal static StyleDefinition TableGridStyle(StyleType type)
        {
            return Grid(RadDocumentDefaultStyles.DefaultTableGridStyleName, "Table Grid", Colors.Black);
        }

        /// <summary>
        /// Root table style that Grid and TableFamily set as the base of every other table style.
        /// It is marked IsDefault and sets only cell padding, with no borders and no background.
        /// </summary>
        internal static StyleDefinition TableNormalStyle(StyleType type)
        {
            StyleDefinition style = new StyleDefinition(RadDocumentDefaultStyles.DefaultNormalTableStyleName, StyleType.Table);
            style.DisplayName = "Normal Table";
            style.IsDefault = true;
            style.TableProperties.CellPadding = DocumentDefaultSettings.NORMAL_CELL_PADDING;
            return style;
        }

        /// <summary>
        /// Table of Figures is based on Normal and sets only zero space after.
        /// </summary>
        internal static StyleDefinition TofStyle(StyleType type)
        {
            StyleDefinition style = Paragraph(RadDocumentDefaultStyles.TofStyleName, "Table of Figures", RadDocumentDefaultStyles.NormalStyleName);
            style.ParagraphProperties.SpacingAfter = 0;
            return style;
        }
    }
}
