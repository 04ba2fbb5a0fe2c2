using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.TextSearch;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    /// Members the editor's partial files call that no other part of the class holds.
    /// </summary>
    public partial class RadRichTextBox
    {
        private static Func<BookmarkRangeStart, string> bookmarkSortNameKeySelector;
        private static Func<BookmarkRangeStart, HierarchicalIndex> bookmarkHierarchicalIndexKeySelector;

        /// <summary>The editor that changes this control's document.</summary>
        internal RadDocumentEditor DocumentEditor
        {
            get { return this.documentEditor; }
        }

        /// <summary>A property of the current editing style changed: the span and paragraph styles take it over.</summary>
        private void OnEditingStylePropertyChanged(StylePropertyChangeEventArgs args)
        {
            this.CurrentEditingStyle_PropertyValueChanged(this, args);
        }

        /// <summary>
        /// Inserts the hyperlink from the hyperlink dialog: over the selection when there is one
        /// (the selected content becomes the link), otherwise as new text at the caret.
        /// </summary>
        private void UpdateDocumentHyperlinkSelectionDependant(HyperlinkInfo hyperlinkInfo, string displayText)
        {
            if (!this.Document.Selection.IsEmpty)
            {
                string selectedText = this.Document.Selection.GetSelectedText(false);
                if (string.IsNullOrEmpty(displayText) || string.Equals(selectedText, displayText, StringComparison.Ordinal))
                {
                    this.InsertHyperlink(hyperlinkInfo);
                    return;
                }
            }

            this.InsertHyperlink(hyperlinkInfo, displayText);
        }

        /// <summary>
        /// Lays the active presenter out again (now, or later through the dispatcher when async)
        /// and repaints; with ensureCaretVisible the view then scrolls to the caret.
        /// </summary>
        internal void UpdateEditorLayout(bool ensureCaretVisible, bool updatePresenter, bool async)
        {
            Action update = () =>
            {
                if (updatePresenter && this.ActiveEditorPresenter != null)
                {
                    this.ActiveEditorPresenter.UpdateLayout();
                }

                this.InvalidateMeasure();
                this.Invalidate();
                if (ensureCaretVisible && this.ActiveEditorPresenter != null)
                {
                    this.ActiveEditorPresenter.UpdateLayout();
                }
            };

            if (async && this.Dispatcher != null)
            {
                this.Dispatcher.BeginInvoke(update);
            }
            else
            {
                update();
            }
        }

        /// <summary>Raised when a data provider bound to the editor fails to import or export its value.</summary>
        public event EventHandler<Telerik.WinControls.RichTextEditor.UI.ValidationErrorEventArgs> BindingValidationError;

        internal void OnValidationError(object sender, Telerik.WinControls.RichTextEditor.UI.ValidationErrorEventArgs e)
        {
            EventHandler<Telerik.WinControls.RichTextEditor.UI.ValidationErrorEventArgs> handler = this.BindingValidationError;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        /// <summary>The step by which the obsolete page width commands change the page: one inch.</summary>
        private const int PageWidthStep = 96;

        /// <summary>Makes the pages of the sections at the caret one inch wider.</summary>
        internal void IncrementPageWidth()
        {
            var size = this.Document.CaretPosition.GetCurrentSectionBox().AssociatedSection.PageSize;
            this.ChangeSectionPageSize(new Telerik.WinControls.RichTextEditor.UI.Size(size.Width + PageWidthStep, size.Height));
        }

        /// <summary>Makes the pages of the sections at the caret one inch narrower (not below one inch).</summary>
        internal void DecrementPageWidth()
        {
            var size = this.Document.CaretPosition.GetCurrentSectionBox().AssociatedSection.PageSize;
            this.ChangeSectionPageSize(new Telerik.WinControls.RichTextEditor.UI.Size(Math.Max(PageWidthStep, size.Width - PageWidthStep), size.Height));
        }

        /// <summary>Gives keyboard focus to the presenter of the active editor.</summary>
        private void FocusActiveEditorPresenter()
        {
            RadRichTextBox editor = this.ActiveEditor ?? this;
            editor.Focus();
        }
    }

    /// <summary>
    /// Lets the user edit a permission range when the range is everyone's, the current user's
    /// group's or the current user's own.
    /// </summary>
    public class DefaultCredentialsValidator : IProtectionAuthenticationProvider
    {
        private readonly RadRichTextBox owner;

        public DefaultCredentialsValidator(RadRichTextBox owner)
        {
            this.owner = owner;
        }

        public event EventHandler AuthenticationDataChanged;

        public bool CanEdit(PermissionRangeInfo permissionInfo)
        {
            return PermissionInfo.CurrentUserHasAccess(permissionInfo, this.owner != null ? this.owner.CurrentUser : null);
        }

        /// <summary>Raises AuthenticationDataChanged (after the current user changed).</summary>
        public void OnAuthenticationDataChanged()
        {
            EventHandler handler = this.AuthenticationDataChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>
    /// The state of a walk over found ranges (spelling errors): whether the last search found
    /// something; a change of the document's content ends the walk (the found range is no longer
    /// valid).
    /// </summary>
    public class DocumentSelectReplaceStateService
    {
        private readonly RadDocument document;
        private readonly Action stateResetCallback;
        private bool isSubscribed;

        public DocumentSelectReplaceStateService(RadDocument document, Action stateResetCallback)
        {
            this.document = document;
            this.stateResetCallback = stateResetCallback;
            this.SubscribeForDocumentEvents();
        }

        public bool IsLastFoundSuccessful { get; set; }

        /// <summary>The range selected last.</summary>
        public TextRange LastFoundRange { get; private set; }

        public void SelectFoundRange(TextRange range)
        {
            this.LastFoundRange = range;
            this.document.CaretPosition.MoveToPosition(range.StartPosition);
            this.document.Selection.SetSelection(range.StartPosition, range.EndPosition);
        }

        public void SubscribeForDocumentEvents()
        {
            if (!this.isSubscribed)
            {
                this.document.DocumentContentChanged += this.Document_DocumentContentChanged;
                this.isSubscribed = true;
            }
        }

        public void UnsubscribeFromDocumentEvents()
        {
            if (this.isSubscribed)
            {
                this.document.DocumentContentChanged -= this.Document_DocumentContentChanged;
                this.isSubscribed = false;
            }
        }

        private void Document_DocumentContentChanged(object sender, EventArgs e)
        {
            this.IsLastFoundSuccessful = false;
            this.LastFoundRange = null;
            if (this.stateResetCallback != null)
            {
                this.stateResetCallback();
            }
        }
    }
}
