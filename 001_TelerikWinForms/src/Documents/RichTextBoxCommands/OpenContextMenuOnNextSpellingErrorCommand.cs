/*
 * Command that opens the context menu at the next spelling error. It is available only while spell
 * checking is enabled, and it also runs inside read-only ranges.
 */
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command to invoke <see cref="RadRichTextBox.OpenContextMenuOnNextSpellingError"/>.
    /// </summary>
    public class OpenContextMenuOnNextSpellingErrorCommand : RichTextBoxCommandBase
    {
        protected override bool CanExecuteInReadOnlyRange { get { return true; } }

        public OpenContextMenuOnNextSpellingErrorCommand(RadRichTextBox editor)
            : base(editor)
        {
            // The subscription makes bindings re-query CanExecute each time spell checking is
            // switched on or off, so the command's enabled state follows that setting.
            this.AssociatedRichTextBox.IsSpellCheckingEnabledChanged += (o, e) =>
                {
                    this.OnCanExecuteChanged();
                };
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            // With no associated editor the command reports false instead of throwing.
            if (this.AssociatedRichTextBox != null)
            {
                return this.AssociatedRichTextBox.IsSpellCheckingEnabled;
            }
            return false;
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.OpenContextMenuOnNextSpellingError();
        }
    }
}
