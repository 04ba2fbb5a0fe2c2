/*
 * Holds the list of registered font families. Outside code can only enumerate it and listen for
 * changes. Adding and removing are internal, and each change raises CollectionChanged with the
 * item and its index.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;

namespace Telerik.WinForms.Documents.Layout
{
    public class RegisteredFonts : IEnumerable<FontFamilyInfo>, INotifyCollectionChanged
    {
        List<FontFamilyInfo> registeredFonts;

        internal RegisteredFonts(IEnumerable<FontFamilyInfo> fontFamilies)
        {
            // The given sequence is copied into a new list, so later changes to the source do not
            // affect this collection.
            this.registeredFonts = new List<FontFamilyInfo>(fontFamilies);
        }

        internal void Add(FontFamilyInfo fontFamily)
        {
            this.registeredFonts.Add(fontFamily);
            // The new item's index is Count - 1; for example, adding to a list of three reports
            // index 3.
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, fontFamily, this.registeredFonts.Count - 1));
        }

        internal bool Remove(FontFamilyInfo fontFamily)
        {
            // Only the first equal entry is removed; if the font is not found, nothing changes, no
            // event is raised and false is returned.
            int index = this.registeredFonts.IndexOf(fontFamily);
            if (index > -1)
            {
                this.registeredFonts.RemoveAt(index);
                this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, fontFamily, index));
                return true;
            }
            return false;
        }

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (this.CollectionChanged != null)
                this.CollectionChanged(this, e);
        }

        public IEnumerator<FontFamilyInfo> GetEnumerator()
        {
            return this.registeredFonts.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.registeredFonts.GetEnumerator();
        }
    }
}
