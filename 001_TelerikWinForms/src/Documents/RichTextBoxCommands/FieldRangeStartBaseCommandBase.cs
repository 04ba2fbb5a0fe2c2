using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// A base class for commands used in the context of a field range start at the caret position.
    /// </summary>
    /// <typeparam name="T">The type of the field range start.</typeparam>
    public abstract class FieldRangeStartBaseCommandBase<T> : RichTextBoxCommandBase
        where T : FieldRangeStartBase
    {
        /// <summary>
        /// Cached result, recomputed only on caret or selection changes, so CanExecute stays cheap.
        /// </summary>
        private bool canExecute;
        private DocumentContextListener selectionAndPositionContextListener;

        /// <summary>
        /// Initializes a new instance of the <see cref="FieldRangeStartBaseCommandBase{T}"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        protected FieldRangeStartBaseCommandBase(RadRichTextBox editor)
            : base(editor)
        {
            this.selectionAndPositionContextListener = new SelectionAndPositionContextListener(this.AssociatedRichTextBox, this.UpdateCanExecute);
        }

        private void UpdateCanExecute()
        {
            FieldRangeStartBase fieldRangeStart = this.GetCurrentInnerFieldRangeStart();
            bool isSelectionEmpty = this.AssociatedRichTextBox.Document.Selection.IsEmpty;
            // Requires both a field range around the caret and an empty selection; any selection
            // disables the command.
            bool canExecute = fieldRangeStart != null && isSelectionEmpty;

            // The change event is raised only when the value actually flips, to avoid redundant UI
            // refreshes.
            if (this.canExecute != canExecute)
            {
                this.canExecute = canExecute;
                this.OnCanExecuteChanged();
            }
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        /// <summary>
        /// Gets the innermost field range start containing the caret position.
        /// </summary>
        protected T GetCurrentInnerFieldRangeStart()
        {
            // There is no inline box when the caret has no layout yet; the default of T is then
            // null because T is a class.
            InlineLayoutBox inlineBox = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentInlineBox();
            if (inlineBox == null)
            {
                return default(T);
            }

            // The containing ranges are taken as ordered outer to inner, so the last one is the
            // innermost field around the caret.
            return inlineBox.GetRootDocument().GetContainingAnnotationRanges<T>(inlineBox.AssociatedInline, true).LastOrDefault();
        }

        /// <summary>
        /// Gets the outermost field range start containing the caret position.
        /// </summary>
        protected T GetCurrentOuterFieldRangeStart()
        {
            InlineLayoutBox inlineBox = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentInlineBox();
            if (inlineBox == null)
            {
                return default(T);
            }

            // The first containing range is the outermost one, the counterpart of the innermost
            // lookup above.
            return inlineBox.GetRootDocument().GetContainingAnnotationRanges<T>(inlineBox.AssociatedInline, true).FirstOrDefault();
        }
    }
}
