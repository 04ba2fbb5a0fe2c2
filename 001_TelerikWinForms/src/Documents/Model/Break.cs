/*
 * Models a line or page break as a special span whose text is a fixed formatting symbol and whose
 * layout is a FormattingSymbolLayoutBox chosen by BreakType. Changing BreakType on an element that
 * has a parent swaps its layout box in place. The copy methods rebuild a Break rather than a plain
 * span, either from the stored type or from the symbol the copied text holds, and text set from
 * outside is ignored.
 */
using System;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public sealed class Break : Span
    {
        #region Fields

        private BreakType breakType;

        #endregion

        #region Constructors

        public Break()
            : this(Model.BreakType.LineBreak)
        {
        }

        /// <summary>
        /// Goes through the BreakType setter, whose layout box swap runs only once Parent is set.
        /// </summary>
        public Break(BreakType type)
        {
            this.BreakType = type;
        }

        #endregion

        #region Properties

        internal override bool IsBreak
        {
            get
            {
                return true;
            }
        }

        [XamlSerializable]
        public BreakType BreakType
        {
            get
            {
                return this.breakType;
            }
            set
            {
                if (this.breakType != value)
                {
                    this.breakType = value;
                    // Without a parent only the field is updated.
                    if (this.Parent != null)
                    {
                        // The new box is built for the new type and inserted right after the old
                        // one before the old one is removed, so it takes the old box's place in
                        // the same collection; layout is then invalidated from the new box.
                        LayoutBox breakFirstLayoutBox = this.CreateLayoutBox(this.FirstLayoutBox.DocumentCollection);
                        this.FirstLayoutBox.DocumentCollection.AddLeafSiblingAfter(this.FirstLayoutBox, breakFirstLayoutBox);
                        breakFirstLayoutBox.DocumentCollection.RemoveChild(this.FirstLayoutBox);

                        breakFirstLayoutBox.InvalidateLayoutAfterEdit();
                    }
                }
            }
        }
        #endregion

        #region Methods

        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            // LineBreak maps to the line-break symbol; PageBreak and any other value fall through
            // to the page-break symbol.
            switch (this.BreakType)
            {
                case BreakType.LineBreak:
                    return new FormattingSymbolLayoutBox(this, documentCollection, FormattingSymbols.LineBreak);
                case BreakType.PageBreak:
                default:
                    return new FormattingSymbolLayoutBox(this, documentCollection, FormattingSymbols.PageBreak);
            }
        }

        /// <summary>
        /// Returns null, so nothing of the break is produced for this copy.
        /// </summary>
        public override Inline CopyFromStartOfInlineToEndPosition(DocumentPosition endPosition)
        {
            return null;
        }

        public override Model.Inline CopyFromPositionToEndOfInline(DocumentPosition documentPosition, DocumentPosition endPosition)
        {
            // The base copy comes back as a Span. It is turned into a Break by reading its text,
            // or, when the base returns null, by copying this element.
            Span span = (Span)base.CopyFromPositionToEndOfInline(documentPosition, endPosition);
            Break copy = this.GetBreakFromSpan(span);
            return copy;
        }

        public override bool HasSameStyle(Span other, bool compareFlowDirection = false, bool ignoreStyle = false)
        {
            // A break never reports the same style as any span.
            return false;
        }

        public override DocumentElement CreateShallowCopy()
        {
            return this.CreateNewElementInstance();
        }

        public override DocumentElement CreateDeepCopy()
        {
            return this.CreateNewElementInstance();
        }

        /// <summary>
        /// Only another Break contributes; other element types leave this one unchanged. The
        /// assignment goes through the setter, so a parented break also gets its layout box
        /// swapped.
        /// </summary>
        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            if (fromElement is Break)
            {
                Break breakElement = (Break)fromElement;
                this.BreakType = breakElement.BreakType;
            }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new Break(this.BreakType);
        }

        internal static FormattingSymbols GetFormattingSymbolForBreakType(BreakType breakType)
        {
            switch (breakType)
            {
                case BreakType.LineBreak:
                    return FormattingSymbols.LineBreak;
                case BreakType.PageBreak:
                default:
                    return FormattingSymbols.PageBreak;
            }
        }

        /// <summary>
        /// Text holding the line-break symbol gives LineBreak; anything else, empty text included,
        /// gives PageBreak.
        /// </summary>
        internal static BreakType GetBreakType(string text)
        {
            if (text.Contains(FormattingSymbolLayoutBox.LINE_BREAK))
            {
                return BreakType.LineBreak;
            }
            
            return BreakType.PageBreak;
        }

        private Break GetBreakFromSpan(Span span)
        {
            if (span == null)
            {
                return (Break)this.CreateElementCopy();
            }
            return new Break(Break.GetBreakType(span.Text));
        }
        internal override string GetText()
        {
            return this.GetTextByType(this.BreakType);
        }

        /// <summary>
        /// Ignores the value, since GetText derives a break's text from BreakType alone.
        /// </summary>
        internal override void SetText(string value)
        {
            return;
        }

        private string GetTextByType(BreakType type)
        {
            switch (type)
            {
                case BreakType.LineBreak:
                    return FormattingSymbolLayoutBox.LINE_BREAK;
                case BreakType.PageBreak:
                    return FormattingSymbolLayoutBox.PAGE_BREAK;
            }
            // Reached only for a BreakType other than LineBreak or PageBreak.
            return string.Empty;
        }

        #endregion
    }
}
