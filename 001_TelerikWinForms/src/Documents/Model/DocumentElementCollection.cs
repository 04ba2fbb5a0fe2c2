/*
 * Presents a document element's children as a collection without storing them; every query and
 * change goes through the layout boxes under the owner's first layout box. Each mutating member
 * edits that box structure through a DocumentStructureCollection and sets or clears the child's
 * Parent. It then invalidates the owner's layout and tells the root document, if there is one,
 * that the collection changed. Enumeration walks sibling boxes and yields each element once, so
 * Count, Contains and CopyTo each cost a full walk.
 */
using System.Collections;
using System.Collections.Generic;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public class DocumentElementCollection : ICollection<DocumentElement>
    {
        /// <summary>
        /// The element whose children this collection exposes; its FirstLayoutBox is the root of
        /// all lookups.
        /// </summary>
        private DocumentElement owner;

        internal DocumentElement Owner
        {
            get
            {
                return this.owner;
            }
        }

        public LayoutBox First
        {
            get
            {
                // Returns the first child layout box rather than a DocumentElement.
                return DocumentStructureCollection.GetFirstChild(this.owner.FirstLayoutBox);
            }
        }

        public DocumentElementCollection(DocumentElement owner)
        {
            this.owner = owner;
        }

        void CallOnDocumentCollectionChanged()
        {
            // An owner that is not attached to a RadDocument raises no change notification.
            RadDocument rootDocument = this.owner.GetRootDocument();
            if (rootDocument != null)
            {
                rootDocument.CallOnDocumentCollectionChanged();
            }
        }

        public void Add(DocumentElement item)
        {
            // Links the item's first layout box as a child of the owner's box, then records the
            // owner as the item's Parent.
            DocumentStructureCollection documentCollection = this.GetDocumentStructureCollection();
            documentCollection.AddChild(this.owner.FirstLayoutBox, item.FirstLayoutBox);
            item.Parent = this.owner;
            this.owner.InvalidateAssociatedBoxesLayout();
            this.CallOnDocumentCollectionChanged();
        }

        public void AddBefore(DocumentElement item, DocumentElement newItem)
        {
            DocumentStructureCollection documentCollection = this.GetDocumentStructureCollection();
            // Inserts before item's first box, which puts newItem ahead of every box that item
            // owns.
            documentCollection.AddSiblingBefore(item.FirstLayoutBox, newItem.FirstLayoutBox);
            newItem.Parent = this.owner;
            this.owner.InvalidateAssociatedBoxesLayout();
            this.CallOnDocumentCollectionChanged();
        }

        public void AddAfter(DocumentElement item, DocumentElement newItem)
        {
            DocumentStructureCollection documentCollection = this.GetDocumentStructureCollection();
            
            // An element can own several consecutive layout boxes. The loop keeps the last one so
            // newItem lands after all of them rather than between them. If item has no associated
            // boxes, null is passed on.
            LayoutBox lastLayoutBox = null;
            foreach (LayoutBox lb in item.GetAssociatedLayoutBoxes())
            {
                lastLayoutBox = lb;
            }

            documentCollection.AddSiblingAfter(lastLayoutBox, newItem.FirstLayoutBox);
            newItem.Parent = this.owner;
            this.owner.InvalidateAssociatedBoxesLayout();
            this.CallOnDocumentCollectionChanged();
        }

        public bool Detach(DocumentElement item)
        {
            // Only direct children of this owner are handled; anything else returns false and
            // nothing changes.
            if (item.Parent != this.owner)
            {
                return false;
            }

            // Unlike Remove, only the item's first layout box is handed to Detach, with no loop
            // over further boxes.
            DocumentStructureCollection.Detach(item.FirstLayoutBox);
            item.Parent = null;
            this.owner.InvalidateAssociatedBoxesLayout();
            this.CallOnDocumentCollectionChanged();
            return true;
        }

        public bool Remove(DocumentElement item)
        {
            if (item.Parent != this.owner)
            {
                return false;
            }

            LayoutBox layoutBox = item.FirstLayoutBox;

            // Walks the run of consecutive sibling boxes that belong to item; an element split
            // over three boxes removes three. The next sibling is fetched before each removal, so
            // the walk does not rely on links of a box that was just removed.
            while (layoutBox != null && layoutBox.AssociatedDocumentElement == item)
            {
                LayoutBox current = layoutBox;
                layoutBox = DocumentStructureCollection.GetNextSibling(layoutBox);

                // Inline boxes go through their own Remove; other boxes are removed from the
                // DocumentCollection they belong to.
                if (current is InlineLayoutBox)
                {
                    (current as InlineLayoutBox).Remove();
                }
                else
                {
                    current.DocumentCollection.RemoveChild(current);
                }
            }
            item.Parent = null;
            this.owner.InvalidateAssociatedBoxesLayout();
            this.CallOnDocumentCollectionChanged();

            return true;
        }

        public void Clear()
        {
            // Containers are merged only when the owner is attached to a document; a detached
            // subtree skips this step and is cleared directly.
            if (this.owner.FirstLayoutBox.GetRootDocument() != null)
            {
                this.owner.FirstLayoutBox.DocumentCollection.MergeContainers();
            }

            DocumentStructureCollection documentStructureCollection = this.GetDocumentStructureCollection();

            documentStructureCollection.ClearChildren(this.owner.FirstLayoutBox);
            this.owner.InvalidateAssociatedBoxesLayout();
            this.CallOnDocumentCollectionChanged();
        }

        private DocumentStructureCollection GetDocumentStructureCollection()
        {
            // A fresh wrapper around the owner's first box is built on each call; no collection
            // object is cached.
            var documentCollection = new DocumentStructureCollection(this.owner.FirstLayoutBox);

            return documentCollection;
        }

        public bool Contains(DocumentElement item)
        {
            foreach (DocumentElement child in this)
            {
                if (child == item)
                {
                    return true;
                }
            }

            return false;
        }

        public void CopyTo(DocumentElement[] array, int arrayIndex)
        {
            foreach (DocumentElement child in this)
            {
                // The array needs room for Count elements starting at arrayIndex; otherwise the
                // indexer throws IndexOutOfRangeException.
                array[arrayIndex++] = child;
            }
        }

        public int Count
        {
            get
            {
                return this.GetChildrenCount();
            }
        }

        public bool IsEmpty
        {
            get
            {
                // Checks for a child box directly, avoiding the full walk that Count performs.
                return !DocumentStructureCollection.HasChildren(this.owner.FirstLayoutBox);
            }
        }

        int GetChildrenCount()
        {
            int count = 0;

            foreach (DocumentElement child in this)
            {
                count++;
            }

            return count;
        }

        public bool IsReadOnly
        {
            get 
            {
                return false;
            }
        }

        public IEnumerator<DocumentElement> GetEnumerator()
        {
            LayoutBox documentLayoutBox = DocumentStructureCollection.GetFirstChild(this.owner.FirstLayoutBox);
            if (documentLayoutBox != null)
            {
                LayoutBox currentBox = documentLayoutBox;
                DocumentElement lastAddedDocumentElement = null;
                while (currentBox != null)
                {
                    // Consecutive boxes of the same element are collapsed, so boxes A1, A2, B1
                    // yield A and then B. Each step is limited to siblings for elements on the
                    // owner's level.
                    if (lastAddedDocumentElement != currentBox.AssociatedDocumentElement)
                    {
                        lastAddedDocumentElement = currentBox.AssociatedDocumentElement;
                        yield return lastAddedDocumentElement;
                    }
                    currentBox = DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(currentBox, this.owner);
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }
}
