using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Layout
{
    public static class ExtensionMethods
    {
        /// <summary>
        /// The same four widths as a UI thickness.
        /// </summary>
        public static Thickness ToThickness(this Padding padding)
        {
            return new Thickness(padding.Left, padding.Top, padding.Right, padding.Bottom);
        }
    
        /// <summary>The boxes of the type under the box, in document order (the instance form of TelerikHelper.LayoutBoxIterator).</summary>
        public static System.Collections.Generic.IEnumerable<T> LayoutBoxIterator<T>(this LayoutBox root) where T : LayoutBox
        {
            return TelerikHelper.LayoutBoxIterator<T>(root);
        }

        public static System.Collections.Generic.IEnumerable<T> EnumerateChildrenOfType<T>(this LayoutBox root) where T : LayoutBox
        {
            return TelerikHelper.LayoutBoxIterator<T>(root);
        }

        /// <summary>The header and the footer shown on the section box's page.</summary>
        public static System.Collections.Generic.IEnumerable<SectionHeaderFooter> GetAllHeaderFooters(this SectionLayoutBox box)
        {
            Model.HeaderFooterBase header = box.GetHeader();
            if (header != null && header.Body != null)
            {
                yield return new SectionHeaderFooter(header);
            }

            Model.HeaderFooterBase footer = box.GetFooter();
            if (footer != null && footer.Body != null)
            {
                yield return new SectionHeaderFooter(footer);
            }
        }

        public static LayoutBox GetNextSibling(this LayoutBox box)
        {
            return DocumentStructure.DocumentStructureCollection.GetNextSibling(box);
        }

        public static LayoutBox GetPreviousSibling(this LayoutBox box)
        {
            return DocumentStructure.DocumentStructureCollection.GetPreviousSibling(box);
        }

        public static LayoutBox GetParent(this LayoutBox box)
        {
            return DocumentStructure.DocumentStructureCollection.GetParent(box);
        }

        public static LayoutBox GetNextSiblingForDocumentElement(this LayoutBox box, Model.DocumentElement owner = null)
        {
            return DocumentStructure.DocumentStructureCollection.GetNextSiblingForDocumentElement(box, owner);
        }

        public static LayoutBox GetPreviousSiblingForDocumentElement(this LayoutBox box, Model.DocumentElement owner = null)
        {
            return DocumentStructure.DocumentStructureCollection.GetPreviousSiblingForDocumentElement(box, owner);
        }

        public static LayoutBox GetNextSiblingForDocumentElementOnSameLevel(this LayoutBox box, Model.DocumentElement owner = null)
        {
            return DocumentStructure.DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(box, owner);
        }

        /// <summary>The next box of the same element (an element laid out in several boxes, such as a span over lines).</summary>
        public static LayoutBox GetNextAssociatedLayoutBox(this LayoutBox box, Model.DocumentElement associatedDocumentElement = null)
        {
            return DocumentStructure.DocumentStructureCollection.GetNextAssociatedLayoutBox(box, associatedDocumentElement ?? box.AssociatedDocumentElement);
        }

        /// <summary>The boxes of the type a selection range covers (the instance form of DocumentSelection.GetSelectedBoxesInRange).</summary>
        public static System.Collections.Generic.IEnumerable<T> GetSelectedBoxesInRange<T>(this Selection.SelectionRange range) where T : InlineLayoutBox
        {
            return Selection.DocumentSelection.GetSelectedBoxesInRange<T>(range);
        }
    }

    /// <summary>A header or footer as a section box shows it on its page.</summary>
    public class SectionHeaderFooter
    {
        internal SectionHeaderFooter(Model.HeaderFooterBase headerFooter)
        {
            this.HeaderFooter = headerFooter;
        }

        public Model.HeaderFooterBase HeaderFooter { get; private set; }
    }
}
