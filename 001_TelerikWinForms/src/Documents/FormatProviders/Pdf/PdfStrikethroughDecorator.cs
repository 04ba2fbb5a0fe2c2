/*
 * Draws strikethrough lines for consecutive text spans. AddSpanBox gathers span boxes into a run
 * until one differs in strikethrough flag, color, font size, baseline alignment or line, and then
 * flushes. FlushSpans fills one rectangle from the first box's left edge to the last box's right
 * edge if the run is struck through, then empties the list. The caller must call FlushSpans after
 * the last span so the final run is drawn.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
	using System.Collections.Generic;
	using Model;
	using RadPdf;
	using Telerik.WinForms.Documents.Layout;

	internal class PdfStrikethroughDecorator
	{
		private List<SpanLayoutBox> spanBoxes;

		public PdfStrikethroughDecorator()
		{
			this.spanBoxes = new List<SpanLayoutBox>();
		}

		private SpanLayoutBox LastSpanBox
		{
			get
			{
				// Throws on an empty list, so it is read only after a count check.
				return this.spanBoxes[this.spanBoxes.Count - 1];
			}
		}

		private static double GetStrikethroughHeightByFontSize(double fontSize)
		{
			return fontSize / 16;
		}

		private RectangleF GetRectangle()
		{
			SizeF superSizeInLayoutUnits = this.spanBoxes[0].DesiredSize;
			float subscriptOffset = superSizeInLayoutUnits.Height / 2;
			if (this.spanBoxes[0].AssociatedSpan.BaselineAlignment == Model.BaselineAlignment.Superscript)
			{
				// For superscript the half-height offset is scaled by the subscript font size
				// factor.
				subscriptOffset = subscriptOffset * (float)Span.SUBSCRIPT_FONT_SIZE_FACTOR;
			}

			RectangleF pageRelativeCoordinates = PdfHelper.GetPageRelativeRectangle(this.spanBoxes[0]);

			RectangleF rectangle = new RectangleF();
			rectangle.X = pageRelativeCoordinates.X;
			rectangle.Height = (float)GetStrikethroughHeightByFontSize(this.spanBoxes[0].AssociatedSpan.CalculateFinalFontSize());
			rectangle.Y = pageRelativeCoordinates.Top + subscriptOffset + rectangle.Height;

			RectangleF prcLastBox = PdfHelper.GetPageRelativeRectangle(this.LastSpanBox);
			// If the first box starts at 50 and the last ends at 200, the width is 150.
			rectangle.Width = prcLastBox.Right - pageRelativeCoordinates.Left;
			return rectangle;
		}

		public void FlushSpans(PdfContentsWriter writer)
		{
			if (this.spanBoxes.Count == 0)
			{
				return;
			}

			// Every box in a run shares the first box's strikethrough flag, so a run without
			// strikethrough is simply discarded.
			if (!this.spanBoxes[0].AssociatedSpan.Strikethrough)
			{
				this.spanBoxes.Clear();
				return;
			}

			RectangleF rectangle = this.GetRectangle();
			writer.FillRectangle(this.spanBoxes[0].AssociatedSpan.ForeColor, rectangle);

			this.spanBoxes.Clear();
		}

		private bool ShouldFlush(SpanLayoutBox spanBox)
		{
			if (spanBox.AssociatedSpan.Strikethrough != this.LastSpanBox.AssociatedSpan.Strikethrough)
			{
				return true;
			}

			if (spanBox.AssociatedSpan.ForeColor != this.LastSpanBox.AssociatedSpan.ForeColor)
			{
				return true;
			}

			if (spanBox.AssociatedSpan.CalculateFinalFontSize() != this.LastSpanBox.AssociatedSpan.CalculateFinalFontSize())
			{
				return true;
			}

			if (spanBox.AssociatedSpan.BaselineAlignment != this.LastSpanBox.AssociatedSpan.BaselineAlignment)
			{
				return true;
			}

			// Splitting on line keeps each rectangle on a single text line.
			if (spanBox.LineInfo != this.LastSpanBox.LineInfo)
			{
				return true;
			}

			return false;
		}

		public void AddSpanBox(PdfContentsWriter writer, SpanLayoutBox span)
		{
			// The first box starts a run without any comparison.
			if (this.spanBoxes.Count == 0)
			{
				this.spanBoxes.Add(span);
				return;
			}

			if (this.ShouldFlush(span))
			{
				this.FlushSpans(writer);
			}

			this.spanBoxes.Add(span);
		}
	}
}
