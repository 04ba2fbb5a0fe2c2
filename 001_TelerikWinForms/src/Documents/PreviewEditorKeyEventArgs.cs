/*
 * Carries a key event through an editor preview step, letting handlers read the key and flag that
 * the editor's default handling should be suppressed.
 */
using System;
using System.Windows.Forms;
namespace Telerik.WinForms.Documents
{
	public class PreviewEditorKeyEventArgs : EventArgs
    {
        public PreviewEditorKeyEventArgs(KeyEventArgs originalArgs)
        {
            this.OriginalArgs = originalArgs;
        }

        public KeyEventArgs OriginalArgs { get; private set; }
        public bool SuppressDefaultAction { get; set; }
        public System.Windows.Forms.Keys Key
        {
            get
            {
                // Reads straight from the wrapped arguments, so a null originalArgs only fails
                // here, when Key is read.
                return this.OriginalArgs.KeyCode;
            }
        }

        internal bool CanExecuteDefaultAction { get; set; }
    }
}
