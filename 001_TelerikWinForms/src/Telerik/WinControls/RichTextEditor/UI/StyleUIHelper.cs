/*
 * Reduces the formatting of the editor's selection to a single value for display. Span queries
 * take the distinct spans behind the selected span layout boxes, skip formatting-symbol boxes, and
 * compare each span's value with the first one's. Paragraph queries use the selected paragraphs,
 * or the caret's paragraph when nothing is selected. Each call reads the document again, and
 * nothing is kept between calls.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The formatting the mini toolbar shows for the selection: a value when every selected span
    /// (or paragraph) has the same one, null when they differ. With nothing selected the editor's
    /// current editing style is read.
    /// </summary>
    internal class StyleUIHelper
    {
        private readonly RadRichTextBox editor;

        public StyleUIHelper(RadRichTextBox editor)
        {
            this.editor = editor;
        }

        private List<Span> GetSelectedSpans()
        {
            RadDocument document = this.editor.Document;
            // A missing document and an empty selection both give no spans, which sends the
            // callers to their fallback.
            if (document == null || document.Selection.IsEmpty)
            {
                return new List<Span>();
            }

            // Distinct keeps a span once even when several selected boxes point at it.
            return document.Selection.GetSelectedBoxes<SpanLayoutBox>()
                .Where(b => !(b is FormattingSymbolLayoutBox))
                .Select(b => b.AssociatedSpan)
                .Where(s => s != null)
                .Distinct()
                .ToList();
        }

        /// <summary>
        /// Restricted to value types so that null can mean the spans disagree. For example, spans
        /// sized 11, 11 and 14 give first = 11, All fails, and the result is null.
        /// </summary>
        private T? GetCommonSpanValue<T>(System.Func<Span, T> spanValue, System.Func<Telerik.WinForms.Documents.Model.Styles.SpanProperties, T> styleValue) where T : struct
        {
            List<Span> spans = this.GetSelectedSpans();
            if (spans.Count == 0)
            {
                // The style fallback also runs when there is no document. It yields null only when
                // there is no current editing style.
                return this.editor.CurrentEditingStyle != null ? styleValue(this.editor.CurrentEditingStyle.SpanProperties) : (T?)null;
            }

            T first = spanValue(spans[0]);
            // For doubles the default comparer is exact, so 11 and 11.0000001 count as different
            // sizes.
            return spans.All(s => EqualityComparer<T>.Default.Equals(spanValue(s), first)) ? first : (T?)null;
        }

        public FontWeight? GetFontWeightOfSpanStyle()
        {
            return this.GetCommonSpanValue(s => s.FontWeight, p => p.FontWeight);
        }

        public FontStyle? GetFontStyleOfSpanStyle()
        {
            return this.GetCommonSpanValue(s => s.FontStyle, p => p.FontStyle);
        }

        public double? GetFontSizeOfSpanStyle()
        {
            return this.GetCommonSpanValue(s => s.FontSize, p => p.FontSize);
        }

        public bool? GetUnderline()
        {
            // Each decoration is turned into a bool before comparing, so two different non-none
            // underline kinds both count as underlined and agree.
            return this.GetCommonSpanValue(s => IsUnderlined(s.UnderlineDecoration), p => IsUnderlined(p.UnderlineDecoration));
        }

        /// <summary>
        /// FontFamily is a reference type, so it cannot use the struct-only helper and repeats its
        /// steps with object.Equals.
        /// </summary>
        public FontFamily GetFontFamilyOfSpanStyle()
        {
            List<Span> spans = this.GetSelectedSpans();
            if (spans.Count == 0)
            {
                return this.editor.CurrentEditingStyle != null ? this.editor.CurrentEditingStyle.SpanProperties.FontFamily : null;
            }

            FontFamily first = spans[0].FontFamily;
            return spans.All(s => object.Equals(s.FontFamily, first)) ? first : null;
        }

        public RadTextAlignment? GetTextAlignmentOfParagraphStyle()
        {
            List<Paragraph> paragraphs = this.GetParagraphs();
            if (paragraphs.Count == 0)
            {
                // Unlike the span queries, this has no editing-style fallback. The list is empty
                // only when there is no document or the caret has no paragraph box.
                return null;
            }

            RadTextAlignment first = paragraphs[0].TextAlignment;
            return paragraphs.All(p => p.TextAlignment == first) ? first : (RadTextAlignment?)null;
        }

        public bool GetIsNumbered()
        {
            List<Paragraph> paragraphs = this.GetParagraphs();
            // The Count check matters because All over an empty list is true. Without it, having
            // no paragraph would report numbered.
            return paragraphs.Count > 0 && paragraphs.All(p => p.IsInNumberedList(this.editor.Document));
        }

        public bool GetIsBulleted()
        {
            List<Paragraph> paragraphs = this.GetParagraphs();
            return paragraphs.Count > 0 && paragraphs.All(p => p.IsInBulletedList(this.editor.Document));
        }

        private List<Paragraph> GetParagraphs()
        {
            RadDocument document = this.editor.Document;
            if (document == null)
            {
                return new List<Paragraph>();
            }

            if (!document.Selection.IsEmpty)
            {
                return document.Selection.GetSelectedParagraphs().ToList();
            }

            // With nothing selected, only the paragraph holding the caret is considered.
            ParagraphLayoutBox box = document.CaretPosition.GetCurrentParagraphBox();
            return box != null && box.AssociatedParagraph != null ? new List<Paragraph> { box.AssociatedParagraph } : new List<Paragraph>();
        }

        private static bool IsUnderlined(IUnderlineUIDecorationProvider decoration)
        {
            // A null decoration and a NoneLineDecoration both mean no underline.
            return decoration != null && !(decoration is NoneLineDecoration);
        }
    }
}
