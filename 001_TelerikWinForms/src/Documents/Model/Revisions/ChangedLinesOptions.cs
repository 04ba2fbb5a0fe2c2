namespace Telerik.WinForms.Documents.Model.Revisions
{
    using Telerik.WinControls.RichTextEditor.UI;

    /// <summary>
    ///     Represents options that determine the way changed lines are to be displayed when
    ///     documents with revisions are being displayed.
    /// </summary>
    public class ChangedLinesOptions
    {
        /// <summary>
        ///     Gets or sets a value indicating whether the changed lines should be displayed or not.
        /// </summary>
        public bool IsEnabled { get; set; }

        /// <summary>
        ///     Gets or sets the color options to be applied to the changed lines display.
        /// </summary>
        public RevisionColor ColorOptions { get; set; }

        /// <summary>
        ///     Initializes a new instance of the <see cref="ChangedLinesOptions" /> class.
        /// </summary>
        public ChangedLinesOptions()
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="ChangedLinesOptions" /> class using a standard color.
        /// </summary>
        /// <param name="color">The standard color to use.</param>
        public ChangedLinesOptions(Color color)
        {
            // A colour given means the caller wants changed lines shown, so display is switched on
            // and the colour is used as is, with no by-author or automatic colouring. The
            // parameterless constructor leaves IsEnabled false.
            this.IsEnabled = true;
            this.ColorOptions = new RevisionColor(color);
        }
    }
}
