using System;
using System.ComponentModel;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Hidden and obsolete; kept so existing callers still compile.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use DocumentPageSizeCommand class instead.")]
    public class IncrementPageWidthCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="IncrementPageWidthCommand"/> class.
        /// </summary>
        /// <param name="radRichTextBox">The RadRichTextBox to associate the command with.</param>
        public IncrementPageWidthCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Unlike the decrement command, this one keeps the base class rules for protected
            // documents.
            this.AssociatedRichTextBox.IncrementPageWidth();
        }
    }
}
