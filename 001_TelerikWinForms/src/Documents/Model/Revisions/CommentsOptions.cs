namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    ///     Represents options that determine the way comments are to be displayed when
    ///     documents with revisions are being displayed.
    /// </summary>
    public class CommentsOptions
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="CommentsOptions" /> class.
        /// </summary>
        public CommentsOptions()
        {
            // By default, comments are coloured per author. RevisionColor(true) sets
            // IsColorByAuthor and leaves IsColorAutomatic false.
            this.ColorOptions = new RevisionColor(true);
        }

        /// <summary>
        ///     Gets or sets the color options to be applied to the comments display.
        /// </summary>
        public RevisionColor ColorOptions { get; set; }
    }
}
