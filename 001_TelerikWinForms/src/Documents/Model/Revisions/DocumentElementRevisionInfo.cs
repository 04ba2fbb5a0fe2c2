namespace Telerik.WinForms.Documents.Model.Revisions
{
    using Telerik.WinForms.Documents.Model.Styles;

    /// <summary>
    ///     Determines the revision information for a document element.
    /// </summary>
    public class DocumentElementRevisionInfo
    {
        /// <summary>
        ///     Gets or sets whether the element has been deleted.
        /// </summary>
        [XamlSerializable]
        public bool IsDeleted { get; set; }

        /// <summary>
        ///     Gets or sets whether the element has been inserted.
        /// </summary>
        [XamlSerializable]
        public bool IsInserted { get; set; }

        /// <summary>
        ///     Gets or sets the information about the revision type if any.
        /// </summary>
        [XamlCompositePropertySerializable]
        public RevisionInfo RevisionInfo { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentElementRevisionInfo"/> class.
        /// </summary>
        public DocumentElementRevisionInfo()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentElementRevisionInfo"/> class.
        /// </summary>
        public DocumentElementRevisionInfo(RevisionInfo info)
        {
            // The given info is stored by reference and is not copied. IsDeleted and IsInserted
            // stay false until they are set.
            this.RevisionInfo = info;
        }

        /// <summary>
        /// Creates a new deep copy of the current instance.
        /// </summary>
        /// <returns>The new deep copy of the current instance.</returns>
        public DocumentElementRevisionInfo CreateDeepCopy()
        {
            // Both flags are copied by value. RevisionInfo is deep-copied only when present, so a
            // null source info gives a null info in the copy.
            DocumentElementRevisionInfo result = new DocumentElementRevisionInfo();
            result.IsDeleted = this.IsDeleted;
            result.IsInserted = this.IsInserted;
            if (this.RevisionInfo != null)
            {
                result.RevisionInfo = this.RevisionInfo.CreateDeepCopy();
            }
            return result;
        }
    }
}
