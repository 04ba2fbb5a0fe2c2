using System;
using System.ComponentModel;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Hidden from designers and IntelliSense and marked obsolete; kept so existing callers still
    /// compile.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use DocumentPageSizeCommand class instead.")]
    public class DecrementPageWidthCommand : RichTextBoxCommandBase
    {
        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                // Changing the page width alters layout, so it is never allowed in a protected
                // document.
                return CanExecuteBehaviorInProtectedDocument.Never;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DecrementPageWidthCommand"/> class.
        /// </summary>
        /// <param name="radRichTextBox">The RadRichTextBox to associate the command with.</param>
        public DecrementPageWidthCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }
        
        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Acts on the editor page width, not on a paragraph.
            this.AssociatedRichTextBox.DecrementPageWidth();
        }
    }
}
