using System;
using System.Collections.Generic;
using System.Linq;
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
    /// <summary>
    /// Represents a collection of the context menu groups.
    /// </summary>
    public class ContextMenuGroupCollection : IList<ContextMenuGroup>
    {
        /// <summary>
        /// Groups keep the order they were added or inserted in; duplicates and nulls are allowed,
        /// since List&lt;T&gt; accepts them.
        /// </summary>
        List<ContextMenuGroup> groups;

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuGroupCollection"/> class.
        /// </summary>
        public ContextMenuGroupCollection()
        {
            this.groups = new List<ContextMenuGroup>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuGroupCollection"/> class.
        /// </summary>
        /// <param name="contextMenuGroups">
        /// The <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroup"/> items to include in this collection.
        /// </param>
        internal ContextMenuGroupCollection(IEnumerable<ContextMenuGroup> contextMenuGroups)
        {
            // The given sequence is copied into a new list, so later changes to the source do not
            // reach this collection, though the groups themselves are shared.
            this.groups = new List<ContextMenuGroup>(contextMenuGroups);
        }

        #region IList interface methods

        /// <summary>
        /// Gets the number of items in this <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroupCollection"/>.
        /// </summary>
        /// <value>
        /// The number of items in the collection.
        /// </value>
        public int Count
        {
            // Count counts groups, not the menu items inside them.
            get { return this.groups.Count; }
        }

        /// <summary>
        /// Determines the index of a specific item in the <see cref="T:System.Collections.Generic.IList`1"/>.
        /// </summary>
        /// <param name="item">The object to locate in the <see cref="T:System.Collections.Generic.IList`1"/>.</param>
        /// <returns>
        /// The index of <paramref name="item"/> if found in the list; otherwise, -1.
        /// </returns>
        public int IndexOf(ContextMenuGroup item)
        {
            return this.groups.IndexOf(item);
        }

        /// <summary>
        /// Inserts an item to the <see cref="T:System.Collections.Generic.IList`1"/> at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which <paramref name="item"/> should be inserted.</param>
        /// <param name="item">The object to insert into the <see cref="T:System.Collections.Generic.IList`1"/>.</param>
        public void Insert(int index, ContextMenuGroup item)
        {
            // Index may equal Count to append; other out-of-range values throw
            // ArgumentOutOfRangeException.
            this.groups.Insert(index, item);
        }

        /// <summary>
        /// Removes the <see cref="T:System.Collections.Generic.IList`1"/> item at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the item to remove.</param>
        public void RemoveAt(int index)
        {
            // Later groups move up one place, so saved indexes shift after a removal.
            this.groups.RemoveAt(index);
        }

        /// <summary>
        /// Gets the <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroup"/> at the specified index.
        /// </summary>
        /// <value>
        /// The <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroup"/> member at the specified index.
        /// </value>
        public ContextMenuGroup this[int index]
        {
            get
            {
                return this.groups[index];
            }
            set
            {
                // The replaced group is dropped from the collection but not cleared or otherwise
                // changed.
                this.groups[index] = value;
            }
        }

        /// <summary>
        /// Adds an item to the <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </summary>
        /// <param name="item">The object to add to the <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>
        public void Add(ContextMenuGroup item)
        {
            // Added groups go to the end, after any groups already present.
            this.groups.Add(item);
        }

        /// <summary>
        /// Removes all items from the <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </summary>
        public void Clear()
        {
            // Only the collection is emptied; the groups keep their items.
            this.groups.Clear();
        }

        /// <summary>
        /// Determines whether the <see cref="T:System.Collections.Generic.ICollection`1"/> contains a specific value.
        /// </summary>
        /// <param name="item">The object to locate in the <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>        
        /// <returns>
        /// True if <paramref name="item"/> is found in the <see cref="T:System.Collections.Generic.ICollection`1"/>; otherwise, false.
        /// </returns>
        public bool Contains(ContextMenuGroup item)
        {
            return this.groups.Contains(item);
        }

        /// <summary>
        /// Copies to groups.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        public void CopyTo(ContextMenuGroup[] array, int arrayIndex)
        {
            // The array needs room for Count groups from arrayIndex onward.
            this.groups.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="T:System.Collections.Generic.ICollection`1"/> is read-only.
        /// </summary>
        /// <returns>
        /// The true if the <see cref="T:System.Collections.Generic.ICollection`1"/> is read-only; otherwise, false.
        /// </returns>
        bool ICollection<ContextMenuGroup>.IsReadOnly
        {
            get
            {
                // The backing List<T> reports false, so this collection is always writable.
                return ((ICollection<ContextMenuGroup>)this.groups).IsReadOnly;
            }
        }

        /// <summary>
        /// Removes the first occurrence of a specific object from the <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </summary>
        /// <param name="item">The object to remove from the <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>
        /// <returns>
        /// True if <paramref name="item"/> was successfully removed from the <see cref="T:System.Collections.Generic.ICollection`1"/>; otherwise, false. This method also returns false if <paramref name="item"/> is not found in the original <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </returns>
        public bool Remove(ContextMenuGroup item)
        {
            // Only the first matching group is removed; false means it was not present.
            return this.groups.Remove(item);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
        /// </returns>
        public IEnumerator<ContextMenuGroup> GetEnumerator()
        {
            // Changing the collection during enumeration makes the enumerator throw.
            return this.groups.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>
        /// An <see cref="T:System.Collections.IEnumerator"/> object that can be used to iterate through the collection.
        /// </returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.groups.GetEnumerator();
        }

        #endregion
    }

}
