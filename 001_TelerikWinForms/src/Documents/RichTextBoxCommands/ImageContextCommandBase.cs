/*
 * Base for commands that act on an image. It enables them only while the selection is a single
 * inline or floating image, or while nothing is selected and the caret is at such an image. A
 * SelectionAndPositionContextListener is given UpdateCanExecute as its callback. Each result is
 * cached in canExecute, and CanExecuteChanged is raised only when the value flips.
 * GetCurrentSelectedInline hands subclasses the element to act on and makes it the whole
 * selection.
 */
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls;

using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public abstract class ImageContextCommandBase : RichTextBoxCommandBase
    {
        #region Fields

        /// <summary>
        /// Cached answer returned by CanExecuteOverride; false until UpdateCanExecute first finds
        /// an image.
        /// </summary>
        private bool canExecute;
        private ContextListeners.SelectionAndPositionContextListener contextListener;
        #endregion

        #region Constructors

        public ImageContextCommandBase(Telerik.WinForms.RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
            contextListener = new ContextListeners.SelectionAndPositionContextListener(editor, UpdateCanExecute);
        }

        #endregion

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        private void UpdateCanExecute()
        {
            bool newCanExecute = CanExecuteImageContextCommand(this.AssociatedRichTextBox.Document);

            // Notifying only on a real change avoids redundant CanExecuteChanged events on every
            // callback.
            if (this.canExecute != newCanExecute)
            {
                this.canExecute = newCanExecute;
                OnCanExecuteChanged();
            }
        }

        public static bool CanExecuteImageContextCommand(RadDocument doc)
        {
            Inline currentSelectedInline = doc.Selection.GetSelectedSingleInline();
            // ?. gives null when there is no inline box at the caret, which the checks below treat
            // as no image.
            Inline currentContextInline = doc.CaretPosition.GetCurrentInlineBox()?.AssociatedInline;
            if (currentSelectedInline is ImageInline || currentSelectedInline is FloatingImageBlock)
            {
                return true;
            }
            else
            {
                // The caret is consulted only with an empty selection, so a selection covering
                // more than the image returns false.
                if (doc.Selection.IsEmpty && currentContextInline != null)
                {
                    if (currentContextInline is ImageInline || currentContextInline is FloatingImageBlock)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        public Inline GetCurrentSelectedInline(RadDocument doc)
        {
            Inline inline = this.AssociatedRichTextBox.Document.Selection.GetSelectedSingleInline();
            if (inline == null)
            {
                // Falls back to the element at the caret when the selection is not a single
                // inline.
                inline = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentInlineBox().AssociatedDocumentElement as Inline;
            }

            if (inline != null)
            {
                // Clearing and re-adding makes the selection exactly this element, so a caller's
                // replace acts on the element that was returned.
                this.AssociatedRichTextBox.Document.Selection.Clear();
                this.AssociatedRichTextBox.Document.Selection.AddDocumentElementToSelection(inline);
            }

            return inline;
        }
    }
}
