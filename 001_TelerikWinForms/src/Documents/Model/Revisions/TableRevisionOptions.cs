namespace Telerik.WinForms.Documents.Model.Revisions
{
    using Telerik.WinControls.RichTextEditor.UI;

    /// <summary>
    ///     Represents options that determine the way table revisions are to be displayed when documents with
    ///     revisions are being displayed.
    /// </summary>
    public class TableRevisionOptions
    {
        /// <summary>
        ///     Gets or sets a value indicating whether the table revisions should be displayed or not.
        /// </summary>
        public bool IsEnabled { get; set; }

        /// <summary>
        ///     Gets or sets the color options to be applied to the table revisions display.
        /// </summary>
        public RevisionColor ColorOptions { get; set; }

        /// <summary>
        ///     Initializes a new instance of the <see cref="TableRevisionOptions" /> class.
        /// </summary>
        public TableRevisionOptions()
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="TableRevisionOptions" /> class using a standard color.
        /// </summary>
        /// <param name="color">The standard color to use.</param>
        public TableRevisionOptions(Color color)
        {
            // A colour given means table revisions are shown with that exact colour. The
            // parameterless constructor leaves them disabled.
            this.IsEnabled = true;
            this.ColorOptions = new RevisionColor(color);
        }
    }
}
