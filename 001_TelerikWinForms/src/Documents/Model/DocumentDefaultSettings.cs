/*
 * Central table of default values for documents, pages, paragraphs, tables, comments, themes,
 * watermarks and code blocks. Values declared const are copied into each place that uses them when
 * that code is built, so changing one takes effect only after dependents are rebuilt; static
 * readonly values are read when the class initializes.
 */
using System.Runtime.CompilerServices;

namespace Telerik.WinForms.Documents.Model {
public static class DocumentDefaultSettings {
  /// <summary>
  /// Computed at class initialization from the Letter paper type rather than written as a literal
  /// size.
  /// </summary>
  public static readonly Telerik.WinControls.RichTextEditor.UI.Size DEFAULT_PAGE_SIZE = PaperTypeConverter.ToSize(PaperTypes.Letter);
  public const PageOrientation SECTION_DEFAULT_PAGE_ORIENTATION = PageOrientation.Rotate0;
  public const double DEFAULT_TAB_WIDTH = 48;
  public const double PARAGRAPH_DEFAULT_SPACING_BEFORE = 0;
  public const double PARAGRAPH_DEFAULT_SPACING_AFTER = 0;
  public const double PARAGRAPH_COMMON_SPACING_AFTER = 12;
  public const int SECTION_DEFAULT_HEADER_TOP_MARGIN = 48;
  public const int SECTION_DEFAULT_FOOTER_BOTTOM_MARGIN = 48;
  public const double DEFAULT_LINE_SPACING = 1.15;
  public const double DEFAULT_FONT_SIZE = 16;
  public const string DEFAULT_FONT_FAMILY = "Verdana";
  /// <summary>
  /// Unlike the const font size above, the increment comes from a call to Unit.PointToDip with 2,
  /// so it has to be static readonly.
  /// </summary>
  public static readonly double INCREMENT_FONT_SIZE_STEP = Unit.PointToDip(2);
  public const float INDENT_STEP = 24;
  /// <summary>
  /// DEFAULT_PAGE_MARGIN passes one value to Padding, while NORMAL_CELL_PADDING below passes four:
  /// 5 for the first and third arguments and 0 for the others.
  /// </summary>
  public static readonly Telerik.WinForms.Documents.Layout.Padding DEFAULT_PAGE_MARGIN = new Telerik.WinForms.Documents.Layout.Padding(95);
  public static readonly Telerik.WinForms.Documents.Layout.Padding FLOW_MODE_PAGE_MARGIN = new Telerik.WinForms.Documents.Layout.Padding(2);

  /// <summary>
  /// Each access returns this same TableBorders object, created once; the cell borders below work
  /// the same way.
  /// </summary>
  public static readonly TableBorders DEFAULT_TABLE_BORDERS = new TableBorders();

  public static readonly TableCellBorders DEFAULT_TABLE_CELL_BORDERS = new TableCellBorders();

  public static readonly Telerik.WinForms.Documents.Layout.Padding DEFAULT_CELL_PADDING = new Telerik.WinForms.Documents.Layout.Padding(0);
  public static readonly Telerik.WinForms.Documents.Layout.Padding NORMAL_CELL_PADDING = new Telerik.WinForms.Documents.Layout.Padding(5, 0, 5, 0);
  public const double DEFAULT_CELL_SPACING = 0;
  public static readonly int CELL_COLUMN_SPAN = 1;
  public static readonly int CELL_ROW_SPAN = 1;

  public const int UIPRIORITY = 10000;

  /// <summary>
  /// Background and highlight share one ARGB value with alpha 255, so both are opaque and
  /// identical; they are separate fields, so changing one leaves the other as it is.
  /// </summary>
  public static readonly Telerik.WinControls.RichTextEditor.UI.Color COMMENT_DEFAULT_BACKGROUND = Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 255, 192, 203);
  public static readonly Telerik.WinControls.RichTextEditor.UI.Color COMMENT_DEFAULT_BORDER = Telerik.WinControls.RichTextEditor.UI.Colors.Red;
  public static readonly Telerik.WinControls.RichTextEditor.UI.Color COMMENT_DEFAULT_HIGHLIGHT = Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 255, 192, 203);
  public static readonly Telerik.WinControls.RichTextEditor.UI.Thickness COMMENT_TEMPLATE_DEFAULT_CONTENT_MARGIN = new Telerik.WinControls.RichTextEditor.UI.Thickness(9, 9, 0, 0);

  /// <summary>
  /// Theme colors are six-digit hexadecimal RGB strings without a leading '#'.
  /// </summary>
  public const string THEME_NAME = "Office Theme";
  public const string THEME_COLORS_NAME = "Office";
  public const string THEME_COLOR_DARK1 = "000000";
  public const string THEME_COLOR_DARK2 = "1F497D";
  public const string THEME_COLOR_LIGHT1 = "FFFFFF";
  public const string THEME_COLOR_LIGHT2 = "EEECE1";
  public const string THEME_COLOR_ACCENT1 = "4F81BD";
  public const string THEME_COLOR_ACCENT2 = "C0504D";
  public const string THEME_COLOR_ACCENT3 = "9BBB59";
  public const string THEME_COLOR_ACCENT4 = "8064A2";
  public const string THEME_COLOR_ACCENT5 = "4BACC6";
  public const string THEME_COLOR_ACCENT6 = "F79646";
  public const string THEME_COLOR_HYPERLINK = "0000FF";
  public const string THEME_COLOR_FOLLOWEDHYPERLINK = "800080";
  public const string THEME_FONTS_NAME = "Office";
  public const string THEME_FONT_MINOR = "Calibri";
  public const string THEME_FONT_MAJOR = "Cambria";

  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_ACCENT1 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.accent1;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_ACCENT2 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.accent2;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_ACCENT3 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.accent3;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_ACCENT4 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.accent4;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_ACCENT5 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.accent5;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_ACCENT6 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.accent6;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_FOLLOWEDHYPERLINK = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.followedHyperlink;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_HYPERLINK = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.hyperlink;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_LIGHT1 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.light1;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_LIGHT2 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.text2;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_DARK1 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.dark1;
  public const Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum THEME_COLOR_MAPPING_DARK2 = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.dark2;

  /// <summary>
  /// Internal limits, hidden outside this assembly, unlike the public defaults around them.
  /// </summary>
  internal static readonly float MIN_RECTANGLE_GAP = 0.1f;
  internal static readonly double MAX_MARGIN = 10000;
  internal static readonly double MIN_SEPARATORS_MARGIN = 100;

  public static readonly int PROTECTION_HASH_SPIN_COUNT = 100000;
  public static readonly Telerik.WinControls.RichTextEditor.UI.Color PERMISSION_RANGE_ENFORCED_COLOR = Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 255, 254, 213);

  /// <summary>
  /// The default watermark opacity is 0.5, and the semitransparent one halves it to 0.25.
  /// </summary>
  public static readonly double WATERMARK_ROTATION_ANGLE = 315;
  public static readonly double WATERMARK_NO_ROTATION_ANGLE = 0;
  public const double WATERMARK_DEFAULT_FONT_SIZE = 84;
  public static readonly string WATERMARK_DEFAULT_FONT_FAMILY = "Calibri";
  /// <summary>
  /// Opaque (alpha 255), with equal red, green and blue components.
  /// </summary>
  public static readonly Telerik.WinControls.RichTextEditor.UI.Color WATERMARK_DEFAULT_COLOR = Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 192, 192, 192);
  public static readonly double WATERMARK_OPACITY = 0.5;
  public static readonly double WATERMARK_SEMITRANSPARENT_OPACITY = 0.25;

  /// <summary>
  /// Code blocks use their own font family and size, independent of DEFAULT_FONT_FAMILY and
  /// DEFAULT_FONT_SIZE, plus an opaque alternating background with equal RGB components.
  /// </summary>
  public const double CODE_BLOCK_FONT_SIZE = 13.333333333333334;
  public const string CODE_BLOCK_FONT_FAMILY = "Courier New";
  public static readonly Telerik.WinControls.RichTextEditor.UI.Color CODE_BLOCK_ALTERNATING_BACKGROUND = Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 242, 242, 242);
}
}
