namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// The document element kind that a style applies to.
    /// </summary>
    public enum StyleType
    {
        /// <summary>
        /// Unset style. Should not be used.
        /// </summary>
        Unknown,

        /// <summary>
        /// Character style.
        /// </summary>
        Character,

        /// <summary>
        /// Paragraph style.
        /// </summary>
        Paragraph,

        /// <summary>
        /// Table style.
        /// </summary>
        Table,

        /// <summary>
        /// Numbering (list) style.
        /// </summary>
        Numbering,

        /// <summary>
        /// Default styles.
        /// </summary>
        Default,
    }
}
