/*
 * Wraps a DocumentElementCollection as a typed collection of one element kind, passing storage,
 * lookup and removal to the wrapped collection and casting results to TInheritor. Additions first
 * pass VerifyChildren, which refuses elements that already have a parent and then runs the
 * subclass hook. Only after the inner collection accepts the element are ElementAdded and then
 * CollectionChanged raised. First and Last are derived from the inner collection on each read
 * rather than kept as state. The non-generic IList indexer walks NextSibling links from a cached
 * index/element pair, so AddBefore, AddAfter, Clear, Remove and Detach clear that cache.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Model
{
    public abstract class SpecializedDocumentElementCollection<TInheritor> : ICollection<TInheritor>, IList
        where TInheritor : DocumentElement
    {
        /// <summary>
        /// Adapts the inner collection's element enumerator to IEnumerator&lt;TInheritor&gt;; the
        /// generic Current casts each element, so an element of another type throws
        /// InvalidCastException when it is read, while the non-generic Current returns it uncast.
        /// </summary>
        public class InnerCollectionEnumerator : IEnumerator<TInheritor>, IEnumerator
        {
            IEnumerator<DocumentElement> enumerator;

            internal InnerCollectionEnumerator(IEnumerable<DocumentElement> list)
            {
                this.enumerator = list.GetEnumerator();
            }

            #region IDisposable Members

            void IDisposable.Dispose()
            {
                enumerator.Dispose();
            }

            #endregion

            #region IEnumerator<TInheritor> Members

            TInheritor IEnumerator<TInheritor>.Current
            {
                get { return (TInheritor)enumerator.Current; }
            }

            #endregion

            #region IEnumerator Members

            object System.Collections.IEnumerator.Current
            {
                get { return enumerator.Current; }
            }

            bool System.Collections.IEnumerator.MoveNext()
            {
                return enumerator.MoveNext();
            }

            void System.Collections.IEnumerator.Reset()
            {
                enumerator.Reset();
            }

            #endregion
        }

        /// <summary>
        /// Raised once per added element, before CollectionChanged, by Add, AddBefore and AddAfter.
        /// </summary>
        public event EventHandler<ElementAddedEventArgs> ElementAdded;

        protected virtual void OnElementAdded(DocumentElement element)
        {
            if (this.ElementAdded != null)
            {
                this.ElementAdded(this, new ElementAddedEventArgs(element));
            }
        }

        /// <summary>
        /// Raised after any add, after Clear, and after a Remove that found the item; Detach raises
        /// nothing.
        /// </summary>
        public event EventHandler CollectionChanged;

        protected virtual void OnCollectionChanged()
        {
            if (this.CollectionChanged != null)
            {
                this.CollectionChanged(this, EventArgs.Empty);
            }
        }

        #region Fields

        /// <summary>
        /// Holds the actual elements; every member reads or changes it, so this wrapper keeps no
        /// copy of its own.
        /// </summary>
        DocumentElementCollection innerCollection;

        #endregion

        #region Constructor

        internal SpecializedDocumentElementCollection(DocumentElementCollection innerCollection)
        {
            this.innerCollection = innerCollection;
        }

        #endregion

        #region Properties

        protected internal DocumentElementCollection InnerCollection
        {
            get
            {
                return this.innerCollection;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Walks the typed enumerator, so the array follows enumeration order and an element of
        /// another type throws InvalidCastException.
        /// </summary>
        public TInheritor[] ToArray()
        {
            List<TInheritor> list = new List<TInheritor>();
            foreach (TInheritor inheritor in this)
            {
                list.Add(inheritor);
            }

            return list.ToArray();
        }

        /// <summary>
        /// Runs before any insertion, so a refused element leaves the collection unchanged and
        /// raises no events; subclasses add their own checks through VerifyChildrenOverride.
        /// </summary>
        void VerifyChildren(TInheritor item)
        {
            if (item.Parent != null)
            {
                throw new InvalidOperationException("Element already added to another collection.");
            }

            this.VerifyChildrenOverride(item);
        }

        protected virtual void VerifyChildrenOverride(TInheritor item)
        {
        }

        /// <summary>
        /// The inner collection is changed only after verification passes; unlike the positional
        /// inserts below, this does not clear the indexer cache.
        /// </summary>
        public void Add(TInheritor item)
        {
            this.VerifyChildren(item);

            innerCollection.Add(item);

            this.OnElementAdded(item);
            this.OnCollectionChanged();
        }
        /// <summary>
        /// The indexer cache is cleared because items after the insertion point change position.
        /// </summary>
        public void AddBefore(TInheritor item, TInheritor newItem)
        {
            this.VerifyChildren(newItem);

            innerCollection.AddBefore(item, newItem);
            this.elementAtEnumerationIndex = null;

            this.OnElementAdded(newItem);
            this.OnCollectionChanged();
        }

        public void AddAfter(TInheritor item, TInheritor newItem)
        {
            this.VerifyChildren(newItem);

            innerCollection.AddAfter(item, newItem);
            this.elementAtEnumerationIndex = null;

            this.OnElementAdded(newItem);
            this.OnCollectionChanged();
        }

        /// <summary>
        /// Raises CollectionChanged but no ElementAdded; the cache is cleared because the cached
        /// element is no longer in the collection.
        /// </summary>
        public void Clear()
        {
            innerCollection.Clear();
            this.elementAtEnumerationIndex = null;

            this.OnCollectionChanged();
        }

        public bool Contains(TInheritor item)
        {
            return innerCollection.Contains(item);
        }

        public void CopyTo(TInheritor[] array, int arrayIndex)
        {
            innerCollection.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Null for an empty inner collection; otherwise the document element associated with the
        /// inner collection's first entry, cast to TInheritor.
        /// </summary>
        public TInheritor First
        {
            get
            {
                if (innerCollection.First == null)
                {
                    return null;
                }

                return (TInheritor)this.innerCollection.First.AssociatedDocumentElement;
            }
        }

        public TInheritor Last
        {
            get
            {
                if (innerCollection.First == null)
                {
                    return null;
                }

                DocumentElement element = null;

                // Table, row and cell owners get the last element by enumerating every sibling and
                // keeping the final one, so the cost grows with the count; with A, B, C the loop
                // ends holding C.
                if (innerCollection.Owner is TableCell || innerCollection.Owner is TableRow || innerCollection.Owner is Table)
                {
                    element = innerCollection.First.AssociatedDocumentElement;
                    foreach (DocumentElement siblingElement in innerCollection)
                    {
                        element = siblingElement;
                    }
                }
                else
                {
                    // Other owners take the last child of the owner's last layout box; when that
                    // box has no child the result stays null.
                    LayoutBox layoutBox = innerCollection.Owner.LastLayoutBox;

                    LayoutBox lastChild = DocumentStructureCollection.GetLastChild(layoutBox);
                    if (lastChild != null)
                    {
                        element = lastChild.AssociatedDocumentElement;
                    }
                }


                return (TInheritor)element;
            }
        }

        public int Count
        {
            get
            {
                return innerCollection.Count;
            }
        }

        public bool IsReadOnly
        {
            get
            {
                return ((IList)innerCollection).IsReadOnly;
            }
        }

        /// <summary>
        /// The cache is cleared even when nothing was removed; CollectionChanged is raised only
        /// when the inner Remove returns true.
        /// </summary>
        public bool Remove(TInheritor item)
        {
            bool success = innerCollection.Remove(item);
            this.elementAtEnumerationIndex = null;

            if (success)
            {
                this.OnCollectionChanged();
            }

            return success;
        }

        /// <summary>
        /// Removes through the inner Detach without raising any event; the cache is cleared first
        /// so the indexer cannot return the detached element.
        /// </summary>
        public bool Detach(TInheritor item)
        {
            this.elementAtEnumerationIndex = null;
            return innerCollection.Detach(item);
        }

        #endregion

        #region IEnumerable<TInheritor> Members

        public IEnumerator<TInheritor> GetEnumerator()
        {
            return new InnerCollectionEnumerator(innerCollection);
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// Returns the inner enumerator directly, so non-generic enumeration yields the elements
        /// uncast.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.innerCollection.GetEnumerator();
        }

        #endregion

        #region IList Members

        /// <summary>
        /// The cast runs first, so an object of another type throws InvalidCastException before
        /// anything changes; verification and events then follow Add.
        /// </summary>
        int IList.Add(object value)
        {
            this.Add((TInheritor)value);
            return 0;
        }

        void IList.Clear()
        {
            this.Clear();
        }

        bool IList.Contains(object value)
        {
            // A non-null value of another type fails the cast with InvalidCastException instead of
            // returning false.
            return this.innerCollection.Contains((TInheritor)value);
        }

        int IList.IndexOf(object value)
        {
            throw new NotImplementedException();
        }

        void IList.Insert(int index, object value)
        {
            throw new NotImplementedException();
        }

        bool IList.IsFixedSize
        {
            get { return false; }
        }

        /// <summary>
        /// Always false here, whereas the public IsReadOnly reports the inner collection's value.
        /// </summary>
        bool IList.IsReadOnly
        {
            get { return false; }
        }

        void IList.Remove(object value)
        {
            this.Remove((TInheritor)value);
        }

        void IList.RemoveAt(int index)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Position and element of the last indexer lookup; a null element means no cached
        /// position, which forces the next lookup to start from First at index 0.
        /// </summary>
        int lastEnumerationIndex;
        DocumentElement elementAtEnumerationIndex;

        /// <summary>
        /// Sequential lookups cost one NextSibling step each: with the cache at index 2, asking for
        /// 5 steps three times from the cached element, asking for 2 returns it directly, and
        /// asking for 1 restarts at First and steps once.
        /// </summary>
        object IList.this[int index]
        {
            get
            {
                if (this.elementAtEnumerationIndex != null)
                {
                    if (index == this.lastEnumerationIndex)
                    {
                        return this.elementAtEnumerationIndex;
                    }
                }
                else
                {
                    this.lastEnumerationIndex = 0;
                    this.elementAtEnumerationIndex = this.First;
                }

                // NextSibling only moves forward, so a lower index restarts the walk from First.
                if (index < this.lastEnumerationIndex)
                {
                    this.lastEnumerationIndex = 0;
                    this.elementAtEnumerationIndex = this.First;
                }

                bool isForward = index > this.lastEnumerationIndex;
                for (int i = this.lastEnumerationIndex; i < index; i += isForward ? 1 : -1)
                {
                    if (isForward)
                    {
                        this.elementAtEnumerationIndex = this.elementAtEnumerationIndex.NextSibling;
                    }

                    this.lastEnumerationIndex += isForward ? 1 : -1;
                }

                if (this.lastEnumerationIndex < index)
                {
                    throw new IndexOutOfRangeException("index");
                }

                return this.elementAtEnumerationIndex;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        #endregion

        #region ICollection Members

        void ICollection.CopyTo(Array array, int index)
        {
            throw new NotImplementedException();
        }

        int ICollection.Count
        {
            get { return this.Count; }
        }

        bool ICollection.IsSynchronized
        {
            get { throw new NotImplementedException(); }
        }

        object ICollection.SyncRoot
        {
            get { throw new NotImplementedException(); }
        }

        #endregion

        /// <summary>
        /// Each element goes through Add, so each is verified and raises both events; if one is
        /// refused, the elements before it stay added.
        /// </summary>
        public void AddRange(IEnumerable<TInheritor> range)
        {
            foreach (TInheritor element in range)
            {
                this.Add(element);
            }
        }
    }
}
