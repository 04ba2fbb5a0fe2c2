using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
    /// <summary>
    /// Represents a context menu group.
    /// </summary>
    public class ContextMenuGroup : IList<RadMenuItemBase>
    {
        /// <summary>
        /// Every IList member forwards to this list, so order, duplicates and null entries follow
        /// List&lt;T&gt; rules; nothing here checks or removes them.
        /// </summary>
        private List<RadMenuItemBase> menuItems;

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuGroup"/> class.
        /// </summary>
        /// <param name="type">
        /// The <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroupType"/> value specifying
        /// the type of the new menu group.
        /// </param>
        /// <param name="name">
        /// The name of the new menu group.
        /// </param>
        public ContextMenuGroup(ContextMenuGroupType type, string name)
        {
            // The list is created before any other member can run, so every constructor overload
            // yields an empty, usable group rather than a null list.
            this.menuItems = new List<RadMenuItemBase>();
            this.Type = type;
            // Name is not validated; the overloads without a name pass string.Empty, so several
            // groups may share an empty name.
            this.Name = name;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuGroup"/> class.
        /// </summary>
        /// <param name="type">
        /// The <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroupType"/> value specifying
        /// the type of the new menu group.
        /// </param>
        public ContextMenuGroup(ContextMenuGroupType type)
            : this(type, string.Empty)
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuGroup"/> class.
        /// </summary>
        /// <param name="name">
        /// The name of the new menu group.
        /// </param>
        public ContextMenuGroup(string name)
            : this(ContextMenuGroupType.Custom, name)
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuGroup"/> class.
        /// </summary>
        public ContextMenuGroup()
            : this(ContextMenuGroupType.Custom, string.Empty)
        {

        }

        /// <summary>
        /// Gets the type of the group.
        /// </summary>
        /// <value>
        /// The <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroupType"/> value specifying
        /// the type of the current menu group.
        /// </value>
        public ContextMenuGroupType Type { get; private set; }

        /// <summary>
        /// Gets the name of the group.
        /// </summary>
        /// <value>
        /// The name of this menu group.
        /// </value>
        public string Name { get; private set; }

        #region IList members

        /// <summary>
        /// Gets the number of items in this menu group.
        /// </summary>
        /// <value>
        /// The number of items in this menu group.
        /// </value>
        public int Count
        {
            get
            {
                // Count is live: it reflects items added or removed after the group was built, not
                // the number present at construction.
                return this.menuItems.Count;
            }
        }

        /// <summary>
        /// Determines the index of a specific item in the <see cref="T:System.Collections.Generic.IList`1"/>.
        /// </summary>
        /// <param name="item">The object to locate in the <see cref="T:System.Collections.Generic.IList`1"/>.</param>
        /// <returns>
        /// The index of <paramref name="item"/> if found in the list; otherwise, -1.
        /// </returns>
        public int IndexOf(RadMenuItemBase item)
        {
            // Lookup uses the item's equality, so for menu items this finds the first reference
            // match, or -1.
            return this.menuItems.IndexOf(item);
        }

        /// <summary>
        /// Inserts an item to the <see cref="T:System.Collections.Generic.IList`1"/> at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index at which <paramref name="item"/> should be inserted.</param>
        /// <param name="item">The object to insert into the <see cref="T:System.Collections.Generic.IList`1"/>.</param>
        public void Insert(int index, RadMenuItemBase item)
        {
            // An index equal to Count appends; anything below zero or above Count throws
            // ArgumentOutOfRangeException from List<T>.
            this.menuItems.Insert(index, item);
        }

        /// <summary>
        /// Removes the <see cref="T:System.Collections.Generic.IList`1"/> item at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the item to remove.</param>
        public void RemoveAt(int index)
        {
            // Removing shifts later items down by one, so indexes captured before the call no
            // longer point at the same item.
            this.menuItems.RemoveAt(index);
        }

        /// <summary>
        /// Gets or sets the element at the specified index.
        /// </summary>
        /// <value>
        /// The <see cref="Telerik.WinControls.UI.RadMenuItemBase"/> member at the specified index.
        /// </value>
        public RadMenuItemBase this[int index]
        {
            get
            {
                return this.menuItems[index];
            }
            set
            {
                // Setting replaces the item in place without touching its neighbours; the index
                // must already exist, so this cannot append.
                this.menuItems[index] = value;
            }
        }

        /// <summary>
        /// Adds an item to the <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </summary>
        /// <param name="item">The object to add to the <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>
        public void Add(RadMenuItemBase item)
        {
            // Items keep insertion order, which is the order they appear in the menu group; the
            // same item can be added twice.
            this.menuItems.Add(item);
        }

        /// <summary>
        /// Removes all items from the <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </summary>
        public void Clear()
        {
            // Clearing only empties this group; the item objects and any Click handlers attached
            // to them are left as they are.
            this.menuItems.Clear();
        }

        /// <summary>
        /// Determines whether the <see cref="T:System.Collections.Generic.ICollection`1"/> contains a specific value.
        /// </summary>
        /// <param name="item">The object to locate in the <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>        
        /// <returns>
        /// True if <paramref name="item"/> is found in the <see cref="T:System.Collections.Generic.ICollection`1"/>; otherwise, false.
        /// </returns>
        public bool Contains(RadMenuItemBase item)
        {
            return this.menuItems.Contains(item);
        }

        /// <summary>
        /// Copies to items.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        public void CopyTo(RadMenuItemBase[] array, int arrayIndex)
        {
            // The target array must have room for Count items starting at arrayIndex, otherwise
            // List<T> throws ArgumentException.
            this.menuItems.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="T:System.Collections.Generic.ICollection`1"/> is read-only.
        /// </summary>
        /// <returns>
        /// The true if the <see cref="T:System.Collections.Generic.ICollection`1"/> is read-only; otherwise, false.
        /// </returns>
        bool ICollection<RadMenuItemBase>.IsReadOnly
        {
            get
            {
                // The backing List<T> reports false, so the group is always writable through
                // ICollection as well.
                return ((ICollection<RadMenuItemBase>)this.menuItems).IsReadOnly;
            }
        }

        /// <summary>
        /// Removes the first occurrence of a specific object from the <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </summary>
        /// <param name="item">The object to remove from the <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>
        /// <returns>
        /// True if <paramref name="item"/> was successfully removed from the <see cref="T:System.Collections.Generic.ICollection`1"/>; otherwise, false. This method also returns false if <paramref name="item"/> is not found in the original <see cref="T:System.Collections.Generic.ICollection`1"/>.
        /// </returns>
        public bool Remove(RadMenuItemBase item)
        {
            // Only the first matching occurrence goes; a duplicate added earlier stays in the
            // group.
            return this.menuItems.Remove(item);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
        /// </returns>
        public IEnumerator<RadMenuItemBase> GetEnumerator()
        {
            // The enumerator fails with InvalidOperationException if the group changes while it is
            // being walked.
            return this.menuItems.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>
        /// An <see cref="T:System.Collections.IEnumerator"/> object that can be used to iterate through the collection.
        /// </returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.menuItems.GetEnumerator();
        }

        #endregion
    }
}
