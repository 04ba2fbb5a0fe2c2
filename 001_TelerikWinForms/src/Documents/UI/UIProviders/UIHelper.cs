/*
 * Builds the text blocks and runs that the rich text editor's UI layers draw for span,
 * formatting-symbol, space and tab layout boxes. Each factory method gets an element from the
 * context's UI registry, fills in its text, font and colour from the span, and places it at the
 * box's rectangle shifted by the view offset. GetSpanUIProperties is shared by the span factories
 * so that tracked insertions and deletions are drawn with revision formatting. Separate helpers
 * place images and floating blocks, handle hyperlinks inside a table of contents, and wrap tooltip
 * text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Linq.Expressions;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextBlocks;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
	internal static class UIHelper
	{
		/// <summary>
		/// Measures one space in SpaceFont at size 100 and stores 100 divided by its width as font
		/// size per unit of width. For example, a measured width of 25 gives SpaceFactor 4, which
		/// CreateSpaceRun relies on.
		/// </summary>
		static UIHelper()
		{
			double baseFontSize = 100;
			BoxMeasurementInfo spaceInfo = RadTextMeasurer.Measure(UIHelper.SpaceChar, new Span(UIHelper.SpaceChar) { FontSize = baseFontSize, FontFamily = UIHelper.SpaceFont }, Telerik.WinForms.Documents.Core.TextMeasurer.SubStringPosition.None);
			UIHelper.SpaceFactor = baseFontSize / spaceInfo.Size.Width;
		}

		public static readonly Size TabTextBlockSize = new Size(16, 18);
		static readonly FontFamily TabFont = new FontFamily("Arial");
		static readonly double TabFontSize = 16;
		static readonly FontFamily SpaceFont = new FontFamily("Arial");
		/// <summary>
		/// Assigned only in the static constructor, so it is ready before any factory method runs.
		/// </summary>
		static readonly double SpaceFactor;
		internal static readonly string SpaceChar = " ";
		/// <summary>
		/// Shown in place of a space when a Space formatting symbol is drawn.
		/// </summary>
		static readonly string SpaceVisualChar = "\u2219";
		/// <summary>
		/// Tooltip wrapping limits: rows are cut at 96 characters, and output stops once more than
		/// 10 rows have been written.
		/// </summary>
		static readonly int ToolTipMaxRowLength = 96;
		static readonly int ToolTipMaxRows = 10;
		static readonly string ToolTipLinesSeparator = " ";
		static readonly string ToolTipEndOfMessageWhenCutted = "...";

		/// <summary>
		/// Styles the block with ApplySpanStyle, then positions it in view coordinates; a box at X
		/// 120 with view offset X 20 gets Left 100.
		/// </summary>
		public static IRadTextBlock CreateTextBlock(SpanLayoutBox spanBox, UILayerUpdateContext context)
		{
			IRadTextBlock textBlock = context.UIRegistry.CreateTextBlock();

			Span span = spanBox.AssociatedSpan;
			ApplySpanStyle(textBlock, span, spanBox, context);

			UIHelper.SetTextBlockPosition(textBlock, spanBox.ControlBoundingRectangle.X - context.ViewOffset.X, spanBox.ControlBoundingRectangle.Y - context.ViewOffset.Y);

			return textBlock;
		}

		/// <summary>
		/// Returns the span's own properties unless there is a context, its presenter is owned by a
		/// RadRichTextBox, and the span lies in a revision range; then it returns a styled clone,
		/// so the document's span is never altered.
		/// </summary>
		public static SpanProperties GetSpanUIProperties(UILayerUpdateContext context, Span span)
		{
			SpanProperties result = span.SpanProperties;
			if (context == null)
			{
				return result;
			}

			RadRichTextBox editor = context.Presenter.Owner as RadRichTextBox;
			if(editor == null)
			{
				return result;
			}

			RevisionRangeStart revisionRangeStart = editor.Document.GetCurrentRevisionRangeInBlockContainer<RevisionRangeStart>(span, false);
			if (revisionRangeStart != null)
			{
				Span spanClone = new Span();
				SpanProperties spanCloneProperties = new SpanProperties(spanClone);
				// Copies only values whose source is not Default, so the clone keeps its own
				// defaults for the rest before the author-specific revision properties are
				// applied.
				spanCloneProperties.CopyAllPropertiesFrom(result, (RadValueSource valueSource) => valueSource != RadValueSource.Default);
				if (revisionRangeStart is InsertRangeStart)
				{
					string author = (revisionRangeStart as InsertRangeStart).RevisionInfo.Author;
					editor.TrackChangesOptions.SetInsertedTextProperties(author, spanCloneProperties);
				}
				else if (revisionRangeStart is DeleteRangeStart)
				{
					string author = (revisionRangeStart as DeleteRangeStart).RevisionInfo.Author;
					editor.TrackChangesOptions.SetDeletedTextProperties(author, spanCloneProperties);
				}
				result = spanCloneProperties;
			}

			return result;
		}

		/// <summary>
		/// Font size comes from the span's final size, not from the revision-adjusted properties,
		/// so track-changes formatting changes family, weight, style and colour but not size; width
		/// and height come from the box.
		/// </summary>
		public static void ApplySpanStyle(IRadTextBlock textBlock, Span span, SpanLayoutBox spanBox, UILayerUpdateContext context)
		{
			SpanProperties spanProperties = UIHelper.GetSpanUIProperties(context, span);

			textBlock.ClearInlines();
			textBlock.FontFamily = spanProperties.FontFamily;
			textBlock.FontSize = span.CalculateFinalFontSize();
			textBlock.FontWeight = spanProperties.FontWeight;
			textBlock.FontStyle = spanProperties.FontStyle;
			textBlock.FlowDirection = spanProperties.FlowDirection;
			textBlock.ForegroundColor = spanProperties.ForeColor;
			textBlock.Text = spanBox.Text;
			textBlock.Width = spanBox.ControlBoundingRectangle.Width;
			textBlock.Height = spanBox.ControlBoundingRectangle.Height;
		}

		/// <summary>
		/// Unlike span blocks, width and height are NaN rather than the box size, and text and font
		/// depend on the kind of symbol.
		/// </summary>
		public static IRadTextBlock CreateFormattingSymbolTextBlock(FormattingSymbolLayoutBox symbolBox, UILayerUpdateContext context)
		{
			IRadTextBlock textBlock = context.UIRegistry.CreateTextBlock();

			Span span = symbolBox.AssociatedSpan;

			textBlock.ClearInlines();

			textBlock.FlowDirection = span.FlowDirection;
			textBlock.ForegroundColor = span.ForeColor;
			textBlock.Text = (symbolBox.FormattingSymbol == FormattingSymbols.Space ? UIHelper.SpaceVisualChar : symbolBox.Text);
			textBlock.Width = double.NaN;
			textBlock.Height = double.NaN;

			// Tabs always use Arial 16, normal weight and style; this branch assumes the span's
			// parent is a Paragraph.
			if (symbolBox.FormattingSymbol == FormattingSymbols.Tab)
			{
				textBlock.FontFamily = UIHelper.TabFont;
				textBlock.FontSize = UIHelper.TabFontSize;
				textBlock.FontWeight = FontWeights.Normal;
				textBlock.FontStyle = FontStyles.Normal;

				// In right-to-left paragraphs the tab glyph is mirrored by a horizontal -1 scale
				// about its top centre.
				if (((Paragraph)symbolBox.AssociatedSpan.Parent).FlowDirection == FlowDirection.RightToLeft)
				{
					textBlock.GetUIElement().RenderTransformOrigin = new Point(0.5, 0);
					textBlock.GetUIElement().RenderTransform = new ScaleTransform() { ScaleX = -1 };
				}
			}
			else
			{
				// Inside this branch the symbol is never a Tab, so these conditions always pick
				// the span's family and final font size.
				textBlock.FontFamily = symbolBox.FormattingSymbol == FormattingSymbols.Tab ? UIHelper.TabFont : span.FontFamily;
				textBlock.FontSize = symbolBox.FormattingSymbol == FormattingSymbols.Tab ? UIHelper.TabFontSize : span.CalculateFinalFontSize();
				textBlock.FontWeight = span.FontWeight;
				textBlock.FontStyle = span.FontStyle;

				// Section and page breaks replace the text and font set above with break text in
				// the document's break font.
				if (symbolBox.IsSectionBreak || symbolBox.IsPageBreak)
				{
					SetupBreakTextBlock(symbolBox, textBlock);
				}
				else if (symbolBox.IsParagraphEnd)
				{
					// Paragraph-end marks use merged properties: all paragraph-symbol values, then
					// the style's non-default values, then the local values again so local
					// settings win over the style.
					ParagraphProperties paragraphProperties = ((Paragraph)span.Parent).ParagraphProperties;
					SpanProperties paragraphSymbolProperties = paragraphProperties.ParagraphSymbolProperties;
					Span spanClone = new Span();
					SpanProperties spanCloneProperties = new SpanProperties(spanClone);
					spanCloneProperties.CopyAllPropertiesFrom(paragraphSymbolProperties);
					if(paragraphSymbolProperties.Style != null)
					{
						spanCloneProperties.CopyAllPropertiesFrom(paragraphSymbolProperties.Style.SpanProperties, (RadValueSource valueSource) => valueSource != RadValueSource.Default);
					}
					spanCloneProperties.CopyAllPropertiesFrom(paragraphSymbolProperties, (RadValueSource valueSource) => valueSource == RadValueSource.Local);
					textBlock.FontFamily = spanCloneProperties.FontFamily;
					textBlock.FontWeight = spanCloneProperties.FontWeight;
					textBlock.FontStyle = spanCloneProperties.FontStyle;
					textBlock.ForegroundColor = spanCloneProperties.ForeColor;
					// A temporary span holds only size and baseline alignment, so the final size
					// is calculated from both of them.
					Span spanClone1 = new Span();
					spanClone1.FontSize = spanCloneProperties.FontSize;
					spanClone1.BaselineAlignment = spanCloneProperties.BaselineAlignment;
					textBlock.FontSize = spanClone1.CalculateFinalFontSize();
				}
			}

			UIHelper.SetTextBlockPosition(textBlock, symbolBox.ControlBoundingRectangle.X - context.ViewOffset.X, symbolBox.ControlBoundingRectangle.Y - context.ViewOffset.Y);

			return textBlock;
		}

		private static void SetupBreakTextBlock(FormattingSymbolLayoutBox symbolBox, IRadTextBlock textBlock)
		{
			textBlock.Text = BreaksUIHelper.GetBreakText(symbolBox);
			textBlock.FontFamily = RadDocument.DefaultBreakFontFamily;
			textBlock.FontSize = RadDocument.DefaultBreakFontSize;
			textBlock.FontWeight = FontWeights.Normal;
			textBlock.FontStyle = FontStyles.Normal;
		}

		/// <summary>
		/// Draws a transparent space whose font size scales the gap to width; with SpaceFactor 4, a
		/// gap of 10 gives size 40. Runs come from the space-run pool.
		/// </summary>
		public static IRadRun CreateSpaceRun(float gapWidth, UILayerUpdateContext context)
		{
			IRadRun textBlock = context.UIRegistry.CreateRun(ObjectPool.PoolId.SpaceRunPool);
			textBlock.Text = UIHelper.SpaceChar;
			textBlock.FontFamily = UIHelper.SpaceFont;
			textBlock.FontSize = gapWidth * UIHelper.SpaceFactor;
			textBlock.FlowDirection = FlowDirection.LeftToRight;
			textBlock.FontWeight = FontWeights.Normal;
			textBlock.FontStyle = FontStyles.Normal;
			textBlock.ForegroundColor = Colors.Transparent;

			return textBlock;
		}

		/// <summary>
		/// Fills the tab with as many whole leader symbols as fit its desired width; a width of 50
		/// with a 4-wide dot gives 12 dots. With no leader the text stays empty.
		/// </summary>
		public static IRadTextBlock CreateTabRun(FormattingSymbolLayoutBox formattingSymbolLayoutBox, UILayerUpdateContext context)
		{
			IRadTextBlock tabRun = context.UIRegistry.CreateTextBlock();
			tabRun.Width = double.NaN;
			Span associatedSpan = formattingSymbolLayoutBox.AssociatedSpan;
			string leaderSymbol = GetLeaderSymbol(formattingSymbolLayoutBox.TabStop.TabStopLeader);
			BoxMeasurementInfo leaderSymbolInfo = RadTextMeasurer.Measure(leaderSymbol, associatedSpan.FontSize, associatedSpan.FontFamily, associatedSpan.FontWeight, associatedSpan.FontStyle);
			StringBuilder sb = new StringBuilder("");
			if (leaderSymbol != string.Empty)
			{
				// The cast truncates, so any leftover width stays blank.
				int repeatTimes = (int)(formattingSymbolLayoutBox.DesiredSize.Width / leaderSymbolInfo.Size.Width);
				for (int i = 0; i < repeatTimes; i++)
				{
					sb.Append(leaderSymbol);
				}
			}
			tabRun.Text = sb.ToString();
			tabRun.FontFamily = associatedSpan.FontFamily;
			tabRun.FontSize = associatedSpan.CalculateFinalFontSize();
			tabRun.FontWeight = associatedSpan.FontWeight;
			tabRun.FontStyle = associatedSpan.FontStyle;
			// Decimal tabs are forced left-to-right whatever the span's direction.
			tabRun.FlowDirection = formattingSymbolLayoutBox.IsDecimal ? FlowDirection.LeftToRight : associatedSpan.FlowDirection;
			tabRun.ForegroundColor = associatedSpan.ForeColor;
			return tabRun;
		}

		/// <summary>
		/// Values with no listed case return an empty string, which CreateTabRun treats as no
		/// leader.
		/// </summary>
		private static string GetLeaderSymbol(TabStopLeader tabStopLeader)
		{
			switch (tabStopLeader)
			{
				case TabStopLeader.Dot:
					return ".";
				case TabStopLeader.Hyphen:
					return "-";
				case TabStopLeader.Underscore:
					return "_";
				case TabStopLeader.MiddleDot:
					return "\u2219";
				default:
					return "";
			}
		}

		/// <summary>
		/// Uses revision-aware properties like ApplySpanStyle, but returns a pooled run; decimal
		/// boxes are forced left-to-right.
		/// </summary>
		public static IRadRun CreateRun(SpanLayoutBox spanBox, UILayerUpdateContext context)
		{
			IRadRun textRun = context.UIRegistry.CreateRun(ObjectPool.PoolId.RunPool);

			Span span = spanBox.AssociatedSpan;
			double fontSize = span.CalculateFinalFontSize();
			SpanProperties spanProperties = UIHelper.GetSpanUIProperties(context, span);
			textRun.Text = spanBox.Text;
			textRun.FontFamily = spanProperties.FontFamily;
			textRun.FontSize = fontSize;
			textRun.FontWeight = spanProperties.FontWeight;
			textRun.FontStyle = spanProperties.FontStyle;
			textRun.FlowDirection = (spanBox.IsDecimal ? FlowDirection.LeftToRight : span.FlowDirection);
			textRun.ForegroundColor = spanProperties.ForeColor;

			return textRun;
		}

		/// <summary>
		/// Takes every property straight from the span, with no revision formatting and no
		/// position.
		/// </summary>
		public static IRadRun CreateRun(string text, Span span, UILayerUpdateContext context)
		{
			IRadRun textRun = context.UIRegistry.CreateRun(ObjectPool.PoolId.RunPool);
			textRun.Text = text;
			textRun.FontFamily = span.FontFamily;
			textRun.FontSize = span.CalculateFinalFontSize();
			textRun.FontWeight = span.FontWeight;
			textRun.FontStyle = span.FontStyle;
			textRun.FlowDirection = span.FlowDirection;
			textRun.ForegroundColor = span.ForeColor;

			return textRun;
		}

		/// <summary>
		/// Images are centred in their box at their own size; a 100x60 box holding an 80x40 image
		/// gives offsets 10 and 10. For floating blocks the result of the content box is returned
		/// instead.
		/// </summary>
		public static Rect GetUIElementRectangle(LayoutBox box)
		{
			Rect elementRectangle = box.ControlBoundingRectangle.ToRect();

			ImageLayoutBox imageBox = box as ImageLayoutBox;
			if (imageBox != null)
			{
				Size imageSize = imageBox.AssociatedInlineImage.Size;

				double imageLeftPosOffset = (elementRectangle.Width - imageSize.Width) / 2.0;
				double imageTopPosOffset = (elementRectangle.Height - imageSize.Height) / 2.0;

				elementRectangle = new Rect(elementRectangle.X + imageLeftPosOffset, elementRectangle.Y + imageTopPosOffset, imageSize.Width, imageSize.Height);
			}

			FloatingBlockLayoutBox floatingBlockBox = box as FloatingBlockLayoutBox;
			if (floatingBlockBox != null)
			{
				elementRectangle = UIHelper.GetUIElementRectangle(floatingBlockBox.ContentBox);
			}

			return elementRectangle;
		}

		/// <summary>
		/// Acts only when the span's fore colour comes from a style: it uses the paragraph style's
		/// fore colour, or the property default if that has none.
		/// </summary>
		internal static void OverrideHyperlinkStyle(Span span, IRadTextBlock textBlock)
		{
			if (span.GetPropertyValueSource(Span.ForeColorProperty) == RadValueSource.Style)
			{
				Color? color = null;
				Paragraph paragraph = (Paragraph)span.Parent;

				if (paragraph != null && paragraph.Style != null)
				{
					color = paragraph.Style.GetPropertyValue(Span.ForeColorProperty) as Color?;
				}

				if (!color.HasValue)
				{
					color = Span.ForeColorProperty.DefaultValue;
				}

				if (color.HasValue)
				{
					textBlock.ForegroundColor = color.Value;
				}
			}
		}

		/// <summary>
		/// True only for spans with the hyperlink style name that lie inside a table of contents
		/// field.
		/// </summary>
		internal static bool ShouldOverrideHyperlinkStyle(Span span)
		{
			if (span.StyleName != RadDocumentDefaultStyles.HyperlinkStyleName)
			{
				return false;
			}

			return TableOfContentsField.IsInsideToc(span, false);
		}

		internal static void SetCanvasPosition(Telerik.WinControls.RichTextEditor.UI.UIElement element, double left, double top)
		{
			Canvas.SetLeft(element, left);
			Canvas.SetTop(element, top);
		}

		internal static void SetTextBlockPosition(IRadTextBlock textBlock, double left, double top)
		{
			textBlock.Left = left;
			textBlock.Top = top;
		}

		/// <summary>
		/// Joins the message's lines with a space and cuts the text into rows of 96 characters,
		/// carrying any remainder into the next line. A 250-character single line becomes rows of
		/// 96, 96 and 59.
		/// </summary>
		internal static string WrapToolTipMessage(string message)
		{
			var messageLines = message.Split(new[] { Environment.NewLine }, StringSplitOptions.None);
			var sb = new StringBuilder();
			var lineBuilder = new StringBuilder();
			var rowsCount = 0;
			foreach (var line in messageLines)
			{
				lineBuilder.Append(line);
				lineBuilder.Append(ToolTipLinesSeparator);
				while (lineBuilder.Length > ToolTipMaxRowLength)
				{
					sb.AppendLine(lineBuilder.ToString().Substring(0, ToolTipMaxRowLength));
					lineBuilder.Remove(0, ToolTipMaxRowLength);
					rowsCount++;
					if (rowsCount > ToolTipMaxRows)
					{
						// Once more than ten rows are written, drops the last six characters of
						// the output, including the line break just added, and ends with "...".
						sb.Remove(sb.Length - 6, 6);
						sb.Append(ToolTipEndOfMessageWhenCutted);
						return sb.ToString();
					}
				}
			}
			// The remainder is always appended with its trailing separator and a line break; an
			// empty message gives a single space and a line break.
			sb.AppendLine(lineBuilder.ToString());
			return sb.ToString();
		}
	}
}
