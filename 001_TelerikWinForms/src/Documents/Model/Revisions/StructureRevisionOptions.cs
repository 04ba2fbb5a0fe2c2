namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    /// Represents options that control the display of structure revisions in an editor.
    /// </summary>
    public class StructureRevisionOptions
    {
        /// <summary>
        /// Gets or sets the decoration style to be applied to structure revisions.
        /// </summary>
        public RevisionDecoration Decoration
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the color options for structure revisions.
        /// </summary>
        public RevisionColor ColorOptions
        {
            get;
            set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StructureRevisionOptions"/> class.
        /// </summary>
        public StructureRevisionOptions()
        {
            // Structure revisions are coloured by author by default. Decoration keeps its default
            // value unless the other constructor sets it.
            this.ColorOptions = RevisionColors.ByAuthor;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StructureRevisionOptions"/> class.
        /// </summary>
        public StructureRevisionOptions(RevisionDecoration decoration)
            :this()
        {
            this.Decoration = decoration;
        }
    }
}
