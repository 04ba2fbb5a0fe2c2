/*
 * Groups consecutive span layout boxes into runs and draws one underline under each run. A run
 * shares underline type, layout line, fore color and subscript state. Callers pass boxes to
 * AddSpanBox, which flushes the pending run when the incoming box differs from the last collected
 * one. FlushSpans must be called once more at the end to draw the final run. Flushing measures a
 * rectangle from the first box to the last and asks the first span's underline decoration for a
 * shape. It then hands a Line or Path to PdfUIElementPainter and empties the list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinForms.Documents.UI.TextDecorations;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
    class PdfUnderlineDecorator
    {
        /// <summary>
        /// Underline thickness is one sixteenth of the font size, e.g. a 12 pt span gives 0.75.
        /// </summary>
        static double GetUnderlineHeightByFontSize(double fontSize)
        {
            return fontSize / 16d;
        }

        List<SpanLayoutBox> spanBoxes;

        public PdfUnderlineDecorator()
        {
            spanBoxes = new List<SpanLayoutBox>();
        }

        /// <summary>
        /// Returns the last collected box that is not a paragraph symbol, falling back to the first
        /// box. It indexes the list, so it throws on an empty list, and callers check Count before
        /// using it.
        /// </summary>
        SpanLayoutBox LastSpanBox
        {
            get
            {
                for (int i = spanBoxes.Count - 1; i >= 0; i--)
                {
                    if (!spanBoxes[i].IsParagraphSymbol)
                    {
                        return spanBoxes[i];
                    }
                }

                return spanBoxes[0];
            }
        }

        /// <summary>
        /// The rectangle starts at the first box's left edge and baseline and ends at the right
        /// edge of the last non-paragraph box. Its height is the thickest underline in the run,
        /// e.g. spans of 12 and 24 pt give max(0.75, 1.5) = 1.5.
        /// </summary>
        Telerik.WinForms.Documents.Model.RectangleF GetRectangle()
        {
            float height = 0;
            foreach (SpanLayoutBox spanBox in this.spanBoxes)
            {
                Span span = spanBox.AssociatedSpan;
                height = (float)Math.Max(height, GetUnderlineHeightByFontSize(span.CalculateFinalFontSize()));
            }

            var firstSpanRectangle = PdfHelper.GetPageRelativeRectangle(spanBoxes[0]);
            var rectangle = new Model.RectangleF()
            {
                X = firstSpanRectangle.X,
                Y = 
                firstSpanRectangle.Top + this.spanBoxes[0].BaselineOffset,
                Width = PdfHelper.GetPageRelativeRectangle(this.LastSpanBox).Right - firstSpanRectangle.Left,
                Height = height
            };

            // A run whose first span is subscript is lowered by one sixth of the first box's
            // height.
            if (this.spanBoxes[0].AssociatedSpan.BaselineAlignment == BaselineAlignment.Subscript)
            {
                rectangle.Y += firstSpanRectangle.Height / 6f;
            }

            return rectangle;
        }

        /// <summary>
        /// Does nothing when no boxes are pending. A run whose first span has no underline is
        /// discarded without drawing. Either way the list ends empty, so the next box starts a new
        /// run.
        /// </summary>
        public void FlushSpans(PdfContentsWriter writer)
        {
            if(this.spanBoxes.Count == 0)
                return;
            if(this.spanBoxes[0].AssociatedSpan.UnderlineDecoration == UnderlineTypes.None)
            {
                this.spanBoxes.Clear();
                return;
            }

            var rectangle = this.GetRectangle();
            Color color = this.spanBoxes[0].AssociatedSpan.ForeColor;
            // The decoration type decides the shape. Only Line and Path results can be painted,
            // and anything else throws.
            var uiElement = this.spanBoxes[0].AssociatedSpan.UnderlineDecoration.CreateDecorationUI(rectangle, color);
            if (uiElement is Line)
            {
                PdfUIElementPainter.Paint(writer, (Line)uiElement);
            }
            else if (uiElement is Path)
            {
                PdfUIElementPainter.Paint(writer, (Path)uiElement);
            }
            else
            {
                throw new NotSupportedException("Underline UIElement type " + uiElement.GetType().Name + " is not supported");
            }
            this.spanBoxes.Clear();
        }

        /// <summary>
        /// A run is broken by a change of underline type, layout line, or fore color, or by
        /// entering or leaving subscript. A change between superscript and normal text does not
        /// break it.
        /// </summary>
        bool ShouldFlush(SpanLayoutBox spanBox)
        {
            var lastSpan = this.LastSpanBox.AssociatedSpan;
            var span = spanBox.AssociatedSpan;
            if (span.UnderlineDecoration != lastSpan.UnderlineDecoration)
            {
                return true;
            }
            if (spanBox.LineInfo != LastSpanBox.LineInfo)
            {
                return true;
            }
            var color = span.ForeColor;
            if (!color.Equals(lastSpan.ForeColor))
            {
                return true;
            }

            if (span.BaselineAlignment == BaselineAlignment.Subscript
                && lastSpan.BaselineAlignment != BaselineAlignment.Subscript
                || span.BaselineAlignment != BaselineAlignment.Subscript
                && lastSpan.BaselineAlignment == BaselineAlignment.Subscript)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Paragraph symbols are never collected. The first box starts a run without any
        /// comparison, because ShouldFlush reads LastSpanBox and needs at least one entry.
        /// </summary>
        public void AddSpanBox(PdfContentsWriter writer, SpanLayoutBox span)
        {
            if(span.IsParagraphSymbol)
                return;
            if(this.spanBoxes.Count == 0)
            {
                this.spanBoxes.Add(span);
                return;
            }
            if(this.ShouldFlush(span))
            {
                this.FlushSpans(writer);
            }
            this.spanBoxes.Add(span);
        }
    }
}
