using System;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// This class defines the context for the banding modification dialog.
    /// </summary>
    class ModifyTableStyleBandingContext
    {
        /// <summary>
        /// Gets or sets the rich text editor.
        /// </summary>
        internal RadRichTextBox Owner { get; set; }

        /// <summary>
        /// Gets or sets the column band size.
        /// </summary>
        internal int ColumnBandSize { get; set; }

        /// <summary>
        /// Gets or sets the row band size.
        /// </summary>
        internal int RowBandSize { get; set; }

        /// <summary>
        /// Gets or sets the result callback.
        /// </summary>
        internal Action<int, int> Callback { get; set; }

        /// <summary>
        /// Initializes a new instance of the ModifyTableStyleBandingContext class.
        /// </summary>
        /// <param name="owner">The rich text editor.</param>
        /// <param name="columnBandSize">The column band size.</param>
        /// <param name="rowBandSize">The row band size.</param>
        /// <param name="callback">The result callback.</param>
        public ModifyTableStyleBandingContext(RadRichTextBox owner, int columnBandSize, int rowBandSize, Action<int, int> callback)
        {
            // Must be hosted on a form, because the dialog walks its ElementTree to find the
            // owning form.
            this.Owner = owner;
            // Sizes outside 0 to 3 match no list entry, so the dialog preselects nothing for them.
            this.ColumnBandSize = columnBandSize;
            this.RowBandSize = rowBandSize;
            // Must be non-null. It is called only on OK, with the column size first and the row
            // size second.
            this.Callback = callback;
        }
    }
}
