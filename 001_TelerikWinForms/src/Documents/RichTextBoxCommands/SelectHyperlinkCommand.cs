/*
 * Selects the whole hyperlink around the caret, using the generic field-range base class with
 * HyperlinkRangeStart as the range type, and reports itself allowed in read-only ranges, in
 * read-only mode and in protected documents.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SelectHyperlinkCommand : FieldRangeStartBaseCommandBase<HyperlinkRangeStart>
    {
        public SelectHyperlinkCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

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
                return CanExecuteBehaviorInProtectedDocument.Always;
            }
        }

		protected override bool CanExecuteInReadOnlyMode
		{
			get
			{
				return true;
			}
		}

		protected override void ExecuteOverride(object parameter)
        {
            // Null when the caret is not inside a hyperlink, and then nothing is selected;
            // otherwise the annotation range that begins at this start becomes the selection.
            HyperlinkRangeStart rangeStart = this.GetCurrentInnerFieldRangeStart();
            if (rangeStart != null)
            {
                this.AssociatedRichTextBox.Document.Selection.SelectAnnotationRange(rangeStart);
            }
        }
    }
}
