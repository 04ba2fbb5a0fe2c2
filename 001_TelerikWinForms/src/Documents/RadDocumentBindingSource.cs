/*
 * Presents the pages of a RadDocument's layout as a read-only, observable list of
 * DocumentPageItem, built from the section layout boxes under the document's root layout box. The
 * list lives in a private ObservableCollection. It is filled when Document is set, or the first
 * time the list is read after the document is set. Its changes are forwarded as this object's
 * CollectionChanged. Around each presentation change, the page count is recorded before the change
 * and compared after it, so that only the tail of the list is extended or trimmed. Every mutating
 * IList member throws NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Collections.ObjectModel;
using System.ComponentModel;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents
{
    [Obsolete("This class has been deprecated.")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RadDocumentBindingSource : INotifyPropertyChanged, INotifyCollectionChanged, IList<DocumentPageItem>
    {
        #region Fields

        RadDocument document;
        /// <summary>
        /// Cached page items, index i being the page at position i among the layout box's children;
        /// the list changes only through SynchItems and the trimming in
        /// document_PresentationChanged.
        /// </summary>
        ObservableCollection<DocumentPageItem> items;
        /// <summary>
        /// Page count recorded in document_PresentationChanging and compared against the new count
        /// in document_PresentationChanged.
        /// </summary>
        int oldPageCount;

        NotifyCollectionChangedEventHandler collectionChanged;
        PropertyChangedEventHandler propertyChanged;

        /// <summary>
        /// True once the items have been filled for the current document, so SynchItems(bool) does
        /// not append a second copy; reset when the document is replaced.
        /// </summary>
        bool itemsSynched;

        #endregion

        #region Ctor

        public RadDocumentBindingSource()
        {
            this.items = new ObservableCollection<DocumentPageItem>();
            // Every change to the inner list is re-raised to this object's listeners unless
            // SynchItems temporarily detaches this handler.
            this.items.CollectionChanged += this.items_CollectionChanged;
        }

        public RadDocumentBindingSource(RadDocument document)
            : this()
        {
            this.Document = document;
        }

        #endregion

        #region Properties

        public RadDocument Document
        {
            get
            {
                return this.document;
            }
            set
            {
                // Order matters: the old document is unhooked and the items cleared before the
                // field changes, and the new one is hooked and synched after PropertyChanged is
                // raised.
                if (this.document != value)
                {
                    this.DoOnDocumentChanging();
                    this.document = value;
                    this.OnPropertyChanged("Document");
                    this.DoOnDocumentChanged();
                }
            }
        }

        #endregion

        #region Event Handlers

        void DoOnDocumentChanged()
        {
            if (document != null)
            {
                // Removal in DoOnDocumentChanging creates new delegates, which still match these
                // because delegate equality compares target and method.
                document.PresentationChanging += new System.EventHandler(this.document_PresentationChanging);
                document.PresentationChanged += new System.EventHandler<Model.PresentationChangedEventArgs>(this.document_PresentationChanged);
            }
            // Fills with notifications on, so listeners receive an Add event for each page of the
            // new document.
            this.SynchItems(false);
        }

        void DoOnDocumentChanging()
        {   
            // Clearing raises a Reset to listeners through the forwarded CollectionChanged.
            if (itemsSynched)
            {
                items.Clear();
                itemsSynched = false;
            }

            if (document != null)
            {
                document.PresentationChanging -= new System.EventHandler(this.document_PresentationChanging);
                document.PresentationChanged -= new System.EventHandler<Model.PresentationChangedEventArgs>(this.document_PresentationChanged);
            }
        }

        void document_PresentationChanging(object sender, System.EventArgs e)
        {
            // May perform the initial fill with notifications suppressed, so the recorded count
            // matches the list that is about to be adjusted.
            this.oldPageCount = this.GetPageCount();
        }

        private int GetPageCount()
        {
            // Lazily fills the list without raising events; for a null document nothing is filled
            // and the count is 0.
            this.SynchItems(true);

            if (this.document == null)
            {
                return 0;
            }

            return this.items.Count;
        }

        void document_PresentationChanged(object sender, System.EventArgs e)
        {
            // Page count after the change, taken as one more than the ChildIndex of the last child
            // layout box.
            int newPageCount = this.document.DocumentLayoutBox.ChildLayoutBoxes.Last.ChildIndex + 1;

            // Pages below oldPageCount keep their existing items; only the tail changes. Example:
            // 3 pages growing to 5 appends items for pages 3 and 4.
            if (this.oldPageCount < newPageCount)
            {
                this.OnPropertyChanged("Count");
                this.SynchItems(this.oldPageCount, false);
            }
            else if (this.oldPageCount > newPageCount)
            {
                this.OnPropertyChanged("Count");

                // Removes from the end backwards so earlier indices stay valid. Example: 5 pages
                // shrinking to 3 removes index 4, then index 3.
                for (int i = this.oldPageCount - 1; i >= newPageCount; i--)
                {
                    this.items.RemoveAt(i);
                }
            }
        }

        private void items_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            this.OnCollectionChanged(e);
        }

        #endregion

        #region Methods

        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs args)
        {
            if (this.collectionChanged != null)
            {
                this.collectionChanged(this, args);
            }
        }

        protected virtual void OnPropertyChanged(System.String propertyName)
        {
            if (this.propertyChanged != null)
            {
                this.propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region Events

        public event NotifyCollectionChangedEventHandler CollectionChanged
        {
            add
            {
                // Explicit accessors store handlers in a plain delegate field, which
                // OnCollectionChanged invokes.
                this.collectionChanged = (NotifyCollectionChangedEventHandler)System.Delegate.Combine(this.collectionChanged, value);
            }
            remove
            {
                this.collectionChanged = (NotifyCollectionChangedEventHandler)System.Delegate.Remove(this.collectionChanged, value);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                this.propertyChanged = (PropertyChangedEventHandler)System.Delegate.Combine(this.propertyChanged, value);
            }
            remove
            {
                this.propertyChanged = (PropertyChangedEventHandler)System.Delegate.Remove(this.propertyChanged, value);
            }
        }

        #endregion

        #region IList<DocumentPageItem> Members

        void ICollection<DocumentPageItem>.Add(DocumentPageItem item)
        {
            throw new System.NotSupportedException(); 
        }

        void ICollection<DocumentPageItem>.Clear()
        {
            throw new System.NotSupportedException();
        }

        bool ICollection<DocumentPageItem>.Contains(DocumentPageItem item)
        {
            throw new System.NotSupportedException();
        }

        void ICollection<DocumentPageItem>.CopyTo(DocumentPageItem[] array, int arrayIndex)
        {
            throw new System.NotSupportedException();
        }

        int ICollection<DocumentPageItem>.Count
        {
            get
            {
                // Reading Count can trigger the initial fill.
                return this.GetPageCount();
            }
        }

        bool ICollection<DocumentPageItem>.IsReadOnly
        {
            get
            {
                return true;
            }
        }

        bool ICollection<DocumentPageItem>.Remove(DocumentPageItem item)
        {
            throw new System.NotSupportedException();
        }

        IEnumerator<DocumentPageItem> IEnumerable<DocumentPageItem>.GetEnumerator()
        {
            this.SynchItems(true);

            return this.items.GetEnumerator();
        }

        private void SynchItems(bool suspendNotifications)
        {
            // Runs the full fill at most once per document; later growth goes through the
            // fromIndex overload.
            if (itemsSynched || this.document == null)
            {
                return;
            }

            this.itemsSynched = true;
            this.SynchItems(0, suspendNotifications);
        }

        private void SynchItems(int fromIndex, bool suspendNotifications)
        {
            if (suspendNotifications)
            {
                // Detaching the forwarding handler keeps the Adds made during a lazy fill from
                // reaching listeners; it is reattached at the end.
                this.items.CollectionChanged -= this.items_CollectionChanged;
            }

            int pageIndex = 0;
            // Enumerates every child box from the start so pageIndex matches the box position, but
            // only adds items at or past fromIndex. Each child is cast to SectionLayoutBox, so any
            // other box type throws InvalidCastException.
            foreach (var item in this.document.DocumentLayoutBox.ChildLayoutBoxes)
            {
                var sectionLayoutBox = (SectionLayoutBox)item;
                if (pageIndex >= fromIndex)
                {
                    this.items.Add(new DocumentPageItem(document, sectionLayoutBox, pageIndex));
                }
                pageIndex++;
            }

            if (suspendNotifications)
            {
                this.items.CollectionChanged += this.items_CollectionChanged;
            }
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return ((IEnumerable<DocumentPageItem>)this).GetEnumerator();
        }

        #endregion

        #region IList<DocumentPageItem> Members

        int IList<DocumentPageItem>.IndexOf(DocumentPageItem item)
        {
            // Searches only the cached items and does not fill them first, so it returns -1 before
            // the list has been synched.
            return this.items.IndexOf(item);
        }

        void IList<DocumentPageItem>.Insert(int index, DocumentPageItem item)
        {
            throw new System.NotSupportedException();
        }

        void IList<DocumentPageItem>.RemoveAt(int index)
        {
            throw new System.NotSupportedException();
        }

        DocumentPageItem IList<DocumentPageItem>.this[int index]
        {
            get
            {
                // Fills lazily before indexing; an index outside the synched pages throws from the
                // inner collection.
                this.SynchItems(true);
                var item = this.items[index];
                
                return item;
            }
            set
            {
                throw new System.NotSupportedException();
            }
        }

        #endregion
    }
}
