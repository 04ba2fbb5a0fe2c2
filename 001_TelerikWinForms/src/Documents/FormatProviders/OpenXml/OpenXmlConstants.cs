/*
 * Holds the WordprocessingML local names that the DOCX exporters write, as string constants, so
 * element and attribute names are spelled in one place. The prefix w: is not part of any value;
 * only the local name is stored.
 */
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml
{
	/// <summary>
	/// Local names of WordprocessingML elements and attributes (namespace w:) that the DOCX exporters write.
	/// </summary>
	internal static class OpenXmlConstants
	{
		/// <summary>
		/// ascii and hAnsi are attributes of the rFonts element and name the font for each
		/// character range. The ...Theme variants name a theme font instead of a font family.
		/// </summary>
		public const string Ascii = "ascii";
		public const string AsciiTheme = "asciiTheme";
		public const string BaselineAlignment = "vertAlign";
		public const string Bold = "b";
		public const string Break = "br";
		public const string Character = "character";
		public const string Clear = "clear";
		public const string ConditionalTableStyle = "tblStylePr";
		public const string DeletedText = "delText";
		public const string DocumentDefaults = "docDefaults";
		public const string FontFamily = "rFonts";
		public const string FontFamilyComplexScript = "cs";
		/// <summary>
		/// sz and szCs are the run font size elements for ordinary and complex-script text;
		/// WordprocessingML writes their values in half-points.
		/// </summary>
		public const string FontSize = "sz";
		public const string FontSizeComplexScript = "szCs";
		/// <summary>
		/// Some constants here share one string because the same local name appears on different
		/// elements. "color" is the w:color element for ForeColor and an attribute of w:u for
		/// UnderlineColor. themeColor, themeShade and themeTint are shared the same way.
		/// </summary>
		public const string ForeColor = "color";
		public const string HAnsi = "hAnsi";
		public const string HAnsiTheme = "hAnsiTheme";
		public const string Highlight = "highlight";
		public const string IsCustomStyle = "customStyle";
		public const string IsDefaultStyle = "default";
		public const string Italic = "i";
		public const string ListId = "numId";
		public const string ListLevel = "ilvl";
		public const string ListProperties = "numPr";
		public const string Numbering = "numbering";
		public const string Paragraph = "paragraph";
		public const string ParagraphProperties = "pPr";
		public const string ParagraphPropertiesDefaults = "pPrDefault";
		public const string RightToLeft = "rtl";
		public const string Run = "r";
		public const string RunProperties = "rPr";
		public const string RunPropertiesChanged = "rPrChange";
		public const string RunPropertiesDefaults = "rPrDefault";
		public const string RunStyle = "rStyle";
		public const string Strikethrough = "strike";
		public const string Style = "style";
		public const string StyleBasedOn = "basedOn";
		public const string StyleId = "styleId";
		public const string StyleIsPrimary = "qFormat";
		public const string StyleLink = "link";
		public const string StyleName = "name";
		public const string StyleNext = "next";
		/// <summary>
		/// StyleType and Type are both "type"; which one applies depends on the element being
		/// written, such as the style kind on w:style or the break kind on w:br.
		/// </summary>
		public const string StyleType = "type";
		public const string StyleUIPriority = "uiPriority";
		public const string Styles = "styles";
		public const string Table = "table";
		public const string TableCellProperties = "tcPr";
		public const string TableProperties = "tblPr";
		public const string TableRowHeight = "trHeight";
		public const string TableRowProperties = "trPr";
		public const string Text = "t";
		public const string ThemeForeColor = "themeColor";
		public const string ThemeForeColorShade = "themeShade";
		public const string ThemeForeColorTint = "themeTint";
		public const string ThemeUnderlineColor = "themeColor";
		public const string ThemeUnderlineColorShade = "themeShade";
		public const string ThemeUnderlineColorTint = "themeTint";
		public const string Type = "type";
		public const string Underline = "u";
		public const string UnderlineColor = "color";
		/// <summary>
		/// val is the attribute that most single-valued property elements carry their setting in,
		/// such as w:sz or w:vertAlign.
		/// </summary>
		public const string Value = "val";
	}
}
