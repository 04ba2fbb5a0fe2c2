/*
 * Produces either the content of the bookmark named by BookmarkName, or the word "above" or
 * "below" for where the bookmark lies relative to the field. The bookmark is looked up in the main
 * document when the evaluation context has one. Unlike the page reference field, relative mode
 * here never compares pages. The result can be wrapped as an anchor hyperlink to the bookmark.
 */
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Reference field.
    /// </summary>
    public class ReferenceField : ReferenceFieldBase
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "REF";



        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return ReferenceField.FieldType;
            }
        }

        /// <summary>
        /// Gets the result fragment.
        /// </summary>
        /// <returns>The document fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            RadDocument document = this.EvaluationContext.MainDocument ?? this.EvaluationContext.Document;

            // An empty name and a bookmark that cannot be found give the same error text.
            if (string.IsNullOrEmpty(this.BookmarkName))
            {
                return this.CreateFragmentFromText(ReferenceFieldBase.ReferenceSourceNotFoundError);
            }

            BookmarkRangeStart referencedField = document.GetBookmarkByName(this.BookmarkName);

            if (referencedField == null)
            {
                return this.CreateFragmentFromText(ReferenceFieldBase.ReferenceSourceNotFoundError);
            }

            DocumentFragment referencedFragment;

            // Gives "above" when the bookmark starts before the field start and "below" otherwise,
            // including when both are at the same position.
            if (this.ShouldDisplayRelativePosition)
            {
                DocumentPosition referencedPosition = new DocumentPosition(document);
                referencedPosition.MoveToStartOfDocumentElement(referencedField);

                DocumentPosition fieldPosition = new DocumentPosition(document);
                fieldPosition.MoveToStartOfDocumentElement(this.FieldStart);

                referencedFragment = this.GetRelativePositionString(referencedPosition, fieldPosition);
            }
            else
            {
                // The bookmarked range is selected and copied with field results included, and a
                // copy without revisions is then made from it. The reference therefore shows the
                // range's content rather than its field codes or revision marks.
                DocumentSelection documentSelection = new DocumentSelection(document);
                documentSelection.SelectAnnotationRange(referencedField);
                referencedFragment = documentSelection.CopySelectedDocumentElementsWithFieldResults(true);

                referencedFragment = referencedFragment.CreateFragmentWithoutRevisions();
            }

            if (this.ShouldCreateHyperlink)
            {
                // The hyperlink wraps either the copied content or the relative word, and targets
                // the bookmark name as an anchor.
                referencedFragment = this.MakeHyperlinkFragment(referencedFragment, new HyperlinkInfo() { IsAnchor = true, NavigateUri = this.BookmarkName });
            }

            return referencedFragment;
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new ReferenceField();
        }
    }
}
