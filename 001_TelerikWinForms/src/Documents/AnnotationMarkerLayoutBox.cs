/*
 * Lays out an annotation marker as a read-only, unsplittable box with no visual representation. It
 * has empty text, a single caret position and a measured size of only 0.1 by 0.1, and it takes its
 * baseline from the line it sits on.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
	namespace Layout
	{
        public class AnnotationMarkerLayoutBox : InlineLayoutBox
        {
            public AnnotationMarkerBase AssociatedAnnotationMarker
			{
                // The cast throws InvalidCastException when the associated element is not an
                // AnnotationMarkerBase, so only marker elements may be passed to the constructor.
                get { return (AnnotationMarkerBase)AssociatedDocumentElement; }
			}

            public override bool IsReadonly
            {
                get
                {
                    return true;
                }
            }

			public override bool IsSplittable
            {
                get
                {
                     return false;
                }
            }

			public override bool HasWidthAtTheEndOfLine
			{	
				get
				{
					return false;
                }
			}

            public override bool HasVisualRepresentation
            {
                get
                {
                    return false;
                }
            }

            public override string Text
            {
                get
                {
                    return string.Empty;
                }
                set
                {
                    throw new NotSupportedException();
                }
            }

			/// <summary>
			/// A marker has no glyphs of its own, so it uses the baseline of its line; before
			/// LineInfo is assigned by line layout, it reports 0.
			/// </summary>
			public override float BaselineOffset
			{
				get 
				{
					if (this.LineInfo != null)
					{
						return this.LineInfo.BaselineOffset;
					}

					return 0;
				}
			}	
			
			/// <summary>
			/// A marker counts as exactly one caret position, even though its text is empty.
			/// </summary>
			public override int PositionsCountInBox
            {
				get
				{
					return 1;
				}
			}
    
            public AnnotationMarkerLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
                : base(associatedDocumentElement, collection)
            {
            }

            /// <summary>
            /// Markers can never be split across lines, so creating a continuation fragment always
            /// throws.
            /// </summary>
            public override LayoutElement CreateLayoutElement()
            {
                throw new NotSupportedException("Annotation cannot be split!");
            }

            /// <summary>
            /// The size is tiny but nonzero, so the box takes a place in the line while adding
            /// almost no width or height.
            /// </summary>
            protected override SizeF MeasureOverride(SizeF availableSize)
            {
                return new SizeF(0.1f, 0.1f);
            }
        }
	}
}
