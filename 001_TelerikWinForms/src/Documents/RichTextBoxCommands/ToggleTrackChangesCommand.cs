/*
 * Flips the editor's track changes flag and reports that flag as the toggle state; the command can
 * run in read-only ranges and in protected documents.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleTrackChangesCommand : ToggleCommandBase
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
                return CanExecuteBehaviorInProtectedDocument.Always;
	        }
        }

        public ToggleTrackChangesCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // No handler in this class raises a toggle-state change; GetToggleState reads the
            // state fresh from the editor.
            this.AssociatedRichTextBox.IsTrackChangesEnabled = !this.AssociatedRichTextBox.IsTrackChangesEnabled;
        }

        protected internal override bool GetToggleState()
        {
            return this.AssociatedRichTextBox.IsTrackChangesEnabled;
        }
    }
}
