/*
 * Records a location in the document as a path of child indexes from the root down to an element,
 * plus an offset counted across all layout boxes of that element, so the location can be resolved
 * back to a layout box or document element. GetHierarchicalIndexByBox builds the path from the
 * document element tree, and GetBoxByHierarchicalIndex and GetElement walk HierarchicalChildren
 * along it again. GetHierarhicalIndexInLayoutBoxTree builds the path from layout parents instead.
 * Equality and hashing use the path only, while ordering also breaks ties with the offset.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
    public class HierarchicalIndex : IComparable<HierarchicalIndex>
    {
        /// <summary>
        /// Child indexes ordered from the root's child down to the target; the root itself has no
        /// entry.
        /// </summary>
        int[] indexes;
        int positionInInline;

        /// <summary>
        /// Leaves indexes null; only the factories below use it, and each of them assigns indexes.
        /// </summary>
        HierarchicalIndex()
        {
        }
        /// <summary>
        /// The array is copied, so later changes to indexArray do not reach this index.
        /// </summary>
        public HierarchicalIndex(int[] indexArray, int positionInInline = 0)
        {
            this.indexes = new int[indexArray.Length];
            indexArray.CopyTo(indexes, 0);
            this.positionInInline = positionInInline;
        }

        /// <summary>
        /// Set by GetBoxByHierarchicalIndex to the offset inside the box it returns, as opposed to
        /// positionInInline, which counts across all of the element's boxes.
        /// </summary>
        internal int IndexInInlineAfterRestore { get; set; }

        /// <summary>
        /// Turns a leaf-first list into root-first order. Example: [3, 1, 0] becomes [0, 1, 3].
        /// </summary>
        static int[] GetReversedArray(List<int> list)
        {
            int[] res = new int[list.Count];

            for (int i = list.Count - 1; i >= 0; i--)
            {
                res[(list.Count) - (i + 1)] = list[i];
            }
            return res;
        }

        /// <summary>
        /// Walks layout parents rather than document elements and leaves positionInInline at zero;
        /// a root box or null gives an empty path.
        /// </summary>
        internal static HierarchicalIndex GetHierarhicalIndexInLayoutBoxTree(LayoutBox layoutBox)
        {
            HierarchicalIndex hindex = new HierarchicalIndex();
            List<int> indexList = new List<int>();

            while (layoutBox != null && layoutBox.Parent != null)
            {
                indexList.Add(layoutBox.ChildIndex);
                layoutBox = layoutBox.Parent;
            }

            hindex.indexes = GetReversedArray(indexList);
            return hindex;
        }

        /// <summary>
        /// For an inline box, the offset is indexInInline plus the positions of the element's
        /// earlier boxes. Example: boxes of 5 and 7 positions, with the second as current box and
        /// indexInInline 2, give 7. For other boxes indexInInline is ignored and the offset stays
        /// zero.
        /// </summary>
        public static HierarchicalIndex GetHierarchicalIndexByBox(LayoutBox currentBox, int indexInInline = 0)
        {
            HierarchicalIndex hindex = new HierarchicalIndex();

            if (currentBox is InlineLayoutBox)
            {
                hindex.positionInInline = indexInInline;
                foreach (InlineLayoutBox box in currentBox.AssociatedDocumentElement.GetAssociatedLayoutBoxes())
                {
                    if (box == currentBox)
                    {
                        break;
                    }
                    hindex.positionInInline += box.PositionsCountInBox;
                }
            }

            List<int> indexList = new List<int>();
            var element = currentBox.AssociatedDocumentElement;
            while (element != null && element.Parent != null)
            {
                indexList.Add(element.ChildIndex);
                element = element.Parent;
            }

            hindex.indexes = GetReversedArray(indexList);
            return hindex;
        }

        /// <summary>
        /// An index past the last child leaves the walk at the parent element. For inline boxes the
        /// element's boxes are walked until the offset falls within one, and the remainder is
        /// written to IndexInInlineAfterRestore, so the argument is changed. Example with boxes of
        /// 5 and 7 positions: offset 7 lands in the second box at 2, while offset 5 stays in the
        /// first box at 5 because the comparison is strict.
        /// </summary>
        public static LayoutBox GetBoxByHierarchicalIndex(DocumentLayoutBox documentBox, HierarchicalIndex hierarchicalIndex)
        {
            DocumentElement element = documentBox.AssociatedDocument;
            var indexArray = hierarchicalIndex.indexes;
            for (int i = 0; i < indexArray.Length; i++)
            {
                int childIndex = indexArray[i];
                int elementIndex = 0;
                foreach (var child in element.HierarchicalChildren)
                {
                    if (elementIndex == childIndex)
                    {
                        element = child;
                        break;
                    }
                    elementIndex++;
                }
            }

            var layoutBox = element.FirstLayoutBox;

            // In case we have InlineLayoutBoxes 
            if (layoutBox is InlineLayoutBox)
            {
                InlineLayoutBox currentBox = (InlineLayoutBox)layoutBox;
                var prev = 0;

                while (prev + currentBox.PositionsCountInBox < hierarchicalIndex.positionInInline)
                {
                    prev += currentBox.PositionsCountInBox;
                    currentBox = DocumentStructureCollection.GetNextSiblingForDocumentElement(currentBox, layoutBox.AssociatedDocumentElement) as InlineLayoutBox;
                }

                layoutBox = currentBox;
                hierarchicalIndex.IndexInInlineAfterRestore = hierarchicalIndex.positionInInline - prev;
            }

            return (LayoutBox)layoutBox;
        }

        /// <summary>
        /// The document element the index leads to, walking the same child path as
        /// GetBoxByHierarchicalIndex; null when it is not a T.
        /// </summary>
        public T GetElement<T>(RadDocument document) where T : DocumentElement
        {
            DocumentElement element = document;
            foreach (int childIndex in this.indexes)
            {
                int elementIndex = 0;
                foreach (var child in element.HierarchicalChildren)
                {
                    if (elementIndex == childIndex)
                    {
                        element = child;
                        break;
                    }
                    elementIndex++;
                }
            }

            return element as T;
        }

        /// <summary>
        /// Returns the internal array itself, so changing it changes this index and its hash code.
        /// </summary>
        public int[] GetIndexArray()
        {
            return this.indexes;
        }

        /// <summary>
        /// positionInInline is not compared, so two offsets in the same element are equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            var index = obj as HierarchicalIndex;
            if (index == null)
                return false;

            return indexes.SequenceEqual(index.indexes);
        }

        /// <summary>
        /// Example: path [1, 2] gives (1 * 83 + 1) * 83 + 2 = 6974.
        /// </summary>
        public override int GetHashCode()
        {
            int multiplier = 83;
            int hash = 1;
            foreach (int value in indexes)
            {
                hash = hash * multiplier + value.GetHashCode();
            }
            return hash;
        }

        public override string ToString()
        {
            var indexes = this.indexes;
            // Example output: 0, 2, 1@3.
            return String.Join(", ", indexes) + "@" + positionInInline;
        }

        /// <summary>
        /// The first differing child index decides. When one path is a prefix of the other, their
        /// lengths are not compared and positionInInline decides. Example: [0, 2] at 3 against [0,
        /// 5] at 0 gives -3.
        /// </summary>
        public int CompareTo(HierarchicalIndex other)
        {
            if (other == null)
            {
                return 1;
            }

            int[] indexes = this.GetIndexArray();
            int[] secondIndexes = other.GetIndexArray();

            int length = Math.Min(indexes.Length, secondIndexes.Length);
            for (int i = 0; i < length; i++)
            {
                if (indexes[i] != secondIndexes[i])
                {
                    return indexes[i] - secondIndexes[i];
                }
            }

            return positionInInline - other.positionInInline;
        }
    }
}
