/*
 * Changes the formatting of the spans in the selection by calling ChangeSpan once for each span
 * the document's span update hands over. Before the change, the selected paragraphs are
 * deep-copied and keyed by their index path from the document root. Undo resolves each path in the
 * current document and replaces that paragraph's inlines with fresh copies of the saved ones.
 * Subclasses decide only what happens to one span: set one property to the context's value through
 * a setter, clear the span's own properties, or step its font size along a fixed list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.Commands.Styles.Spans
{
    /// <summary>
    /// Context of a change to the selected text's formatting (the word at the caret when nothing is selected).
    /// Undo puts back copies of the paragraphs taken before the change, since the change splits spans.
    /// </summary>
    internal class ChangeSpanStyleCommandBaseContext : DocumentCommandContextBase
    {
        public ChangeSpanStyleCommandBaseContext(RadDocument document)
            : base(document)
        {
        }

        /// <summary>
        /// Saved copies of the selected paragraphs, keyed by index path. PreserveStateBeforeExecute
        /// fills it and UndoOverride reads it.
        /// </summary>
        public Dictionary<HierarchicalIndex, Paragraph> OldParagraphs { get; set; }
    }

    internal class ChangeSpanStylePropertyCommandContext<TProperty> : ChangeSpanStyleCommandBaseContext
    {
        public ChangeSpanStylePropertyCommandContext(RadDocument document, TProperty newValue)
            : base(document)
        {
            this.NewValue = newValue;
        }

        public TProperty NewValue { get; private set; }
    }

    internal class IncrementalChangeSpanFontSizeCommandContext : ChangeSpanStyleCommandBaseContext
    {
        public IncrementalChangeSpanFontSizeCommandContext(RadDocument document, bool isIncrement)
            : base(document)
        {
            this.IsIncrement = isIncrement;
        }

        public bool IsIncrement { get; private set; }
    }

    internal abstract class ChangeSpanStyleCommandBase<TContext> : UndoableDocumentCommandBase<TContext>
        where TContext : ChangeSpanStyleCommandBaseContext
    {
        protected abstract void ChangeSpan(Span span, TContext context);

        protected override void PreserveStateBeforeExecute(TContext context)
        {
            // Each call makes a new dictionary, so anything saved earlier is dropped. A paragraph
            // that is met twice keeps one entry under its index.
            context.OldParagraphs = new Dictionary<HierarchicalIndex, Paragraph>();
            foreach (Paragraph paragraph in CommandHelper.GetSelectedParagraphs(context.Document))
            {
                context.OldParagraphs[GetIndex(paragraph)] = (Paragraph)paragraph.CreateDeepCopy();
            }
        }

        protected override void ExecuteOverride(TContext context)
        {
            context.Document.UpdateSelectedSpansStylePublicSubstitute(span =>
            {
                // The same change runs for every span handed over. The lambda returns the span it
                // was given, changed, rather than a new one.
                this.ChangeSpan(span, context);
                return span;
            });
        }

        protected override void UndoOverride(TContext context)
        {
            context.Document.BeginStructureChange();
            foreach (KeyValuePair<HierarchicalIndex, Paragraph> old in context.OldParagraphs)
            {
                // The index is resolved against the document as it is now. A path that no longer
                // leads to a paragraph is skipped, and that paragraph keeps its current inlines.
                Paragraph paragraph = old.Key.GetElement<Paragraph>(context.Document);
                if (paragraph == null)
                {
                    continue;
                }

                paragraph.Inlines.Clear();
                foreach (Inline inline in old.Value.Inlines)
                {
                    // Each saved inline is copied again, so the saved paragraph itself never
                    // becomes part of the document and stays as it was.
                    paragraph.Inlines.Add((Inline)inline.CreateDeepCopy());
                }
            }

            context.Document.EndStructureChange(true);
        }

        /// <summary>
        /// Builds the path of child indexes from the top down: each element that has a parent
        /// inserts its ChildIndex at the front, and the root adds nothing because it has no parent.
        /// An element that is child 2 of an element that is child 1 of the root yields [1, 2].
        /// </summary>
        private static HierarchicalIndex GetIndex(DocumentElement element)
        {
            List<int> path = new List<int>();
            for (DocumentElement current = element; current != null && current.Parent != null; current = current.Parent)
            {
                path.Insert(0, current.ChildIndex);
            }

            return new HierarchicalIndex(path.ToArray());
        }
    }

    internal class ChangeSpanStylePropertyCommand<TProperty> : ChangeSpanStyleCommandBase<ChangeSpanStylePropertyCommandContext<TProperty>>
    {
        /// <summary>
        /// Writes the context's value into one span. Each subclass below supplies a single property
        /// assignment.
        /// </summary>
        private readonly Action<Span, TProperty> setter;

        public ChangeSpanStylePropertyCommand(Action<Span, TProperty> setter)
        {
            this.setter = setter;
        }

        protected override void ChangeSpan(Span span, ChangeSpanStylePropertyCommandContext<TProperty> context)
        {
            // Every span in the selection gets the same value, whatever it had before.
            this.setter(span, context.NewValue);
        }
    }

    internal class ChangeSpanStyleNameCommand : ChangeSpanStylePropertyCommand<string>
    {
        public ChangeSpanStyleNameCommand() : base((s, v) => s.StyleName = v) { }
    }

    internal class ChangeSpanBaselineAlignmentCommand : ChangeSpanStylePropertyCommand<BaselineAlignment>
    {
        public ChangeSpanBaselineAlignmentCommand() : base((s, v) => s.BaselineAlignment = v) { }
    }

    internal class ChangeSpanFontFamilyCommand : ChangeSpanStylePropertyCommand<FontFamily>
    {
        public ChangeSpanFontFamilyCommand() : base((s, v) => s.FontFamily = v) { }
    }

    internal class ChangeSpanFontSizeCommand : ChangeSpanStylePropertyCommand<double>
    {
        public ChangeSpanFontSizeCommand() : base((s, v) => s.FontSize = v) { }
    }

    internal class ChangeSpanFontStyleCommand : ChangeSpanStylePropertyCommand<FontStyle>
    {
        public ChangeSpanFontStyleCommand() : base((s, v) => s.FontStyle = v) { }
    }

    internal class ChangeSpanFontWeightCommand : ChangeSpanStylePropertyCommand<FontWeight>
    {
        public ChangeSpanFontWeightCommand() : base((s, v) => s.FontWeight = v) { }
    }

    internal class ChangeSpanStrikethroughCommand : ChangeSpanStylePropertyCommand<bool>
    {
        public ChangeSpanStrikethroughCommand() : base((s, v) => s.Strikethrough = v) { }
    }

    internal class ChangeSpanForeColorCommand : ChangeSpanStylePropertyCommand<Color>
    {
        public ChangeSpanForeColorCommand() : base((s, v) => s.ForeColor = v) { }
    }

    internal class ChangeSpanHighlightColorCommand : ChangeSpanStylePropertyCommand<Color>
    {
        public ChangeSpanHighlightColorCommand() : base((s, v) => s.HighlightColor = v) { }
    }

    internal class ChangeSpanUnderlineColorCommand : ChangeSpanStylePropertyCommand<Color>
    {
        public ChangeSpanUnderlineColorCommand() : base((s, v) => s.UnderlineColor = v) { }
    }

    internal class ChangeSpanUnderlineDecorationCommand : ChangeSpanStylePropertyCommand<IUnderlineUIDecorationProvider>
    {
        public ChangeSpanUnderlineDecorationCommand() : base((s, v) => s.UnderlineDecoration = v) { }
    }

    /// <summary>
    /// Removes the text's own formatting, so it shows its style's formatting again.
    /// </summary>
    internal class ClearSpanFormattingCommand : ChangeSpanStyleCommandBase<ChangeSpanStyleCommandBaseContext>
    {
        protected override void ChangeSpan(Span span, ChangeSpanStyleCommandBaseContext context)
        {
            // Only the span's own property values are cleared. Undo brings them back from the
            // saved paragraph copies.
            span.Properties.ClearProperties();
        }
    }

    /// <summary>
    /// Moves each span's font size to the next size of the font size list (up or down).
    /// </summary>
    internal class IncrementalChangeSpanFontSizeCommand : ChangeSpanStyleCommandBase<IncrementalChangeSpanFontSizeCommandContext>
    {
        // The sizes (points) the font size lists of the editor offer.
        private static readonly double[] FontSizesInPoints = { 8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72 };

        protected override void ChangeSpan(Span span, IncrementalChangeSpanFontSizeCommandContext context)
        {
            // The size is converted to points and rounded to one decimal. A converted value such
            // as 11.96 then compares as 12 and steps up to 14 rather than to 12.
            double points = Math.Round(Unit.DipToPoint(span.FontSize), 1);
            // Increment takes the first listed size above the current one, and decrement takes the
            // last one below it; both depend on the list being ascending. Past the ends, an
            // increment from 72 gives 82 (points + 10), a decrement from 8 gives 7, and a
            // decrement from 1 stays at 1 because Math.Max keeps the size at least 1. From 13,
            // which is not listed, increment gives 14 and decrement gives 12.
            double next = context.IsIncrement
                ? FontSizesInPoints.Where(size => size > points).DefaultIfEmpty(points + 10).First()
                : FontSizesInPoints.Where(size => size < points).DefaultIfEmpty(Math.Max(1, points - 1)).Last();
            // The chosen point size is converted back before it is stored on the span.
            span.FontSize = Unit.PointToDip(next);
        }
    }
}
