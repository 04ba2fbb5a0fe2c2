using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Represents a command used in the context of an <see cref="HyperlinkRangeStart"/> element. The command copies the hyperlink text in the RadDocument to the clipboard. 	
    /// </summary>
    public class CopyHyperlinkCommand : FieldRangeStartBaseCommandBase<HyperlinkRangeStart>
    {
        /// <summary>
        /// Copying leaves the document unchanged, so it is allowed in read-only ranges, read-only
        /// mode and protected documents.
        /// </summary>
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

        /// <summary>
        /// Initializes a new instance of the <see cref="CopyHyperlinkCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public CopyHyperlinkCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool CanExecuteInReadOnlyMode
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">Expects a <see cref="HyperlinkRangeStart"/>, the one whose content should be copied.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // The parameter is not read; the hyperlink is always found from the caret position.
            HyperlinkRangeStart hyperlink = this.GetCurrentInnerFieldRangeStart();

            if (hyperlink != null)
            {
                // The whole hyperlink range is selected before copying, so the full link is copied
                // even when the caret sits inside it; the selection stays on the hyperlink
                // afterwards.
                this.AssociatedRichTextBox.Document.Selection.SelectAnnotationRange(hyperlink);
                this.AssociatedRichTextBox.Copy();
            }
        }
    }
}
