using System;
using System.ComponentModel;
using System.Linq;
using System.Collections.Generic;
using System.Collections;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents an ordered collection of unique <see cref="TabStop"/> instances.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("Count = {Count}")]
    public class TabStopCollection : ICollection<TabStop>, IList
    {
        #region Fields

        /// <summary>
        /// Kept sorted by Position: OnAdd re-sorts after each append, and NotifyPropertyChange
        /// re-sorts when a stop's Position changes. The lookups below stop early or use First and
        /// Last, so they depend on that order.
        /// </summary>
        private readonly List<TabStop> list;
        /// <summary>
        /// Null until SetOwner is called. It is read only to find the paragraph whose
        /// DefaultTabWidth applies.
        /// </summary>
        private ParagraphProperties owner;

        #endregion

        #region Properties

        /// <summary>
        /// Gets the number of elements contained in the collection.
        /// </summary>
        public int Count
        {
            get
            {
                return this.list.Count;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is read only.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Falls back to 48 when there is no owner or the owner element is not a Paragraph. Default
        /// stops then fall at 48, 96, 144 and so on.
        /// </summary>
        private double DefaultTabWidth
        {
            get
            {
                if (this.owner != null && this.owner.OwnerDocumentElement != null && this.owner.OwnerDocumentElement is Paragraph)
                {
                    return ((Paragraph)this.owner.OwnerDocumentElement).DefaultTabWidth;
                }

                return 48d;
            }
        }

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="TabStopCollection"/> class.
        /// </summary>
        public TabStopCollection()
        {
            this.list = new List<TabStop>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TabStopCollection"/> class.
        /// </summary>
        /// <param name="tabStops">The tab stops to copy from.</param>
        public TabStopCollection(IEnumerable<TabStop> tabStops)
            : this()
        {
            Guard.ThrowExceptionIfNull(tabStops, "tabStops");
            this.AddRangeCopy(tabStops);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TabStopCollection"/> class.
        /// </summary>
        /// <param name="fromCollection">The collection to copy from.</param>
        public TabStopCollection(TabStopCollection fromCollection)
            : this()
        {
            Guard.ThrowExceptionIfNull(fromCollection, "fromCollection");
            this.AddRangeCopy(fromCollection);
        }

        internal void SetOwner(ParagraphProperties owner)
        {
            Guard.ThrowExceptionIfNull(owner, "owner");
            this.owner = owner;
        }

        /// <summary>
        /// Returns an enumerable of all the tab stops for a given left indent width.
        /// </summary>
        public IEnumerable<TabStop> GetTabStopsByWidth(float width)
        {
            // Relies on the sorted order and ends at the first stop past width. For stops 20, 50,
            // 100 and width 60, this yields 20 and 50.
            for (int i = 0; i < this.list.Count; i++)
            {
                var tabStop = this.list[i];
                if (tabStop.Position <= width)
                    yield return tabStop;
                else
                    yield break;
            }
        }

        /// <summary>
        /// Returns an enumerable of all the default tab stops after a given left indent width.
        /// (left indent smaller than default tab stop position - default tab stop).
        /// </summary>
        public IEnumerable<TabStop> GetTrailingDefaultTabStopsByWidth(float width)
        {
            // Default stops start at the first multiple of DefaultTabWidth strictly after the last
            // explicit stop. With last = 100 and a width of 48, floor(100/48) * 48 = 96, so the
            // first stop is 144. With last = 96 it is also 144, so no default stop ever sits on
            // the last explicit one. An empty list starts at 48.
            double last = 0;
            if (this.list.Count > 0)
            {
                last = this.list.Last().Position;
            }
            var x = DefaultTabWidth * Math.Floor(last / this.DefaultTabWidth);
            x += this.DefaultTabWidth;

            while (x <= width)
            {
                yield return new TabStop(TabStopType.Left, x, TabStopLeader.None);
                x += this.DefaultTabWidth;
            }
        }

        /// <summary>
        /// Returns the stop that a tab starting at tabPosition jumps to, and the width that tab
        /// occupies. Explicit stops are used only while tabPosition is before the last explicit
        /// stop; default stops are used after it.
        /// </summary>
        internal TabStopLayoutInfo GetTabStopLayoutInfoByTabPosition(float tabPosition)
        {
            // Rounding up means a position of 47.2 counts as 48. With the default width of 48 it
            // then lands on the default stop and moves on to 96, instead of producing a sliver of
            // width.
            tabPosition = (float)Math.Ceiling(tabPosition);

            if (this.list.Count > 0)
            {
                if (tabPosition < this.list.Last().Position)
                {
                    // Before the first stop, the width is the first stop's Position itself,
                    // measured from zero, not from tabPosition.
                    if (tabPosition < this.list.First().Position)
                    {
                        var tabStop = this.list.First();
                        return new TabStopLayoutInfo(tabStop, tabStop.Position);
                    }
                    int startIndex = 0;
                    for (; startIndex < this.list.Count - 1; startIndex++)
                    {
                        var fromTabStop = this.list[startIndex];
                        var toTabStop = this.list[startIndex + 1];
                        // The width is the whole gap between the two surrounding stops, not the
                        // distance from tabPosition. For stops 20 and 50 and tabPosition 30, this
                        // returns stop 50 with width 30. Because the list is sorted, any
                        // tabPosition in [first, last) matches one gap.
                        if (tabPosition >= fromTabStop.Position && tabPosition < toTabStop.Position)
                        {
                            return new TabStopLayoutInfo(toTabStop, toTabStop.Position - fromTabStop.Position);
                        }
                    }
                }
            }

            // Here tabPosition is at or past the last explicit stop, or there are none.
            // tabPositionEnd is the next multiple of DefaultTabWidth strictly after it: 100 with a
            // width of 48 gives base 96 and end 144.
            var baseTabPosition = this.DefaultTabWidth * Math.Floor(tabPosition / this.DefaultTabWidth);
            var tabPositionEnd = baseTabPosition + this.DefaultTabWidth;
            // The width is measured from the last explicit stop when that stop lies inside the
            // current default interval. For last = 100 and tabPosition 100, base becomes 100 and
            // the width is 144 - 100 = 44. base never exceeds tabPosition, so the width stays
            // positive for TabStopLayoutInfo.
            if (this.list.Count > 0 && baseTabPosition < this.list.Last().Position)
            {
                baseTabPosition = this.list.Last().Position;
            }
            return new TabStopLayoutInfo(new TabStop(TabStopType.Left, tabPositionEnd, TabStopLeader.None), tabPositionEnd - baseTabPosition);
        }

        #region ICollection<TabStop>

        /// <summary>
        /// Adds an item to the collection.
        /// </summary>
        /// <param name="item">The object to add to the collection.</param>
        public void Add(TabStop item)
        {
            // A stop that Contains already finds is ignored silently, with no OnAdd and no Changed
            // event.
            if (!this.list.Contains(item))
            {
                this.list.Add(item);
                this.OnAdd(item);
            }
        }

        /// <summary>
        /// Adds copied objects to the collection. If the given collection contains 
        /// the same instance more than ones all but the first one are ignored.
        /// </summary>
        /// <param name="items">The objects to copy and add.</param>
        public void AddRangeCopy(IEnumerable<TabStop> items)
        {
            foreach (var item in items)
            {
                // Adds clones, so the source collection's stops keep their owner and are not
                // re-parented here.
                this.Add(item.Clone());
            }
        }

        /// <summary>
        /// Removes the first occurrence of a specific object from the collection.
        /// </summary>
        /// <param name="item">The object to remove from the collection.</param>
        /// <returns>
        /// true if item was successfully removed from the collection; otherwise, false. This method also returns false if item is not found in the original collection.
        /// </returns>
        public bool Remove(TabStop item)
        {
            // OnRemove, which detaches the owner and raises Changed, runs only when an item was
            // actually removed.
            bool success = this.list.Remove(item);

            if (success)
            {
                this.OnRemove(item);
            }
            return success;
        }

        /// <summary>
        /// Removes the given objects from the collection.
        /// </summary>
        /// <param name="items">The objects to remove.</param>
        public void RemoveRange(IEnumerable<TabStop> items)
        {
            foreach (TabStop item in items)
            {
                this.Remove(item);
            }
        }

        /// <summary>
        /// Removes all items from the collection.
        /// </summary>
        public void Clear()
        {
            // Goes through Remove so each stop is detached and Changed fires once per item. The
            // loop walks backwards so that removals do not shift indices not yet visited.
            for (int i = this.list.Count - 1; i >= 0; i--)
            {
                this.Remove(this.list[i]);
            }
        }

        /// <summary>
        /// Determines whether the collection contains a specific value.
        /// </summary>
        /// <param name="item">The object to locate in the collection.</param>
        /// <returns>
        /// true if item is found in the collection; otherwise, false.
        /// </returns>
        public bool Contains(TabStop item)
        {
            return this.list.Contains(item);
        }

        /// <summary>
        /// Copies the elements of the collection to an <see cref="T:System.Array"/>, starting at a particular <see cref="T:System.Array"/> index.
        /// </summary>
        /// <param name="array">The one-dimensional <see cref="T:System.Array"/> that is the destination of the elements copied from collection. The <see cref="T:System.Array"/> must have zero-based indexing.</param>
        /// <param name="arrayIndex">The zero-based index in array at which copying begins.</param>
        /// <exception cref="T:System.ArgumentNullException">
        /// array is null.
        /// </exception>
        /// <exception cref="T:System.ArgumentOutOfRangeException">
        /// arrayIndex is less than 0.
        /// </exception>
        /// <exception cref="T:System.ArgumentException">
        /// array is multidimensional.
        /// -or- 
        /// arrayIndex is equal to or greater than the length of array.
        /// -or- 
        /// The number of elements in the source collection is greater than the available space from arrayIndex to the end of the destination array.
        /// </exception>
        public void CopyTo(TabStop[] array, int arrayIndex)
        {
            list.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
        /// </returns>
        public IEnumerator<TabStop> GetEnumerator()
        {
            return this.list.GetEnumerator();
        }

        #endregion

        #region IEnumerable

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        #endregion

        #region Helper

        private void EnsureSorted()
        {
            // List.Sort is not stable, so stops with equal Position may swap places.
            this.list.Sort((x, y) => x.Position.CompareTo(y.Position));
        }

        #endregion

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>A copy of this collection.</returns>
        public TabStopCollection Clone()
        {
            return new TabStopCollection(this);
        }

        /// <summary>
        /// Called when a child stop changes. Only a Position change can break the order, so only
        /// that re-sorts, but every change raises Changed.
        /// </summary>
        internal void NotifyPropertyChange(PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Position")
            {
                this.EnsureSorted();
            }

            this.OnChange();
        }

        /// <summary>
        /// Called when an <see cref="TabStop"/> is added to the collection.
        /// </summary>
        /// <param name="item">The item being added.</param>
        protected virtual void OnAdd(TabStop item)
        {
            // The owner is set first so that later property changes on the item reach
            // NotifyPropertyChange. The sort is needed because Add appends at the end.
            item.SetOwner(this);
            this.EnsureSorted();
            this.OnChange();
        }

        /// <summary>
        /// Called when an <see cref="TabStop"/> is removed from the collection.
        /// </summary>
        /// <param name="item">The item being removed.</param>
        protected virtual void OnRemove(TabStop item)
        {
            // Clears the link so a removed stop no longer points back to this collection.
            item.SetOwner(null);
            this.OnChange();
        }

        /// <summary>
        /// Occurs when change notification is necessary.
        /// </summary>
        public event EventHandler Changed;

        /// <summary>
        /// Called by child objects or internally when change notification is necessary.
        /// </summary>
        protected virtual void OnChange()
        {
            if (this.Changed != null)
            {
                this.Changed(this, EventArgs.Empty);
            }
        }

        #region IList

        public bool IsSynchronized
        {
            get
            {
                return ((ICollection)this.list).IsSynchronized;
            }
        }

        public object SyncRoot
        {
            get
            {
                return ((ICollection)this.list).SyncRoot;
            }
        }

        public bool IsFixedSize
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the index after sorting, which is not necessarily Count - 1. For a duplicate, it
        /// returns the index of the equal stop already stored. A value that is not a TabStop throws
        /// InvalidCastException.
        /// </summary>
        public int Add(object value)
        {
            var item = (TabStop)value;
            this.Add(item);

            return this.IndexOf(item);
        }

        public bool Contains(object value)
        {
            return this.Contains((TabStop)value);
        }

        public int IndexOf(object value)
        {
            return this.list.IndexOf((TabStop)value);
        }

        public void Insert(int index, object value)
        {
            // Order comes from Position alone, so positional insertion and replacement are not
            // supported.
            throw new NotSupportedException();
        }

        public void Remove(object value)
        {
            this.Remove((TabStop)value);
        }

        public void RemoveAt(int index)
        {
            // An invalid index throws in the list before OnRemove runs.
            var item = this.list[index];
            this.list.RemoveAt(index);
            this.OnRemove(item);
        }

        public object this[int index]
        {
            get
            {
                return this.list[index];
            }
            set
            {
                throw new NotSupportedException();
            }
        }

        public void CopyTo(Array array, int index)
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
