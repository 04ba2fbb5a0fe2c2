using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents a collection of <see cref="TableGridColumn"/> instances which describe the table columns widths.
    /// </summary>
    public class TableGridColumnCollection : IList<TableGridColumn>
    {
        /// <summary>
        /// A plain list wrapper: no sorting, no duplicate check, no null check and no change
        /// notification, unlike TabStopCollection.
        /// </summary>
        List<TableGridColumn> innerList;

        /// <summary>
        /// Gets a value indicating whether this collection is read-only.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the count of the <see cref="TableGridColumn"/> instances in this collection.
        /// </summary>
        public int Count
        {
            get
            {
                return this.innerList.Count;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableGridColumnCollection"/> class.
        /// </summary>
        public TableGridColumnCollection()
        {
            this.innerList = new List<TableGridColumn>();
        }

        /// <summary>
        /// Adds an item to the collection.
        /// </summary>
        /// <param name="item">The object to add to the collection.</param>
        public void Add(TableGridColumn item)
        {
            this.innerList.Add(item);
        }

        /// <summary>
        /// Removes the first occurrence of a specific object from the collection.
        /// </summary>
        /// <param name="item">The object to remove from the collection.</param>
        /// <returns>
        /// true if item was successfully removed from the collection; otherwise, false. This method also returns false if item is not found in the original collection.
        /// </returns>
        public bool Remove(TableGridColumn item)
        {
            return this.innerList.Remove(item);
        }

        /// <summary>
        /// Removes the last <see cref="TableGridColumn"/> instance from the collection.
        /// </summary>
        public void RemoveLast()
        {
            // On an empty collection this is RemoveAt(-1), which throws
            // ArgumentOutOfRangeException.
            this.innerList.RemoveAt(this.innerList.Count - 1);
        }

        /// <summary>
        /// Removes all items from the collection.
        /// </summary>
        public void Clear()
        {
            this.innerList.Clear();
        }
        
        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
        /// </returns>
        public IEnumerator<TableGridColumn> GetEnumerator()
        {
            return this.innerList.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        /// <summary>
        /// Determines whether the collection contains a specific value.
        /// </summary>
        /// <param name="item">The object to locate in the collection.</param>
        /// <returns>
        /// true if item is found in the collection; otherwise, false.
        /// </returns>
        public bool Contains(TableGridColumn item)
        {
            return this.innerList.Contains(item);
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
        public void CopyTo(TableGridColumn[] array, int arrayIndex)
        {
            this.innerList.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets or sets the item at the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>The object at the specified index.</returns>
        public TableGridColumn this[int index]
        {
            get
            {
                return this.innerList[index];
            }
            set
            {
                // Replaces the item with no validation; the index must already exist.
                this.innerList[index] = value;
            }
        }

        /// <summary>
        /// Determines the index of a specific item in the collection.
        /// </summary>
        /// <param name="item">The item to locate in the collection.</param>
        /// <returns>
        /// The index of item if found in the collection; otherwise, -1.
        /// </returns>
        public int IndexOf(TableGridColumn item)
        {
            return this.innerList.IndexOf(item);
        }

        /// <summary>
        /// Inserts an item to the collection at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which item should be inserted.</param>
        /// <param name="item">The object to insert into the collection.</param>
        public void Insert(int index, TableGridColumn item)
        {
            // Valid indices run from 0 to Count inclusive; Count appends.
            this.innerList.Insert(index, item);
        }

        /// <summary>
        /// Removes the item at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the item to remove.</param>
        public void RemoveAt(int index)
        {
            this.innerList.RemoveAt(index);
        }
    }
}
