/*
 * Serves as the abstract base for leaf layout boxes that stand for one inline inside a paragraph
 * line. Subclasses supply text, split behaviour, baseline and caret-position counts. The base
 * places each box at tree level 6, marks it as a non-container leaf, and returns an
 * InlineBoxPositionHandler for caret movement. Line layout assigns LineInfo, LineSegmentInfo and
 * IsStartOfLineSegment through their internal setters. Direction is derived from the associated
 * span.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.Data;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
	namespace Layout
	{
		public abstract class InlineLayoutBox : LayoutBox
		{
            public abstract bool IsReadonly { get; }
        
            public abstract bool IsSplittable { get; }

			public abstract float BaselineOffset { get; }	
			public abstract bool HasWidthAtTheEndOfLine { get; }

            public abstract string Text { get; set; }

			public abstract int PositionsCountInBox { get; }

			/// <summary>
			/// Assigned only during line layout, so it can be null before the box is placed on a
			/// line; subclasses such as the annotation marker fall back to 0 in that case.
			/// </summary>
			public ParagraphLineInfo LineInfo { get; internal set; }
			public ParagraphLineSegmentInfo LineSegmentInfo { get; internal set; }

            /// <summary>
            /// True only when this is a SpanLayoutBox whose inline is a Span with RightToLeft flow
            /// and the box is not decimal. When the box is also a FormattingSymbolLayoutBox, the
            /// Enter, PageBreak and LineBreak symbols still report false, and every other symbol
            /// reports true.
            /// </summary>
            public bool IsRtl
            {
                get 
                {
                    Span span = AssociatedInline as Span;
                    SpanLayoutBox spanBox = this as SpanLayoutBox;
                    FormattingSymbolLayoutBox symbolBox = this as FormattingSymbolLayoutBox;
                    if (spanBox != null && span != null && span.FlowDirection == FlowDirection.RightToLeft && !spanBox.IsDecimal)
                    {
                        if (symbolBox != null)
                        {
                            return symbolBox.FormattingSymbol != FormattingSymbols.Enter 
                                && symbolBox.FormattingSymbol != FormattingSymbols.PageBreak 
                                && symbolBox.FormattingSymbol != FormattingSymbols.LineBreak;
                        }
                        return true;
                    }

                    return false;
                }
            }

            public override bool IsContainerBox
            {
                get
                {
                    return false;
                }
            }

            /// <summary>
            /// This cast throws when the associated element is not an Inline.
            /// </summary>
            public Inline AssociatedInline
            {
                get
                {
                    return (Inline)AssociatedDocumentElement;
                }
            }

			public bool IsStartOfLineSegment { get; internal set; }

            internal override bool IsLeafLayoutBox
            {
                get
                {
                    return true;
                }
            }

            /// <summary>
            /// Fixed at 0 for every inline box in this base.
            /// </summary>
            internal float CharacterSpacing
			{
				get
				{
					return 0;
				}
			}

            /// <summary>
            /// Fixed at false in this base.
            /// </summary>
            internal bool IsLastInSegment
            {
                get
                {
                    return false;
                }
            }

			public InlineLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection, bool isFragment) :
				base(associatedDocumentElement, collection, isFragment)
			{
				this.TreeLevel = 6;
            }

            public InlineLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
                : this(associatedDocumentElement, collection, false)
            {
            }

			public InlineLayoutBox(DocumentElement associatedDocumentElement) : this(associatedDocumentElement, null, false)
			{
			}

			/// <summary>
			/// Ancestors are invalidated only while the box belongs to a document that has a root
			/// box. The parent is cast to ParagraphLayoutBox, so removing a box whose parent has
			/// another type throws.
			/// </summary>
			public void Remove()
			{
				if (this.GetRootDocument() != null)
				{
					this.InvalidateLayoutAfterEdit();
				}

 				ParagraphLayoutBox currentLine = (ParagraphLayoutBox)this.Parent;

				// A fragment is one piece of a word split across lines, so removing it makes the
				// line redo its long-word fragmentation.
				if (this.IsFragment)
				{
					currentLine.InvalidateLongWordsFragmentation();
				}
				
				this.ChildLayoutBoxes.Remove(this);
			}
		
			
			/// <summary>
			/// Inline boxes do not support merging through this base; a subclass must override
			/// this, or the call throws.
			/// </summary>
			public override void MergeWithNext(LayoutBox nextSpanBox)
			{
				throw new InvalidOperationException();
			}

            /// <summary>
            /// This always throws unless a subclass can split its content into a new fragment for
            /// the given width.
            /// </summary>
            public virtual LayoutBox CreateNewFragment(float availableWidth, bool isFirstBoxInLine)
			{
				throw new InvalidOperationException();
			}

            public override PositionHandler GetPositionHandler()
            {
                return new InlineBoxPositionHandler(this);
            }
		}
	}
}
