/*
 * Lays out a single formatting symbol (space, paragraph mark, tab, line break or page break) as a
 * span box that is one caret position wide and cannot be split or edited. The text it shows
 * depends on the symbol and on the box's place in the tree. A paragraph mark at the end of a table
 * cell shows the end-of-cell glyph, and a space shows its visual form only when the document
 * displays formatting symbols. Measuring builds a span for that text, applies the paragraph-mark
 * and explicit font overrides, and looks the size up in a static cache shared by all instances. An
 * explicit width then replaces the cached width.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// Represents a formatting symbol (space, tab, etc) in the document.
    /// </summary>
    public class FormattingSymbolLayoutBox : SpanLayoutBox
    {
        #region Fields

        public static readonly string SPACE = " ";
        public static readonly string ENTER = "\r\n";
        public static readonly string TAB = "\t";
        public static readonly string LINE_BREAK = "¬";
        public static readonly string PAGE_BREAK = "◊";

        /// <summary>
        /// Space
        /// </summary>
        public static readonly string SPACE_SYMBOL_VISUAL = " ";

        /// <summary>
        /// Enter (pilcrow)
        /// </summary>
        public static readonly string ENTER_SYMBOL_VISUAL = "¶";

        /// <summary>
        /// Tab
        /// </summary>
        public static readonly string TAB_SYMBOL_VISUAL = "→";

        /// <summary>
        /// Line break
        /// </summary>
        public static readonly string LINE_BREAK_VISUAL = "¬";

        /// <summary>
        /// Page break
        /// </summary>
        public static readonly string PAGE_BREAK_VISUAL = "◊";

        /// <summary>
        /// End of cell symbol used by MS Word
        /// </summary>
        public static readonly string END_OF_CELL_SYMBOL_VISUAL = "¤";

        private readonly FormattingSymbols symbol;
        /// <summary>
        /// Static cache of measured sizes, keyed by GetFormattingHashCode and shared by every
        /// instance; access goes through a lock in MeasureTextOverride.
        /// </summary>
        private static readonly Dictionary<int, BoxMeasurementInfo> formattingSymbolsSizes = new Dictionary<int, BoxMeasurementInfo>();

        /// <summary>
        /// Explicit overrides set through SetExplicitDesiredSettings and cleared by
        /// ClearExplicitDesiredSettings; null means the span's own formatting and measured width
        /// are used.
        /// </summary>
        private double? explicitDesiredFontSize;
        private FontFamily explicitDesiredFontFamily;
        private float? explicitDesiredWidth;

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the tab stop associated with this formatting symbol.
        /// </summary>
        /// <value>The tab stops.</value>
        internal TabStop TabStop { get; set; }

        public FormattingSymbols FormattingSymbol
        {
            get
            {
                return this.symbol;
            }
        }

        public bool IsSectionBreak
        {
            get
            {
                // True only for a paragraph mark that is the last child of the last paragraph box
                // in a section box which is the last box of its section but not the last child of
                // its own parent.
                return this.FormattingSymbol == FormattingSymbols.Enter && this.Parent != null && this.Parent.Parent != null &&
                       this.Parent.Parent is SectionLayoutBox && this.Parent.Parent.IsLastBox && !this.Parent.Parent.IsLastChild && this.IsLastChild &&
                       this.Parent.IsLastChild;
            }
        }

        public bool IsPageBreak
        {
            get
            {
                return this.FormattingSymbol == FormattingSymbols.PageBreak;
            }
        }

        public bool IsParagraphEnd
        {
            get
            {
                return this.FormattingSymbol == FormattingSymbols.Enter;
            }
        }

        public bool IsTab
        {
            get
            {
                return this.FormattingSymbol == FormattingSymbols.Tab;
            }
        }

        public bool IsSpace
        {
            get
            {
                return this.FormattingSymbol == FormattingSymbols.Space;
            }
        }

        public bool IsLineBreak
        {
            get
            {
                return this.FormattingSymbol == FormattingSymbols.LineBreak;
            }
        }

        /// <summary>
        /// True for paragraph marks, line breaks and page breaks, the symbols that end a line.
        /// </summary>
        public bool IsLastOnLine
        {
            get
            {
                return IsLineEndInternal(this);
            }
        }

        public override int PositionsCountInBox
        {
            get
            {
                return 1;
            }
        }

        /// <summary>
        /// Computed on each read, so the same box can report different text when
        /// ShowFormattingSymbols or its position in a table changes.
        /// </summary>
        public override string Text
        {
            get
            {
                return this.GetFormattingSymbolText(this.symbol);
            }
            set
            {
                throw new InvalidOperationException("Cannot set the text of formatting symbol.");
            }
        }

        public override bool IsFormattingSymbol
        {
            get
            {
                return true;
            }
        }

        internal bool IsEndOfCell
        {
            get
            {
                // Only a paragraph mark can be an end-of-cell mark. The parent must be a
                // ParagraphLayoutBox or null, otherwise the cast below throws.
                if (this.FormattingSymbol != FormattingSymbols.Enter)
                {
                    return false;
                }

                ParagraphLayoutBox paragraphBox = (ParagraphLayoutBox)this.Parent;
                if (paragraphBox == null)
                {
                    return false;
                }

                TableCellLayoutBox parentCellBox = paragraphBox.Parent as TableCellLayoutBox;
                if (parentCellBox == null)
                {
                    return false;
                }

                // The mark ends the cell only when its paragraph has no next sibling on the same
                // level, that is, when it is the last paragraph in the cell.
                LayoutBox siblingForParagraph = DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(paragraphBox, null);
                if (siblingForParagraph == null)
                {
                    return true;
                }

                return false;
            }
        }

        public override bool IsSplittable
        {
            get
            {
                return false;
            }
        }

        public override bool IsReadonly
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Of all the symbols, only a tab keeps its width when it ends a line.
        /// </summary>
        public override bool HasWidthAtTheEndOfLine
        {
            get
            {
                return this.FormattingSymbol == FormattingSymbols.Tab;
            }
        }

        /// <summary>
        /// Reads as correctly spelled, and the setter ignores any value, so a symbol is never
        /// marked as misspelled.
        /// </summary>
        internal override bool? SpellCheckResult
		{
			get
			{
				return true;
			}
			set
			{
				//Do not allow formatting symbols to be marked as misspelled.
			}
		}

        #endregion

        /// <summary>
        /// Creates a new instance of the FormattingSymbolLayoutBox class.
        /// </summary>
        /// <param name="associatedDocumentElement">The parent Document element.</param>
        /// <param name="collection">The collection of layout boxes to which this layout box belongs to.</param>
        public FormattingSymbolLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection, FormattingSymbols symbol)
            : base(associatedDocumentElement, collection)
        {
            this.symbol = symbol;
        }

        /// <summary>
        /// Creates a symbol box bound to the same document element and structure collection as the
        /// given span; the other Create methods pass a fixed symbol to it.
        /// </summary>
        public static FormattingSymbolLayoutBox CreateFormattingSymbolSibling(SpanLayoutBox siblingSpan, FormattingSymbols symbol)
        {
            return new FormattingSymbolLayoutBox(siblingSpan.AssociatedDocumentElement, siblingSpan.DocumentCollection, symbol);
        }

        public static FormattingSymbolLayoutBox CreateSpaceSibling(SpanLayoutBox siblingSpan)
        {
            return CreateFormattingSymbolSibling(siblingSpan, FormattingSymbols.Space);
        }

        public static FormattingSymbolLayoutBox CreateEnterSibling(SpanLayoutBox siblingSpan)
        {
            return CreateFormattingSymbolSibling(siblingSpan, FormattingSymbols.Enter);
        }

        public static FormattingSymbolLayoutBox CreateTabSibling(SpanLayoutBox siblingSpan)
        {
            return CreateFormattingSymbolSibling(siblingSpan, FormattingSymbols.Tab);
        }

        private string GetFormattingSymbolText(FormattingSymbols symbol)
        {
            switch (symbol)
            {
                // A space is shown in its visual form only when a root box exists and its document
                // has ShowFormattingSymbols on; with no root box, the plain space is used.
                case FormattingSymbols.Space:
                    DocumentLayoutBox rootBox = DocumentCollection.GetRootBox();
                    if (rootBox != null && rootBox.OwnerDocument.ShowFormattingSymbols)
                    {
                        return FormattingSymbolLayoutBox.SPACE_SYMBOL_VISUAL;
                    }
                    else
                    {
                        return FormattingSymbolLayoutBox.SPACE;
                    }
                case FormattingSymbols.Enter:
                    if (!this.IsEndOfCell)
                    {
                        return FormattingSymbolLayoutBox.ENTER_SYMBOL_VISUAL;
                    }
                    else
                    {
                        return END_OF_CELL_SYMBOL_VISUAL;
                    }
                // Apart from a space, each symbol returns its visual glyph whatever the
                // ShowFormattingSymbols setting is.
                case FormattingSymbols.Tab:
                    return FormattingSymbolLayoutBox.TAB_SYMBOL_VISUAL;
                case FormattingSymbols.LineBreak:
                    return FormattingSymbolLayoutBox.LINE_BREAK_VISUAL;
                case FormattingSymbols.PageBreak:
                    return FormattingSymbolLayoutBox.PAGE_BREAK_VISUAL;
                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Measures the text this box would display for the symbol, using the given span's
        /// formatting.
        /// </summary>
        private BoxMeasurementInfo GetFormattingSymbolSize(Span span, FormattingSymbols symbol)
        {
            string text = this.GetFormattingSymbolText(symbol);
            return RadTextMeasurer.Measure(text, span, Core.TextMeasurer.SubStringPosition.None);
        }

        /// <summary>
        /// Drops all three overrides and measures again at once, so the box reverts to its own
        /// measured size.
        /// </summary>
        internal void ClearExplicitDesiredSettings()
        {
            this.explicitDesiredFontSize = null;
            this.explicitDesiredFontFamily = null;
            this.explicitDesiredWidth = null;
            InvalidateMeasure();
            InvalidateTextMeasure();
            this.Measure(RadDocument.MAX_DOCUMENT_SIZE);
        }

        /// <summary>
        /// The font overrides take effect only when both are set, and the width setter below
        /// triggers the new measurement.
        /// </summary>
        internal void SetExplicitDesiredSettings(float explicitDesiredWidth, double explicitDesiredFontSize, FontFamily explicitDesiredFontFamily)
        {
            this.explicitDesiredFontSize = explicitDesiredFontSize;
            this.explicitDesiredFontFamily = explicitDesiredFontFamily;
            this.SetExplicitDesiredWidth(explicitDesiredWidth);
        }

        /// <summary>
        /// Invalidates both the layout and the text measurement, then measures again at once
        /// against the maximum document size so the new width is in effect immediately.
        /// </summary>
        internal void SetExplicitDesiredWidth(float explicitDesiredWidth)
        {
            this.explicitDesiredWidth = explicitDesiredWidth;
            InvalidateMeasure();
            InvalidateTextMeasure();
            this.Measure(RadDocument.MAX_DOCUMENT_SIZE);
        }

        protected override BoxMeasurementInfo MeasureTextOverride(Core.TextMeasurer.SubStringPosition subStringPosition = Core.TextMeasurer.SubStringPosition.None)
        {
            Span span = this.AssociatedDocumentElement as Span;
            // A paragraph mark is measured with the paragraph's symbol properties, applied to a
            // new Span built from the associated one, so the associated element's own properties
            // are not set here.
            if (this.FormattingSymbol == FormattingSymbols.Enter)
            {
                Paragraph p = this.AssociatedDocumentElement.Parent as Paragraph;
                if (p != null)
                {
                    span = new Span(span);
                    span.Properties.CopyAllPropertiesFrom(p.ParagraphProperties.ParagraphSymbolProperties);
                }
            }

            if (this.explicitDesiredFontSize.HasValue && this.explicitDesiredFontFamily != null)
            {
                span = new Span(span);
                span.FontSize = (double)this.explicitDesiredFontSize;
                span.FontFamily = this.explicitDesiredFontFamily;
            }

            // The key covers text, font family, final font size, weight, style and baseline
            // alignment. The explicit width is left out and applied after the lookup, so boxes
            // with different widths can share one cache entry.
            int formattingHash = this.GetFormattingHashCode(span);

            BoxMeasurementInfo info;
            lock (formattingSymbolsSizes)
            {
                // On a miss, the size is measured once and stored, all while the lock is held, so
                // concurrent callers don't measure the same key at the same time.
                if (!formattingSymbolsSizes.TryGetValue(formattingHash, out info))
                {
                    info = this.GetFormattingSymbolSize(span, this.FormattingSymbol);
                    formattingSymbolsSizes[formattingHash] = info;
                }
            }

            if (this.explicitDesiredWidth.HasValue)
            {
                // Works on a new BoxMeasurementInfo built from the cached one, and only the width
                // is replaced, so the cached value is left as it was.
                info = new BoxMeasurementInfo(info);
                info.Size = new SizeF((float)this.explicitDesiredWidth, info.Size.Height);
            }

            return info;
        }

        public int GetFormattingHashCode(Span span)
        {
            // Folds the six components together by multiplying the running value by 37 before
            // adding the next, e.g. with text hash 1 and family hash 2 the first step gives 1*37+2
            // = 39.
            return ((((this.Text.GetHashCode() * 37 + span.FontFamily.ToString().GetHashCode()) * 37 + span.CalculateFinalFontSize().GetHashCode()) * 37 + span.FontWeight.GetHashCode()) * 37 + span.FontStyle.GetHashCode()) * 37 + (int)span.BaselineAlignment;
        }

        public override bool HasVisualRepresentation
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Works on any inline box; a box that isn't a formatting symbol never ends a line here,
        /// and among symbols only spaces and tabs don't.
        /// </summary>
        internal static bool IsLineEndInternal(InlineLayoutBox inlineBox)
        {
            FormattingSymbolLayoutBox symbolBox = inlineBox as FormattingSymbolLayoutBox;
            if (symbolBox != null)
            {
                return (symbolBox.FormattingSymbol == FormattingSymbols.Enter || symbolBox.FormattingSymbol == FormattingSymbols.LineBreak ||
                        symbolBox.FormattingSymbol == FormattingSymbols.PageBreak);
            }
            return false;
        }
    }
}
