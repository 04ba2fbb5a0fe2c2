/*
 * Command that opens the hyperlink under the caret. It stays available in read-only ranges, in
 * read-only mode and in protected documents, so links can be followed without editing.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command which executes the hyperlink.
    /// </summary>
    public class OpenHyperlinkCommand : FieldRangeStartBaseCommandBase<HyperlinkRangeStart>
    {
        protected override bool CanExecuteInReadOnlyRange { get { return true; } }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument { get { return CanExecuteBehaviorInProtectedDocument.Always; } }

        protected override bool CanExecuteInReadOnlyMode { get { return true; } }

        public OpenHyperlinkCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            var fieldStart = this.GetCurrentInnerFieldRangeStart();
            // The found field start only gates execution. The link actually opened is the inline
            // of the layout box at the caret, not fieldStart itself.
            if (fieldStart != null)
            {
                var layoutBox = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentInlineBox();
                // The hyperlink UI provider does the actual opening of the inline's link.
                HyperlinkUIProviderBase.OpenHyperlink(layoutBox.AssociatedInline);
            }
        }
    }
}
