/*
 * Produces the page number of the bookmark named by BookmarkName. With relative position on, it
 * instead gives "above" or "below" when the bookmark shares the field's section layout box, and
 * "on page N" otherwise. Page data comes from GetPageReferenceFieldState, which reads the section
 * layout boxes at the bookmark and field positions. SaveState can record that state, and
 * RestoreState hands it to the next GetResultFragment, which uses it once. When hyperlinks are
 * requested, the chosen text is wrapped as an anchor link to the bookmark.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Page reference field.
    /// </summary>
    public class PageReferenceField : ReferenceFieldBase
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "PAGEREF";

        /// <summary>
        /// Value of the page which the referenced bookmark is displayed on, for display during relative position calculations.
        /// </summary>
        public static readonly string RelativePageFormat = "on page {0}";

        /// <summary>
        /// Key under which SaveState stores a PageReferenceFieldState and under which RestoreState
        /// looks for it.
        /// </summary>
        private const string CachedPageReferenceFieldStateKey =
            "CachedPageReferenceFieldState";
        private PageReferenceFieldState cachedPageReferenceFieldState;

        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return PageReferenceField.FieldType;
            }
        }

        /// <summary>
        /// Gets the result fragment.
        /// </summary>
        /// <returns>The document fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            // An empty name and a bookmark that cannot be found both give the same error text, so
            // the two cases look identical in the result.
            if (string.IsNullOrEmpty(this.BookmarkName))
            {
                return this.CreateFragmentFromText(ReferenceFieldBase.ReferenceSourceNotFoundError);
            }

            RadDocument document = this.GetDocument();
            BookmarkRangeStart referencedBookmarkRangeStart = this.GetReferencedBookmarkRangeStart(document);

            if (referencedBookmarkRangeStart == null)
            {
                return this.CreateFragmentFromText(ReferenceFieldBase.ReferenceSourceNotFoundError);
            }

            // Both positions are built even when a cached state is used, because the same-page
            // branch compares them directly to choose "above" or "below".
            DocumentPosition bookmarkPosition = new DocumentPosition(document);
            bookmarkPosition.MoveToStartOfDocumentElement(referencedBookmarkRangeStart);

            DocumentPosition fieldStartPosition = new DocumentPosition(document);
            fieldStartPosition.MoveToStartOfDocumentElement(this.FieldStart);

            PageReferenceFieldState fieldState;
            // A restored state is used for one evaluation and then cleared, like PageField.
            if (this.cachedPageReferenceFieldState != null)
            {
                fieldState = this.cachedPageReferenceFieldState;
                this.cachedPageReferenceFieldState = null;
            }
            else
            {
                fieldState = this.GetPageReferenceFieldState(bookmarkPosition, fieldStartPosition);
            }

            DocumentFragment resultFragment;
            // Example: with the bookmark on page 3 and the field on page 5, relative mode gives
            // "on page 3" and normal mode gives "3". In both modes the number passes through
            // GetNumberResultWithFormatting first.
            if (this.ShouldDisplayRelativePosition)
            {
                // On the same page, GetRelativePositionString gives "above" when the bookmark
                // starts before the field and "below" otherwise, including when both positions
                // coincide.
                if (fieldState.IsOnSamePage)
                {
                    resultFragment = this.GetRelativePositionString(bookmarkPosition, fieldStartPosition);
                }
                else
                {
                    string resultNumber = this.GetNumberResultWithFormatting(fieldState.PageNumber);
                    resultFragment = this.CreateFragmentFromText(string.Format(PageReferenceField.RelativePageFormat, resultNumber));
                }
            }
            else
            {
                string resultNumber = this.GetNumberResultWithFormatting(fieldState.PageNumber);
                resultFragment = this.CreateFragmentFromText(resultNumber);
            }

            if (this.ShouldCreateHyperlink)
            {
                // The anchor hyperlink targets the bookmark name and wraps whichever text was
                // chosen above.
                resultFragment = this.MakeHyperlinkFragment(resultFragment, new HyperlinkInfo() { IsAnchor = true, NavigateUri = this.BookmarkName });
            }

            return resultFragment;
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new PageReferenceField();
        }

        internal override void SaveState(Dictionary<string, object> state, bool savePaginationInformation)
        {
            if (savePaginationInformation)
            {
                RadDocument document = this.GetDocument();
                BookmarkRangeStart referencedBookmarkRangeStart = this.GetReferencedBookmarkRangeStart(document);

                // When the bookmark cannot be found, nothing is stored, so the next evaluation
                // computes its state from the layout.
                if (referencedBookmarkRangeStart != null)
                {
                    DocumentPosition bookmarkPosition = new DocumentPosition(document);
                    bookmarkPosition.MoveToStartOfDocumentElement(referencedBookmarkRangeStart);

                    DocumentPosition fieldStartPosition = new DocumentPosition(document);
                    fieldStartPosition.MoveToStartOfDocumentElement(this.FieldStart);
                    PageReferenceFieldState fieldState = this.GetPageReferenceFieldState(bookmarkPosition, fieldStartPosition);
                    state[CachedPageReferenceFieldStateKey] = fieldState;
                }
            }
        }

        internal override void RestoreState(Dictionary<string, object> state)
        {
            if (state.ContainsKey(CachedPageReferenceFieldStateKey))
            {
                this.cachedPageReferenceFieldState = (PageReferenceFieldState)state[CachedPageReferenceFieldStateKey];
            }

            // Clears the entire dictionary, including any entries other than this field's key.
            state.Clear();
        }

        private BookmarkRangeStart GetReferencedBookmarkRangeStart(RadDocument document)
        {
            // Callers treat a null result as a missing reference source.
            BookmarkRangeStart referencedField = document.GetBookmarkByName(this.BookmarkName);

            return referencedField;
        }

        private RadDocument GetDocument()
        {
            // The main document is preferred when the evaluation context has one, so bookmark
            // lookups and positions use it rather than the context's own document.
            RadDocument document = this.EvaluationContext.MainDocument ?? this.EvaluationContext.Document;

            return document;
        }

        private PageReferenceFieldState GetPageReferenceFieldState(DocumentPosition bookmarkPosition, DocumentPosition fieldPosition)
        {
            SectionLayoutBox referencedBookmarkSection = bookmarkPosition.GetCurrentSectionBox();
            bool isOnSamePage = false;

            // IsOnSamePage is worked out only in relative mode and stays false otherwise. Two
            // positions count as on the same page when they resolve to the same section layout box
            // object.
            if (this.ShouldDisplayRelativePosition)
            {
                SectionLayoutBox fieldSection = fieldPosition.GetCurrentSectionBox();
                isOnSamePage = referencedBookmarkSection == fieldSection;
            }

            // The reported page number always comes from the bookmark's section box, never from
            // the field's.
            return new PageReferenceFieldState(referencedBookmarkSection.PageNumber, isOnSamePage);
        }

        /// <summary>
        /// Immutable pair of the bookmark's page number and whether it shares the field's section
        /// layout box. This is the value SaveState stores and RestoreState restores.
        /// </summary>
        private class PageReferenceFieldState
        {
            public PageReferenceFieldState(int pageNumber, bool isOnSamePage)
            {
                this.PageNumber = pageNumber;
                this.IsOnSamePage = isOnSamePage;
            }

            public int PageNumber { get; private set; }

            public bool IsOnSamePage { get; private set; }
        }
    }
}
