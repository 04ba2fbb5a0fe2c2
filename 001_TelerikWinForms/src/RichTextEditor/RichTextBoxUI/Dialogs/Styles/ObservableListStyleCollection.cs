/*
 * Keeps a bindable list of ListStyleData previews for a document's list styles, admitting only
 * styles that pass AddRange's filter. The document's ListManager drives membership: added and
 * edited styles are added, while editing and removed styles are taken out. An edit therefore
 * replaces the old preview with a new one. Changes to IsDefault also move a style in or out. All
 * previews share one snapshot editor. DetachEvents unhooks the ListManager handlers and each
 * item's handlers.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using Telerik.WinForms.Controls.RichTextBoxUI.Dialogs.Styles;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinControls.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Styles
{
    public class ObservableListStyleCollection : ObservableCollection<ListStyleData>
    {
        private readonly RadRichTextEditor snapshotRichtextBox;
        private readonly RadDocument document;

        public ObservableListStyleCollection(RadDocument document, RadRichTextEditor snapshotRichTextBox)
        {
            this.snapshotRichtextBox = snapshotRichTextBox;
            this.document = document;

            // Every style in use is hooked before filtering, including default ones, so one that
            // later stops being default can still be added.
            this.AttachToIsDefaultEventToListStyle(this.document.ListStylesInUse.Values);
            this.AddRange(this.document.ListStylesInUse.Values);

            this.AttachEvents();
        }

        private void AttachToIsDefaultEventToListStyle(IEnumerable<ListStyle> listStylesCollection)
        {
            foreach (ListStyle listStyle in listStylesCollection)
            {
                listStyle.IsDefaultChanged += ListStyle_IsDefaultChanged;
            }
        }

        /// <summary>
        /// Clearing IsDefault offers the style to AddRange, which still applies its other
        /// conditions. Setting IsDefault removes the preview whose StyleLink matches.
        /// </summary>
        private void ListStyle_IsDefaultChanged(object sender, EventArgs e)
        {
            ListStyle listStyle = sender as ListStyle;
            if (listStyle != null)
            {
                if (!listStyle.IsDefault)
                {
                    this.AddRange(new ListStyle[] { listStyle });
                }
                else
                {
                    this.RemoveRange(new ListStyle[] { listStyle });
                }
            }
        }

        private void AddRange(IEnumerable<ListStyle> listStylesColection)
        {
            foreach (ListStyle listStyle in listStylesColection)
            {
                // A style qualifies only when it is not default, has no NumStyleLink and has a
                // non-empty StyleLink. The same style offered twice gets two previews.
                if (!listStyle.IsDefault && string.IsNullOrEmpty(listStyle.NumStyleLink) && !string.IsNullOrEmpty(listStyle.StyleLink))
                {
                    if (!string.IsNullOrEmpty(listStyle.StyleLink))
                    {
                        this.document.StyleRepository.GetValueOrNull(listStyle.StyleLink, true);
                    }
                    // Each new item subscribes to the style's levels in its constructor and queues
                    // its own render.
                    this.Add(new ListStyleData(listStyle, this.snapshotRichtextBox));
                }
            }
        }

        private void RemoveRange(IEnumerable<ListStyle> listStyles)
        {
            foreach (ListStyle item in listStyles)
            {
                // Matching is by StyleLink, and only the first match is removed; styles with no
                // matching preview are ignored.
                ListStyleData listStyleData = this.Where(l => l.ListStyle.StyleLink == item.StyleLink).FirstOrDefault();
                if (listStyleData != null)
                {
                    // Events are detached before removal so the dropped item no longer reacts to
                    // level changes.
                    listStyleData.DetachEvents();
                    this.Remove(listStyleData);
                }
            }
        }

        public void AttachEvents()
        {
            this.document.ListManager.ListStyleAdded += ListManager_ListStyleAdded;
            // ListStyleEditing removes the current preview and ListStyleEdited adds a new one. The
            // preview is therefore rebuilt from the edited style.
            this.document.ListManager.ListStyleEditing += this.DetachEventsFromListStyle;
            this.document.ListManager.ListStyleEdited += ListManager_ListStyleAdded;
            this.document.ListManager.ListStyleRemoved += DetachEventsFromListStyle;
            this.document.StyleRepository.CollectionChanged += this.StyleRepository_CollectionChanged;
        }

        private void StyleRepository_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Only Add actions are examined, and only the first new item, limited to styles of
            // type Numbering.
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                StyleDefinition newStyle = e.NewItems[0] as StyleDefinition;
                if (newStyle != null && newStyle.Type == StyleType.Numbering)
                {
                    this.Where(i => i.ListStyle.StyleLink == newStyle.Name).FirstOrDefault();
                }
            }

        }

        private void ListManager_ListStyleAdded(object sender, ListStyleAffectedEventArgs e)
        {
            this.AddRange(new ListStyle[] { e.ListStyle });
        }

        private void DetachEventsFromListStyle(object sender, ListStyleAffectedEventArgs e)
        {
            // Finds the preview by reference to the affected style, whereas RemoveRange then looks
            // it up again by StyleLink.
            ListStyleData listStyleData = this.Where(l => l.ListStyle == e.ListStyle).FirstOrDefault();
            if (listStyleData != null)
            {
                listStyleData.DetachEvents();
                this.RemoveRange(new ListStyle[] { listStyleData.ListStyle });
            }
        }

        /// <summary>
        /// Call this when the collection is discarded, since the ListManager's handlers keep
        /// references to it.
        /// </summary>
        public void DetachEvents()
        {
            this.document.ListManager.ListStyleAdded -= ListManager_ListStyleAdded;
            this.document.ListManager.ListStyleEditing -= this.DetachEventsFromListStyle;
            this.document.ListManager.ListStyleEdited -= ListManager_ListStyleAdded;
            this.document.ListManager.ListStyleRemoved -= DetachEventsFromListStyle;
            foreach (ListStyleData listStyle in this)
            {
                listStyle.DetachEvents();
            }
        }
    }
}
