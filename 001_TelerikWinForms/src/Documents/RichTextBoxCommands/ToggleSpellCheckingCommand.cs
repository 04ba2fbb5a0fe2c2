/*
 * Flips the editor's spell checking flag and relays each change of that flag as a toggle-state
 * change. The command can run in read-only mode, in read-only ranges and in protected documents,
 * and it ignores span style.
 */
using System;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleSpellCheckingCommand : ToggleCommandBase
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

        public ToggleSpellCheckingCommand(RadRichTextBox editor) : base(editor)
        {
            this.AssociatedRichTextBox.IsSpellCheckingEnabledChanged += new EventHandler(RadRichTextBox_IsSpellCheckingEnabledChanged);
        }

        protected override bool CanExecuteInReadOnlyMode
        {
            get
            {
                return true;
            }
        }

        protected internal override bool GetToggleState()
        {
            return this.AssociatedRichTextBox.IsSpellCheckingEnabled;
        }

        protected override void UpdateSpanStyle()
        {
            //Do nothing, not on span
        }

        protected override void ExecuteOverride(object parameter)
        {
            // Only the flag is set here; the notification comes from the editor's
            // IsSpellCheckingEnabledChanged event, handled below.
            this.AssociatedRichTextBox.IsSpellCheckingEnabled = !this.AssociatedRichTextBox.IsSpellCheckingEnabled;
        }

        void RadRichTextBox_IsSpellCheckingEnabledChanged(object sender, EventArgs e)
        {
            // The old value is taken as the negation of the current one, because a bool that
            // changed can only have held the opposite value; for example, a current value of true
            // is reported as a change from false to true.
            base.OnToggleStateChanged(new StylePropertyChangedEventArgs<bool>(!this.AssociatedRichTextBox.IsSpellCheckingEnabled, this.AssociatedRichTextBox.IsSpellCheckingEnabled));
        }
    }
}
