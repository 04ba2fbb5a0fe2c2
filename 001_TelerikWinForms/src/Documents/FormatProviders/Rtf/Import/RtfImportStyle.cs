/*
 * Holds the reader's formatting for one group level. It is applied to spans and paragraphs when
 * RtfImportContext creates or ends them. Character and paragraph properties live on a Span and a
 * Paragraph, and ApplyStyleToSpan and ApplyStyleToParagraph copy them onto new elements. The row,
 * cell, border and padding types collect table definitions, which RtfImportContext turns into
 * table, row and cell properties at \row. Lengths are read in twips and converted to DIP when
 * used. Unit types other than twips, or percent for widths, yield null, meaning the value was not
 * given.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import
{
	/// <summary>
	/// The formatting state of the RTF reader at one group level: character and paragraph properties
	/// (held on a Span and a Paragraph), the table row being defined, the open border, tab stop,
	/// list and field. A group starts with a copy of its parent's state.
	/// </summary>
	public class RtfImportStyle
	{
		/// <summary>
		/// Supplies the defaults used by the Reset methods and the font table used for the default
		/// font.
		/// </summary>
		private readonly RtfImportContext context;

		public RtfImportStyle(RtfImportContext context)
		{
			this.context = context;
			this.SpanStyle = new Span();
			this.ParagraphStyle = new Paragraph();
			this.RowStyle = new RtfRowStyle();
			this.CurrentTabStop = new RtfTabStop();
			this.StyleDefinitionInfo = new RtfStyleDefinitionInfo();
		}

		public Span SpanStyle { get; private set; }
		public Paragraph ParagraphStyle { get; private set; }
		public StyleDefinition SpanStyleDefinition { get; set; }
		public StyleDefinition ParagraphStyleDefinition { get; set; }
		public RtfRowStyle RowStyle { get; private set; }
		public RtfBorder CurrentBorder { get; set; }
		public BorderedElementType CurrentBorderedElementType { get; set; }
		public RtfTabStop CurrentTabStop { get; private set; }
		public RtfStyleDefinitionInfo StyleDefinitionInfo { get; private set; }
		public DocumentList CurrentList { get; set; }
		public int CurrentListLevel { get; set; }
		public FieldRangeStart CurrentFieldStart { get; set; }
		public bool IsInTable { get; set; }
		public bool IsHidden { get; set; }
		public int CurrentNestingLevel { get; set; }

		/// <summary>
		/// SpanStyle and ParagraphStyle are copied into new objects, so the clone changes them
		/// independently. RowStyle, CurrentBorder, CurrentTabStop and StyleDefinitionInfo are
		/// shared by reference, so changing their contents inside a group shows in the parent too.
		/// Replacing one of them through a Reset method affects only this level.
		/// </summary>
		public RtfImportStyle Clone()
		{
			RtfImportStyle copy = new RtfImportStyle(this.context);
			copy.SpanStyle.CopyPropertiesFrom(this.SpanStyle);
			copy.ParagraphStyle.CopyPropertiesFrom(this.ParagraphStyle);
			copy.SpanStyleDefinition = this.SpanStyleDefinition;
			copy.ParagraphStyleDefinition = this.ParagraphStyleDefinition;
			copy.RowStyle = this.RowStyle;
			copy.CurrentBorder = this.CurrentBorder;
			copy.CurrentBorderedElementType = this.CurrentBorderedElementType;
			copy.CurrentTabStop = this.CurrentTabStop;
			copy.StyleDefinitionInfo = this.StyleDefinitionInfo;
			copy.CurrentList = this.CurrentList;
			copy.CurrentListLevel = this.CurrentListLevel;
			copy.CurrentFieldStart = this.CurrentFieldStart;
			copy.IsInTable = this.IsInTable;
			copy.IsHidden = this.IsHidden;
			copy.CurrentNestingLevel = this.CurrentNestingLevel;
			return copy;
		}

		/// <summary>\pard: paragraph properties back to the document's defaults, out of table and list.</summary>
		public void ResetParagraphStyle()
		{
			// A new Paragraph replaces the old one, so properties set before \pard do not survive.
			// The document default is copied on top when there is one.
			this.ParagraphStyle = new Paragraph();
			if (this.context.DefaultParagraphStyle != null)
			{
				this.ParagraphStyle.CopyPropertiesFrom(this.context.DefaultParagraphStyle);
			}

			this.ParagraphStyleDefinition = null;
			this.CurrentList = null;
			this.CurrentListLevel = 0;
			this.IsInTable = false;
			this.CurrentNestingLevel = 0;
			// Besides properties, \pard also leaves the table (level 0) and the list, and discards
			// a partly read tab stop.
			this.ResetTabStop();
		}

		/// <summary>\plain: character properties back to the document's defaults.</summary>
		public void ResetSpanStyle()
		{
			this.SpanStyle = new Span();
			if (this.context.DefaultSpanStyle != null)
			{
				this.SpanStyle.CopyPropertiesFrom(this.context.DefaultSpanStyle);
			}

			this.SpanStyleDefinition = null;
			// Hidden text ends here as well, so text after \plain is added again.
			this.IsHidden = false;
		}

		/// <summary>\trowd: a new row definition.</summary>
		public void ResetRowStyle()
		{
			this.RowStyle = new RtfRowStyle();
		}

		public void ResetTabStop()
		{
			this.CurrentTabStop = new RtfTabStop();
		}

		/// <summary>
		/// Gives a span the current character formatting; a span with no font of its own takes the
		/// document's default font (\deff).
		/// </summary>
		public void ApplyStyleToSpan(Span span)
		{
			span.CopyPropertiesFrom(this.SpanStyle);
			if (this.SpanStyleDefinition != null)
			{
				span.StyleName = this.SpanStyleDefinition.Name;
			}

			// The check is on SpanStyle, so a font set in this group always wins. Without one, the
			// font table entry for DefaultFontId is used. If that yields null, the span keeps
			// whatever it copied.
			if (!this.SpanStyle.SpanProperties.GetStyleProperty(Span.FontFamilyProperty).HasLocalValue())
			{
				FontFamily defaultFont = this.context.GetDefaultFontFamily();
				if (defaultFont != null)
				{
					span.FontFamily = defaultFont;
				}
			}
		}

		/// <summary>Gives a new paragraph the current paragraph formatting, style and list.</summary>
		public void ApplyStyleToParagraph(Paragraph paragraph)
		{
			paragraph.CopyPropertiesFrom(this.ParagraphStyle);
			if (this.ParagraphStyleDefinition != null)
			{
				paragraph.StyleName = this.ParagraphStyleDefinition.Name;
			}
		}
	}

	/// <summary>A tab stop being read: \tqr/\tqc/\tqdec give its type, \tx its position and ends it.</summary>
	public class RtfTabStop
	{
		public TabStopType Type { get; set; }
		public int Position { get; set; }

		public TabStop GetTabStop()
		{
			return new TabStop(this.Type, this.Position);
		}
	}

	/// <summary>The ids a style sheet entry names (\s, \sbasedon, \slink, \snext) and its flags.</summary>
	public class RtfStyleDefinitionInfo
	{
		/// <summary>
		/// Each id stays null when its control word was not read.
		/// </summary>
		public int? StyleId { get; set; }
		public int? BasedOnStyleId { get; set; }
		public int? LinkedStyleId { get; set; }
		public int? NextStyleId { get; set; }
		public bool IsPrimary { get; set; }
		public int? UIPriority { get; set; }
	}

	/// <summary>One length of a row or cell (padding, spacing): value and \...f unit type (3 = twips).</summary>
	public class RtfLength
	{
		public int Value { get; set; }

		/// <summary>
		/// A second name for Value; both read and write the same number.
		/// </summary>
		public int RtfValue
		{
			get { return this.Value; }
			set { this.Value = value; }
		}

		public int UnitType { get; set; }

		public double? ToDip()
		{
			// Only unit type 3 converts. Every other type, including the default 0, gives null,
			// and ToPadding treats that side as not given.
			return this.UnitType == 3 ? Unit.TwipToDip(this.Value) : (double?)null;
		}
	}

	public class RtfSides
	{
		public RtfSides()
		{
			this.Left = new RtfLength();
			this.Top = new RtfLength();
			this.Right = new RtfLength();
			this.Bottom = new RtfLength();
		}

		public RtfLength Left { get; private set; }
		public RtfLength Top { get; private set; }
		public RtfLength Right { get; private set; }
		public RtfLength Bottom { get; private set; }

		/// <summary>The sides in DIP, where each given side is in twips; null when none is given.</summary>
		public Padding? ToPadding(Padding fallback)
		{
			// With no side given in twips, null lets the caller keep its padding. Example: Left
			// 1440 twips (type 3), the others type 0, gives Left 96 DIP and the fallback's Top,
			// Right and Bottom, each cut to an int.
			if (this.Left.ToDip() == null && this.Top.ToDip() == null && this.Right.ToDip() == null && this.Bottom.ToDip() == null)
			{
				return null;
			}

			return new Padding((int)(this.Left.ToDip() ?? fallback.Left), (int)(this.Top.ToDip() ?? fallback.Top),
				(int)(this.Right.ToDip() ?? fallback.Right), (int)(this.Bottom.ToDip() ?? fallback.Bottom));
		}
	}

	/// <summary>A border being read: \brdrs, \brdrdb ... give its style, \brdrw its width, \brdrcf its colour.</summary>
	public class RtfBorder
	{
		private BorderStyle style = BorderStyle.None;
		/// <summary>
		/// -1 means no \brdrw or \brdrcf was read. GetBorder then uses 1 DIP, and HandleTag uses
		/// black.
		/// </summary>
		private int width = -1;
		private int colorIndex = -1;

		public bool IsSet { get; private set; }

		public void HandleTag(RtfTag tag, RtfImportContext context)
		{
			// Any tag passed in marks the border as set, \brdrnone included.
			this.IsSet = true;
			switch (tag.Name)
			{
				case "brdrw":
					this.width = tag.ValueAsNumber;
					break;
				case "brdrcf":
					this.colorIndex = tag.ValueAsNumber;
					break;
				case "brdrnone":
					this.style = BorderStyle.None;
					break;
				case "brdrdb":
					this.style = BorderStyle.Double;
					break;
				case "brdrdot":
					this.style = BorderStyle.Dotted;
					break;
				case "brdrdash":
				case "brdrdashd":
				case "brdrdashdd":
				case "brdrdashdotstr":
					this.style = BorderStyle.Dashed;
					break;
				case "brdrdashsm":
					this.style = BorderStyle.DashSmallGap;
					break;
				case "brdrdashdot":
					this.style = BorderStyle.DotDash;
					break;
				case "brdrdashdotdot":
					this.style = BorderStyle.DotDotDash;
					break;
				case "brdremboss":
					this.style = BorderStyle.ThreeDEmboss;
					break;
				case "brdrengrave":
					this.style = BorderStyle.ThreeDEngrave;
					break;
				default:
					// Any other tag name gives a single line, which covers plain \brdrs. \brdrw
					// and \brdrcf never change the style.
					this.style = BorderStyle.Single;
					break;
			}

			// The colour is worked out again after every tag, so a \brdrcf read before or after
			// the style word gives the same result.
			this.Color = this.colorIndex >= 0 ? context.ColorTable[this.colorIndex].Color : Colors.Black;
		}

		public Color Color { get; private set; }

		/// <summary>The border read, or null when no border control word came for it.</summary>
		public Border GetBorder()
		{
			if (!this.IsSet)
			{
				return null;
			}

			// Example: \brdrw15 is 15 twips, which is 1 DIP. With no width, the thickness is 1.
			float thickness = this.width >= 0 ? Unit.TwipToDipF(this.width) : 1f;
			return new Border(thickness, this.style, this.Color);
		}
	}

	public class RtfBorders
	{
		public RtfBorders()
		{
			this.Top = new RtfBorder();
			this.Left = new RtfBorder();
			this.Bottom = new RtfBorder();
			this.Right = new RtfBorder();
			this.InnerHorizontal = new RtfBorder();
			this.InnerVertical = new RtfBorder();
			this.DiagonalLowerLeft = new RtfBorder();
			this.DiagonalUpperLeft = new RtfBorder();
		}

		public RtfBorder Top { get; private set; }
		public RtfBorder Left { get; private set; }
		public RtfBorder Bottom { get; private set; }
		public RtfBorder Right { get; private set; }
		public RtfBorder InnerHorizontal { get; private set; }
		public RtfBorder InnerVertical { get; private set; }
		public RtfBorder DiagonalLowerLeft { get; private set; }
		public RtfBorder DiagonalUpperLeft { get; private set; }

		public bool IsSet
		{
			// Only the four outer and two inner borders count. A border with just diagonal tags
			// reads as not set.
			get { return this.Top.IsSet || this.Left.IsSet || this.Bottom.IsSet || this.Right.IsSet || this.InnerHorizontal.IsSet || this.InnerVertical.IsSet; }
		}

		private static Border Get(RtfBorder border)
		{
			// Sides with no border become explicit None borders rather than null.
			return border.GetBorder() ?? new Border(BorderStyle.None);
		}

		public TableBorders ToTableBorders()
		{
			// The arguments go in the order left, top, right, bottom, inner horizontal, inner
			// vertical.
			return new TableBorders(Get(this.Left), Get(this.Top), Get(this.Right), Get(this.Bottom), Get(this.InnerHorizontal), Get(this.InnerVertical));
		}

		public TableCellBorders ToTableCellBorders()
		{
			return new TableCellBorders(Get(this.Left), Get(this.Top), Get(this.Right), Get(this.Bottom));
		}
	}

	/// <summary>The properties of one cell of the row being defined (up to its \cellx).</summary>
	public class RtfCellStyle
	{
		public RtfCellStyle()
		{
			this.ResetDefaults();
		}

		public RadVerticalAlignment VerticalAlignment { get; set; }
		public Color? Background { get; set; }
		public Color? SecondBackground { get; set; }
		public int ShandingPercent { get; set; }
		/// <summary>
		/// Right edge of the cell in twips. It stays null until \cellx, and then
		/// ApplyCellProperties uses it for width and the next cell's start.
		/// </summary>
		public int? CellXBoundry { get; set; }
		/// <summary>
		/// Once set, the next EnsureCurrentCellStyle starts a new cell style instead of changing
		/// this one.
		/// </summary>
		public bool IsLocked { get; set; }
		public int PreferredWidthValue { get; set; }
		public int PreferredWidthUnitType { get; set; }
		public bool IsFirstInHorizontalRange { get; set; }
		public bool IsInHorizontalRange { get; set; }
		public bool IsFirstInVerticalRange { get; set; }
		public bool IsInVerticalRange { get; set; }
		public RtfSides Padding { get; private set; }
		public RtfBorders Borders { get; private set; }

		/// <summary>
		/// CellXBoundry and IsLocked are not touched here. Padding and borders are replaced with
		/// fresh objects.
		/// </summary>
		public void ResetDefaults()
		{
			this.VerticalAlignment = RadVerticalAlignment.Top;
			this.Background = null;
			this.SecondBackground = null;
			this.ShandingPercent = 0;
			this.PreferredWidthValue = 0;
			this.PreferredWidthUnitType = 0;
			this.IsFirstInHorizontalRange = this.IsInHorizontalRange = false;
			this.IsFirstInVerticalRange = this.IsInVerticalRange = false;
			this.Padding = new RtfSides();
			this.Borders = new RtfBorders();
		}
	}

	/// <summary>The row being defined: \trowd ... \cellx of each cell.</summary>
	public class RtfRowStyle
	{
		/// <summary>
		/// Kept in definition order. HandleRowEnd matches entry i to the i-th cell of the row.
		/// </summary>
		private readonly List<RtfCellStyle> cells = new List<RtfCellStyle>();

		public RtfRowStyle()
		{
			this.Borders = new RtfBorders();
			this.DefaultCellSpacing = new RtfSides();
			this.CellPadding = new RtfSides();
			this.AutoFit = TableLayoutMode.AutoFit;
			this.TableHorizontalAlignment = RadHorizontalAlignment.Left;
		}

		public IList<RtfCellStyle> Cells
		{
			get { return this.cells; }
		}

		/// <summary>
		/// Null until the first cell property of the row definition.
		/// </summary>
		public RtfCellStyle CurrentCellStyle { get; private set; }
		public RtfBorders Borders { get; private set; }
		public RtfSides DefaultCellSpacing { get; private set; }
		public RtfSides CellPadding { get; private set; }
		public FlowDirection FlowDirection { get; set; }
		public StyleDefinition TableStyleDefinition { get; set; }
		/// <summary>
		/// Left edge of the row in twips. It is the starting boundary for the first cell's width
		/// and, without a twips indent, the table indent.
		/// </summary>
		public int TableRowPosition { get; set; }
		public int TableIndentValue { get; set; }
		public int TableIndentType { get; set; }
		public RadHorizontalAlignment TableHorizontalAlignment { get; set; }
		public double RowHeight { get; set; }
		public int PreferredWidthValue { get; set; }
		public int PreferredWidthUnitType { get; set; }
		/// <summary>
		/// Used as DIP by ApplyTableProperties, both for the indent and, cut to an int, for left
		/// and right cell padding.
		/// </summary>
		public double DefaultCellPadding { get; set; }
		public TableLayoutMode AutoFit { get; set; }

		/// <summary>Cell properties after a \cellx belong to the next cell.</summary>
		public void EnsureCurrentCellStyle()
		{
			// A cell style locked by its \cellx is never changed again; the next cell property
			// creates the next cell's style.
			if (this.CurrentCellStyle == null || this.CurrentCellStyle.IsLocked)
			{
				this.CurrentCellStyle = new RtfCellStyle();
				this.cells.Add(this.CurrentCellStyle);
			}
		}

		internal static TableWidthUnit ToWidthUnit(int unitType, int value)
		{
			// Example: type 2 with 5000 gives 100 percent, and type 3 with 1440 gives a fixed one
			// inch in DIP. Any other type returns null, so the caller falls back to its own width.
			switch (unitType)
			{
				case 2: // fiftieths of a percent
					return new TableWidthUnit(TableWidthUnitType.Percent, value / 50.0);
				case 3: // twips
					return new TableWidthUnit(TableWidthUnitType.Fixed, Unit.TwipToDip(value));
				default:
					return null;
			}
		}
	}
}
