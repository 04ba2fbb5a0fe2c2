namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    /// Provides a static way to access the default color options for revision display.
    /// </summary>
    public static class RevisionColors
    {
        /// <summary>
        /// Gets the automatic revision display color options.
        /// </summary>
        public static RevisionColor Auto
        {
            get
            {
                // A new value is returned on each read, and it is automatic colouring.
                return new RevisionColor(false);
            }
        }

        /// <summary>
        /// Gets the authro specific revision color options.
        /// </summary>
        public static RevisionColor ByAuthor
        {
            get
            {
                // This returns author-based colouring, the default used by
                // StructureRevisionOptions.
                return new RevisionColor(true);
            }
        }
    }
}
