/*
 * Presents the children of a layout box as a collection without storing them. Each enumeration
 * walks the linked structure of a DocumentStructureCollection from the parent's first child
 * through next siblings, and adds and removes are passed on to that structure. A null parent makes
 * an empty collection: count, enumeration and HasChildren report nothing, while Add, First, Last,
 * AddLeafChildBox and RemoveLast throw. The LayoutBox enumeration in the derived class can stop
 * sooner than the base LayoutElement enumeration, so the two may yield different sequences for the
 * same parent.
 */
using System.Collections;
using System.Collections.Generic;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Layout
{
    public abstract class LayoutElementCollectionBase : ILinkedListCollection<LayoutElement>
    {
        protected DocumentStructureCollection boxesCollection;
        protected LayoutBox parentLayoutBox;

        public LayoutElementCollectionBase(DocumentStructureCollection boxesCollection, LayoutElement parentLayoutBox)
        {
            this.boxesCollection = boxesCollection;
            // A parent that is not a LayoutBox ends up null here and the collection behaves as
            // empty.
            this.parentLayoutBox = parentLayoutBox as LayoutBox;
        }

        void ICollection<LayoutElement>.Add(LayoutElement item)
        {
            CheckForLeafLayoutBoxCollection();
            // The item must be a LayoutBox; other LayoutElement types make this cast throw.
            boxesCollection.AddChild(this.parentLayoutBox, (LayoutBox)item);
        }

        protected void CheckForLeafLayoutBoxCollection()
        {
            if (this.parentLayoutBox == null)
            {
                throw new System.InvalidOperationException("Inalid operation for empty LayoutElementCollection");
            }
        }

        void ICollection<LayoutElement>.Clear()
        {
            throw new System.InvalidOperationException("Cannot clear children of LayoutBox element.");
        }

        /// <summary>
        /// Linear scan over the children in sibling order, compared with ==.
        /// </summary>
        bool ICollection<LayoutElement>.Contains(LayoutElement item)
        {
            foreach (LayoutElement element in this)
            {
                if (element == item)
                {
                    return true;
                }
            }

            return false;
        }

        void ICollection<LayoutElement>.CopyTo(LayoutElement[] array, int arrayIndex)
        {
            foreach (LayoutElement element in this)
            {
                array[arrayIndex++] = element;
            }
        }

        /// <summary>
        /// A null parent counts as 0 children; otherwise the count comes from the structure
        /// collection.
        /// </summary>
        int ICollection<LayoutElement>.Count
        {
            get
            {
                if (parentLayoutBox == null)
                {
                    return 0;
                }
                return DocumentStructureCollection.GetChildrenCount(this.parentLayoutBox);
            }
        }

        bool ICollection<LayoutElement>.IsReadOnly
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Removes the item through the structure collection and returns true without checking
        /// which parent it had.
        /// </summary>
        bool ICollection<LayoutElement>.Remove(LayoutElement item)
        {
            this.boxesCollection.RemoveChild((LayoutBox)item);
            return true;
        }

        IEnumerator<LayoutElement> IEnumerable<LayoutElement>.GetEnumerator()
        {
            if (this.parentLayoutBox != null)
            {
                for (LayoutBox box = DocumentStructureCollection.GetFirstChild(this.parentLayoutBox); box != null; box = DocumentStructureCollection.GetNextSibling(box))
                {
                    yield return box;
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return ((IEnumerable<LayoutElement>)this).GetEnumerator();
        }
    }

    /// <summary>
    /// Typed LayoutBox view over the same children. Every ICollection member goes through the
    /// base's explicit LayoutElement implementation, except enumeration, which has its own loop.
    /// </summary>
    public class LayoutElementCollection : LayoutElementCollectionBase, ICollection<LayoutBox>
    {
        public LayoutElementCollection(DocumentStructureCollection boxesCollection, LayoutElement parentLayoutBox)
            : base(boxesCollection, parentLayoutBox)
        {
        }

        #region ICollection<LayoutBox> Members

        public void Add(LayoutBox item)
        {
            ((ICollection<LayoutElement>)this).Add(item);
        }

        public void Clear()
        {
            ((ICollection<LayoutElement>)this).Clear();
        }

        public bool Contains(LayoutBox item)
        {
            return ((ICollection<LayoutElement>)this).Contains(item);
        }

        public void CopyTo(LayoutBox[] array, int arrayIndex)
        {
            ((ICollection<LayoutElement>)this).CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get 
            {
                return ((ICollection<LayoutElement>)this).Count;
            }
        }

        public bool IsReadOnly
        {
            get
            {
                return ((ICollection<LayoutElement>)this).IsReadOnly;
            }
        }

        public bool Remove(LayoutBox item)
        {
            return ((ICollection<LayoutElement>)this).Remove(item);
        }

        public IEnumerator<LayoutBox> GetEnumerator()
        {
            if (this.parentLayoutBox != null)
            {
                for (LayoutBox box = DocumentStructureCollection.GetFirstChild(this.parentLayoutBox); box != null; box = DocumentStructureCollection.GetNextSibling(box))
                {
                    yield return box;
                    // Stops after yielding a box whose preceding node is a BoxStartNode that is
                    // not the parent's own node, so later siblings are skipped.
                    if (box.Node.Previous is BoxStartNode && box.Node.Previous != this.parentLayoutBox.Node)
                    {
                        yield break;
                    }
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        public bool HasChildren
        {
            get
            {
                if (parentLayoutBox == null)
                {
                    return false;
                }
                return DocumentStructureCollection.HasChildren(parentLayoutBox);
            }
        }

        /// <summary>
        /// First and Last throw for a null parent instead of returning null.
        /// </summary>
        public LayoutBox First
        {
            get
            {
                CheckForLeafLayoutBoxCollection();
                return DocumentStructureCollection.GetFirstChild(this.parentLayoutBox);
            }
        }

        public LayoutBox Last
        {
            get
            {
                CheckForLeafLayoutBoxCollection();
                return DocumentStructureCollection.GetLastChild(this.parentLayoutBox);
            }
        }

        /// <summary>
        /// Inserts newLayoutBox as the sibling right after currentLayoutBox, which places it under
        /// the same parent rather than at the end of the list.
        /// </summary>
        public void AddLeafChildBox(LayoutBox currentLayoutBox, LayoutBox newLayoutBox)
        {
            CheckForLeafLayoutBoxCollection();
            this.boxesCollection.AddLeafSiblingAfter(currentLayoutBox, newLayoutBox);
        }

        public void RemoveLast()
        {
            CheckForLeafLayoutBoxCollection();
            this.boxesCollection.RemoveLastChild(this.parentLayoutBox);
        }
    }

    /// <summary>
    /// Empty collection for boxes with no children: the null parent makes reads empty and makes
    /// changes throw.
    /// </summary>
    internal class LeafLayoutBoxEmptyLayoutElementCollection : LayoutElementCollection
    {
        public LeafLayoutBoxEmptyLayoutElementCollection(DocumentStructureCollection boxesCollection)
			: base(boxesCollection, null)
        {
        }
    }
}
