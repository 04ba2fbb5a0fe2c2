/*
 * Defines the identity tokens used as keys in Style's property dictionary. Each field is a
 * distinct object, created once when the class is initialized and never reassigned. Because object
 * uses reference equality, a key matches only itself, so parser code that stores a value and Apply
 * code that reads it must use the very same field. The fields carry no type information; the value
 * type each one expects is fixed by the Apply method that reads it, such as double for FontSize or
 * Border for TableBorderLeft.
 */
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx
{
    /// <summary>
    /// Keys are grouped by the element they apply to. The groups play no part in lookup, and any
    /// key can be stored on any Style.
    /// </summary>
    class StylePropertyKeys
    {
        //Table
        public static readonly object TableBorderLeft = new object();
        /// <summary>
        /// Table edge and inside border keys. ApplyTableProperties reads each one as a Border and
        /// passes it to the matching setter on the table's border set.
        /// </summary>
        public static readonly object TableBorderTop = new object();
        public static readonly object TableBorderRight = new object();
        public static readonly object TableBorderBottom = new object();
        public static readonly object TableBorderInsideHorizontal = new object();
        public static readonly object TableBorderInsideVertical = new object();
        /// <summary>
        /// Read as double and doubled before being set as the table's CellSpacing.
        /// </summary>
        public static readonly object TableCellSpacing = new object();
        public static readonly object TableLayoutMode = new object();
        public static readonly object TableBackground = new object();
        /// <summary>
        /// Theme background key, paired with shade and tint keys whose values are read as strings.
        /// </summary>
        public static readonly object ThemeTableBackground = new object();
        public static readonly object ThemeTableBackgroundFillShade = new object();
        public static readonly object ThemeTableBackgroundFillTint = new object();
        /// <summary>
        /// Table-wide default cell padding, distinct from TableCellPadding, which sets padding on
        /// an individual cell.
        /// </summary>
        public static readonly object TableTableCellPadding = new object();
        public static readonly object TableFlowDirection = new object();
        public static readonly object TableWidth = new object();
        public static readonly object TableIndent = new object();
        public static readonly object TableHorizontalAlignment = new object();
        public static readonly object TableGridColumnWidth = new object();
        public static readonly object TableLook = new object();
        /// <summary>
        /// Row and column band sizes are read as int.
        /// </summary>
        public static readonly object TableStyleRowBandSize = new object();
        public static readonly object TableStyleColumnBandSize = new object();

        //Table Cell
        public static readonly object TableCellBorderLeft = new object();
        /// <summary>
        /// Cell border keys mirror the table border keys but are read by ApplyTableCellProperties
        /// onto a cell's border set.
        /// </summary>
        public static readonly object TableCellBorderTop = new object();
        public static readonly object TableCellBorderRight = new object();
        public static readonly object TableCellBorderBottom = new object();
        public static readonly object TableCellBorderInsideHorizontal = new object();
        public static readonly object TableCellBorderInsideVertical = new object();
        public static readonly object TableCellPadding = new object();
        public static readonly object TableCellWidth = new object();
        public static readonly object TableCellBackground = new object();
        public static readonly object ThemeTableCellBackground = new object();
        public static readonly object ThemeTableCellBackgroundFillShade = new object();
        public static readonly object ThemeTableCellBackgroundFillTint = new object();
        public static readonly object TableCellGridSpan = new object();
        public static readonly object TableCellVMerge = new object();
        public static readonly object TableCellHMerge = new object();
        /// <summary>
        /// Read as RadVerticalAlignment.
        /// </summary>
        public static readonly object TableCellVerticalAlignment = new object();

        //Table Row
        public static readonly object TableRowHeight = new object();

        //Paragraph 
        public static readonly object LineSpacing = new object();
        /// <summary>
        /// Paragraph keys read by ApplyParagraphProperties. LineSpacing and the spacing and indent
        /// keys expect double, and the Automatic keys expect bool.
        /// </summary>
        public static readonly object LineSpacingType = new object();
        public static readonly object SpacingBefore = new object();
        public static readonly object AutomaticSpacingBefore = new object();
        public static readonly object SpacingAfter = new object();
        public static readonly object AutomaticSpacingAfter = new object();
        public static readonly object LeftIndent = new object();
        public static readonly object RightIndent = new object();
        public static readonly object FirstLineIndent = new object();
        public static readonly object HangingIndent = new object();

        public static readonly object TextAlignment = new object();

        /// <summary>
        /// ListLevel and ListId expect int values.
        /// </summary>
        public static readonly object ListLevel = new object();
        public static readonly object ListId = new object();
        public static readonly object BulletFontSize = new object();

        public static readonly object ParagraphBackground = new object();
        public static readonly object ThemeParagraphBackground = new object();
        public static readonly object ThemeParagraphBackgroundFillShade = new object();
        public static readonly object ThemeParagraphBackgroundFillTint = new object();
        public static readonly object ParagraphFlowDirection = new object();
        /// <summary>
        /// The value is a TabStopCollection; the paragraph receives a new collection built from it.
        /// </summary>
        public static readonly object ParagraphTabStops = new object();
        public static readonly object OutlineLevel = new object();
        public static readonly object KeepLines = new object();
        /// <summary>
        /// Read as a string and written to the paragraph symbol's style name.
        /// </summary>
        public static readonly object ParagraphSymbolStyleName = new object();
        public static readonly object IsLineBreakingRuleEnabled = new object();
        //Span
        public static readonly object FontFamily = new object();
        /// <summary>
        /// Span keys are read by ApplySpanProperties. FontFamily values are applied only when
        /// FontManager reports the family as registered.
        /// </summary>
        public static readonly object ThemeSpanFontFamily = new object();

        /// <summary>
        /// FontSize is read as double; FontWeight and FontStyle are read as their own types.
        /// </summary>
        public static readonly object FontSize = new object();
        public static readonly object FontWeight = new object();
        public static readonly object FontStyle = new object();

        public static readonly object ForeColor = new object();
        public static readonly object ThemeSpanForeColor = new object();
        public static readonly object ThemeSpanForeColorShade = new object();
        public static readonly object ThemeSpanForeColorTint = new object();

        public static readonly object HighlightColor = new object();

        public static readonly object BaselineAlignment = new object();

        /// <summary>
        /// Underline holds an underline decoration provider. The color keys below follow the
        /// direct, theme, shade and tint pattern.
        /// </summary>
        public static readonly object Underline = new object();
        public static readonly object SpanUnderlineColor = new object();
        public static readonly object ThemeSpanUnderlineColor = new object();
        public static readonly object ThemeSpanUnderlineColorShade = new object();
        public static readonly object ThemeSpanUnderlineColorTint = new object();

        public static readonly object Strikethrough = new object();

        /// <summary>
        /// Separate from ParagraphFlowDirection, so span and paragraph direction are stored
        /// independently.
        /// </summary>
        public static readonly object SpanFlowDirection = new object();
        public static readonly object Vanish = new object();
    }
}
