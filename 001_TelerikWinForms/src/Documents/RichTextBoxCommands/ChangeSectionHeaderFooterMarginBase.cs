/*
 * Shared base for the header and footer margin commands. It lets them run inside read-only ranges
 * but never in protected documents, and keeps the caret from being focused after execution. It
 * also supplies the HeaderFooterMarginChanged event, which subclasses raise through
 * OnHeaderFooterMarginChanged with the old and new margin values.
 */
using System;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public abstract class ChangeSectionHeaderFooterMarginBase : RichTextBoxCommandBase
    {
        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Never;
            }
        }

        public ChangeSectionHeaderFooterMarginBase(RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// Returns false, so the base is told not to focus the caret after the command executes.
        /// </summary>
        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }

        public event EventHandler<StylePropertyChangedEventArgs<int>> HeaderFooterMarginChanged;

        protected virtual void OnHeaderFooterMarginChanged(StylePropertyChangedEventArgs<int> e)
        {
            if (this.HeaderFooterMarginChanged != null)
            {
                this.HeaderFooterMarginChanged(this, e);
            }
        }
    }
}
