/*
 * Mirrors the style repository of one RadDocument into another's and keeps it in step. The
 * constructor rejects invalid document pairs, fills the target collection from the source, fills
 * the source from the target, and only then subscribes to the source collection and to each source
 * style. From then on, styles added to the source are cloned into the target and removed ones are
 * removed from it by name. Property and name changes on source styles are copied onto the target
 * style found by name. Clear or Dispose unsubscribes.
 */
using System;
using System.Collections.Specialized;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Styles
{
    internal class DocumentStyleRepositorySynchronizer : IDisposable
    {
        #region Fields
        private bool isDisposed;
        /// <summary>
        /// Source side: its collection and styles are the ones watched for changes.
        /// </summary>
        private readonly RadDocument fromDocument;
        /// <summary>
        /// Target side: it only receives copies, and its own changes are not watched.
        /// </summary>
        private readonly RadDocument toDocument;
        #endregion

        #region Properties
        public RadDocument FromDocument
        {
            get
            {
                return this.fromDocument;
            }
        }

        public RadDocument ToDocument
        {
            get
            {
                return this.toDocument;
            }
        }

        private StyleCollection FromCollection
        {
            get
            {
                return this.fromDocument.StyleRepository;
            }
        }

        private StyleCollection ToCollection
        {
            get
            {
                return this.toDocument.StyleRepository;
            }
        }
        #endregion

        #region Constructors
        public DocumentStyleRepositorySynchronizer(RadDocument fromDocument, RadDocument toDocument)
        {
            // Each guard throws when its condition is true; here passing the same document twice
            // throws.
            Guard.ThrowExceptionIfConditionNotSatisfied(fromDocument == toDocument, false,
                "You can't synchronize one document with himself.");
            
            // Passes only when each document's MainDocument is null or is the other document. A
            // document whose MainDocument is some third document makes the call throw.
            Guard.ThrowExceptionIfConditionNotSatisfied((fromDocument.MainDocument != null &&
                                                              fromDocument.MainDocument != toDocument) ||
                                                        (toDocument.MainDocument != null &&
                                                              toDocument.MainDocument != fromDocument),
                                                        false,
                                                        "Main and child document should use shared style repository.");
            this.fromDocument = fromDocument;
            this.toDocument = toDocument;

            // The target is filled from the source first and the source from the target second.
            // Both run before AttachEvents, so styles added to the source here do not reach
            // fromCollection_CollectionChanged and are not cloned a second time.
            this.ToCollection.CloneStylesFrom(this.FromCollection);
            this.FromCollection.CopyMissingStylesFrom(this.ToCollection);
            AttachEvents();
        }
        #endregion

        #region Methods

        /// <summary>
        /// Subscribes to the collection and to every style already in it; styles added later are
        /// subscribed in AddStyle.
        /// </summary>
        private void AttachEvents()
        {
            this.FromCollection.CollectionChanged += fromCollection_CollectionChanged;

            foreach (var item in this.FromCollection)
            {
                AttachStyleEvents(item);
            }
        }

        /// <summary>
        /// Unsubscribes from the collection and from the styles that are in the source collection
        /// at the moment of the call.
        /// </summary>
        private void DettachEvents()
        {
            this.FromCollection.CollectionChanged -= fromCollection_CollectionChanged;

            foreach (var item in this.FromCollection)
            {
                DettachStyleEvents(item);
            }
        }

        /// <summary>
        /// Stops synchronizing without setting isDisposed; Dispose calls it the first time it runs.
        /// </summary>
        public void Clear()
        {
            DettachEvents();
        }

        #endregion

        #region Event Handlers

        void fromCollection_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Only Add and Remove are mirrored. Replace, Move and Reset actions are ignored, so a
            // Reset of the source leaves the target unchanged.
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                foreach (StyleDefinition style in e.NewItems)
                {
                    AddStyle(style);
                }
            }
            else if (e.Action == NotifyCollectionChangedAction.Remove)
            {
                foreach (StyleDefinition style in e.OldItems)
                {
                    RemoveStyle(style);
                }
            }
        }
                
        private void AddStyle(StyleDefinition addedStyle)
        {
            // The target gets a new StyleDefinition built from the added one, while the handlers
            // go on the source style. Later changes to the source style are then copied to the
            // clone by name.
            StyleDefinition styleClone = new StyleDefinition(addedStyle);
            this.ToCollection.Add(styleClone);

            AttachStyleEvents(addedStyle);
        }

        private void RemoveStyle(StyleDefinition removedStyle)
        {
            // Looks up the target style by the removed style's name; if none matches, nothing
            // happens.
            StyleDefinition styleToRemove = this.ToCollection.GetValueOrNull(removedStyle.Name, false);

            if (styleToRemove != null)
            {
                DettachStyleEvents(styleToRemove);
                this.ToCollection.Remove(styleToRemove);
            }
        }

        private void AttachStyleEvents(StyleDefinition addedStyle)
        {
            addedStyle.StylePropertyChanged += FromStyle_StylePropertyChanged;
            addedStyle.NameChanged += FromStyle_NameChanged;
        }

        private void DettachStyleEvents(StyleDefinition styleToRemove)
        {
            styleToRemove.StylePropertyChanged -= FromStyle_StylePropertyChanged;
            styleToRemove.NameChanged -= FromStyle_NameChanged;
        }

        void FromStyle_StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
        {
            // The clone is found by the sender's current name, so later property changes only land
            // if the rename was already copied by FromStyle_NameChanged. A missing clone drops the
            // change. A found clone gets the new value, and its document is asked to raise a
            // presentation and content change.
            StyleDefinition clonedStyle = this.ToCollection.GetValueOrNull(((StyleDefinition)sender).Name, true);
            
            if(clonedStyle != null)
            {
               clonedStyle.SetPropertyValue(args.PropertyDefinition, args.NewValue);
               clonedStyle.Document.RaisePresentationAndContentChange(false);
            }
        }

        void FromStyle_NameChanged(object sender, NameChangingEventArgs e)
        {
            // Finds the clone by its old name and gives it the new one. With no match the rename
            // is dropped, and later property changes for that style then find nothing under the
            // new name.
            StyleDefinition clonedStyle = this.ToCollection.GetValueOrNull(e.OldName, true);
            
            if(clonedStyle != null)
            {
                clonedStyle.Name = e.NewName;
            }
        }

        public void Dispose()
        {
            // isDisposed makes every Dispose call after the first do nothing.
            if (!this.isDisposed)
            {
                this.Clear();
                this.isDisposed = true;
            }
        }

        #endregion
    }
}
