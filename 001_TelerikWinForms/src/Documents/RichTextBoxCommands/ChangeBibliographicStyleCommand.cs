/*
 * Changes the document's bibliographic reference style and reports style changes through
 * BibliographicStyleChanged. A change made by this command raises the event at once. In addition,
 * a document history context listener calls ActionCommandExecuted, which compares the current
 * selected style with the last style it recorded and raises the event when they differ, so changes
 * made by other actions are reported too.
 */
using System;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeBibliographicStyleCommand : RichTextBoxCommandBase
    {
        #region Fields

        private DocumentHistoryContextListener listener;
        /// <summary>
        /// Last style seen by ActionCommandExecuted; it starts null, so the first callback after a
        /// style is set reports a change from null.
        /// </summary>
        private BibliographicReferenceStyleBase oldBibliographicStyle;

        #endregion

        #region Constructors

        public ChangeBibliographicStyleCommand(RadRichTextBox editor)
            : base(editor)
        {
            // The field keeps the listener, and with it the callback, alive as long as the
            // command.
            this.listener = new DocumentHistoryContextListener(this.AssociatedRichTextBox, this.ActionCommandExecuted);
        }

        #endregion

        #region Events

        public event EventHandler<StylePropertyChangedEventArgs<BibliographicReferenceStyleBase>> BibliographicStyleChanged;

        #endregion

        #region Methods

        protected override void ExecuteOverride(object parameter)
        {
            BibliographicReferenceStyleBase bibliographicStyle = parameter as BibliographicReferenceStyleBase;

            // A null or non-style parameter, or the style already selected, makes no change and
            // raises no event.
            if (bibliographicStyle != null && AssociatedRichTextBox.Document.SelectedBibliographicStyle != bibliographicStyle)
            {
                AssociatedRichTextBox.ChangeBibliographicStyle(bibliographicStyle);
                OnBibliographicStyleChanged(new StylePropertyChangedEventArgs<BibliographicReferenceStyleBase>(AssociatedRichTextBox.Document.SelectedBibliographicStyle, bibliographicStyle));
            }
        }

        private void ActionCommandExecuted()
        {
            // Only a different style counts as a change, so repeated callbacks with the same style
            // stay silent.
            if (this.oldBibliographicStyle != AssociatedRichTextBox.Document.SelectedBibliographicStyle)
            {
                OnBibliographicStyleChanged(new StylePropertyChangedEventArgs<BibliographicReferenceStyleBase>(this.oldBibliographicStyle, AssociatedRichTextBox.Document.SelectedBibliographicStyle));
                // Recorded after raising, so the next callback compares against the style just
                // reported.
                oldBibliographicStyle = AssociatedRichTextBox.Document.SelectedBibliographicStyle;
            }
        }

        protected virtual void OnBibliographicStyleChanged(StylePropertyChangedEventArgs<BibliographicReferenceStyleBase> e)
        {
            if (BibliographicStyleChanged != null)
            {
                BibliographicStyleChanged(this, e);
            }
        }

        #endregion
    }
}
