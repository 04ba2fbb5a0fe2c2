/*
 * A Collection<T> that overrides the four mutation hooks so that inserts, replacements, removals
 * and clears all raise ItemChanged. It also subscribes to PropertyChanged on members that
 * implement INotifyPropertyChanged, so a change inside an item raises ItemChanged too. Attach and
 * Detach are called at the points where an item enters or leaves the list, which keeps these
 * subscriptions matched to membership.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Utils
{
    /// <summary>
    /// Raised by a NotifiableCollection for the item that was added, removed, replaced or changed.
    /// </summary>
    public class NotifyCollectionChangeEventArgs : EventArgs
    {
        public NotifyCollectionChangeEventArgs(object item)
        {
            this.Item = item;
        }

        public object Item { get; private set; }
    }

    /// <summary>
    /// A list that raises ItemChanged when items are added, removed or replaced, and when an item that
    /// notifies property changes changes.
    /// </summary>
    public class NotifiableCollection<T> : Collection<T>
    {
        public NotifiableCollection()
        {
        }

        /// <summary>
        /// Items go through Add, so each one is attached; nothing can be subscribed to ItemChanged
        /// yet, so no events reach anyone here.
        /// </summary>
        public NotifiableCollection(IEnumerable<T> items)
        {
            foreach (T item in items)
            {
                this.Add(item);
            }
        }

        public event EventHandler<NotifyCollectionChangeEventArgs> ItemChanged;

        protected override void InsertItem(int index, T item)
        {
            // The base insert runs first, so handlers see the item already at its index.
            base.InsertItem(index, item);
            this.Attach(item);
            this.OnItemChanged(item);
        }

        protected override void SetItem(int index, T item)
        {
            // The old item is detached before it is replaced so its later changes stop raising
            // events; the event reports only the new item.
            this.Detach(this[index]);
            base.SetItem(index, item);
            this.Attach(item);
            this.OnItemChanged(item);
        }

        protected override void RemoveItem(int index)
        {
            // The item is read before removal because afterwards the index refers to the next
            // element.
            T item = this[index];
            this.Detach(item);
            base.RemoveItem(index);
            this.OnItemChanged(item);
        }

        protected override void ClearItems()
        {
            // Every item is detached, then a single event with a null Item is raised instead of
            // one per item.
            foreach (T item in this)
            {
                this.Detach(item);
            }

            base.ClearItems();
            this.OnItemChanged(null);
        }

        private void Attach(T item)
        {
            // An item added twice is subscribed twice, so one property change raises ItemChanged
            // twice until both copies are removed.
            INotifyPropertyChanged notifying = item as INotifyPropertyChanged;
            if (notifying != null)
            {
                notifying.PropertyChanged += this.Item_PropertyChanged;
            }
        }

        private void Detach(T item)
        {
            INotifyPropertyChanged notifying = item as INotifyPropertyChanged;
            if (notifying != null)
            {
                notifying.PropertyChanged -= this.Item_PropertyChanged;
            }
        }

        private void Item_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.OnItemChanged(sender);
        }

        private void OnItemChanged(object item)
        {
            // The handler is copied to a local, so an unsubscribe between the null check and the
            // call cannot leave a null delegate.
            EventHandler<NotifyCollectionChangeEventArgs> handler = this.ItemChanged;
            if (handler != null)
            {
                handler(this, new NotifyCollectionChangeEventArgs(item));
            }
        }
    }
}
